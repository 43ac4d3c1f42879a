Partial Class frmDrucken5
    Inherits System.Windows.Forms.Form

    Public WithEvents chkSaveOrdner As galvolin.ui.XPCheckButton
    Public WithEvents chkSaveDruckdatei As galvolin.ui.XPCheckButton

    Public WithEvents chkSaveEAkte As galvolin.ui.XPCheckButton
    Public WithEvents chkDokumentSpeichern As galvolin.ui.XPCheckButton
    Friend WithEvents lblPanSave As System.Windows.Forms.Label
    Friend WithEvents panBereich As System.Windows.Forms.Panel
    Public WithEvents lblBis As System.Windows.Forms.Label
    Public WithEvents txtDruckbereichBis As System.Windows.Forms.TextBox
    Public WithEvents txtDruckbereichVon As System.Windows.Forms.TextBox
    Friend WithEvents lblPanBereich As System.Windows.Forms.Label
    Public WithEvents lblVon As System.Windows.Forms.Label
    Friend WithEvents panAnlagen As System.Windows.Forms.Panel
    Friend WithEvents lblPanAnlagen As System.Windows.Forms.Label
    Public WithEvents chkAnlagestempelBemerkung As galvolin.ui.XPCheckButton
    Public WithEvents chkAnlageGesammelt As galvolin.ui.XPCheckButton
    Public WithEvents radAnlageAbschrift As galvolin.ui.XPRadioButton
    Public WithEvents radAnlageOriginal As galvolin.ui.XPRadioButton
    Friend WithEvents panOriginal As System.Windows.Forms.Panel

    Public WithEvents chkBeA As galvolin.ui.XPCheckButton

    Public WithEvents chkEBrief As galvolin.ui.XPCheckButton
    Public WithEvents chkSignaturmappe As galvolin.ui.XPCheckButton
    Public WithEvents chkOperFax As galvolin.ui.XPCheckButton
    Public WithEvents chkFaxZusaetzlich As galvolin.ui.XPCheckButton

    Friend WithEvents lblPanOrig As System.Windows.Forms.Label
    Public WithEvents chkEMailKB As galvolin.ui.XPCheckButton
    Public WithEvents chkEMailPDF As galvolin.ui.XPCheckButton
    Public WithEvents chkEMailText As galvolin.ui.XPCheckButton
    Public WithEvents chkKBdruck As galvolin.ui.XPCheckButton
    Friend WithEvents picAnlage As System.Windows.Forms.PictureBox
    Friend WithEvents panLine As System.Windows.Forms.Panel
    Friend WithEvents panTitle As System.Windows.Forms.Panel
    Friend WithEvents picCancel As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents picTitle As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents AktenNr As galvolin.stm.ui.XPAktenNr
    Friend WithEvents lblAktennummer As System.Windows.Forms.Label
    Friend WithEvents CtrlDKSVonAn1 As galvolin.bu.dms.ui.ctrlDKSVonAn
    Friend WithEvents lblDK As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents CmbDKSWeg1 As galvolin.bu.dms.ui.cmbDKSWeg
    Friend WithEvents lblVersandweg As System.Windows.Forms.Label
    Friend WithEvents lblUnterordner As System.Windows.Forms.Label
    Friend WithEvents cboRubrik As galvolin.ui.XPComfo
    Friend WithEvents cboSchlagwort As galvolin.ui.XPComfo
End Class
