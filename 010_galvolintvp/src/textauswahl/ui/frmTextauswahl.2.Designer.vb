Namespace textauswahl.ui
Partial Class frmTextauswahl
    Inherits System.Windows.Forms.Form

    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents TreeView1 As TreeView
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents RichTextBox1 As RichTextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents mnuEntfernen As ToolStripMenuItem
    Friend WithEvents mnuÖffnen As ToolStripMenuItem
    Friend WithEvents mnuDateiInfo As ToolStripMenuItem
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpListBox1 As galvolin.ui.XPListBox
    Friend WithEvents ContextMenu_Treeview As ContextMenuStrip
    Friend WithEvents AusschneidenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents EinfügenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents NeuToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents TextbausteinbearbeitenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TextbausteinNeuErstellenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Timer1 As Timer
    Friend WithEvents Timer2 As Timer
    Friend WithEvents XpAktenNr As galvolin.stm.ui.XPAktenNr
    Friend WithEvents ToolStripButton1 As ToolStripDropDownButton
    Friend WithEvents ToolStripButton2 As ToolStripDropDownButton
    Friend WithEvents GesamteStrukturDruckenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents StrukturAbMarkierungDruckenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ToolStripButton3 As ToolStripDropDownButton
    Friend WithEvents MitVorschaufensterToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents MitDateinamenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents XPFraEingabe As galvolin.ui.XPFrame
    Friend WithEvents txtFilename As galvolin.ui.XPTextBox
    Friend WithEvents txtBezeichnung As galvolin.ui.XPTextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents LöschenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents AusschneidenToolStripMenuItem1 As ToolStripMenuItem
End Class
End Namespace
