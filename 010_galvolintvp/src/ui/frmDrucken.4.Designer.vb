Namespace ui
Partial Class frmDrucken
    Inherits System.Windows.Forms.Form

    Public WithEvents chkSignaturmappe As galvolin.ui.XPCheckButton
    Public WithEvents picEBrief As System.Windows.Forms.PictureBox
    Public WithEvents chkRAepost As galvolin.ui.XPCheckButton
    Public WithEvents radDruckenSeitenbereich As galvolin.ui.XPRadioButton
    Public WithEvents radDruckenAlleSeiten As galvolin.ui.XPRadioButton
    Public WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Public WithEvents chkFaxZusätzlich As galvolin.ui.XPCheckButton
    Public WithEvents mnuDummy As System.Windows.Forms.ContextMenuStrip
    Public WithEvents DummyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripEinstellungen As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents GrpDateibehandlung As System.Windows.Forms.GroupBox
    Public WithEvents chkEinePDF As galvolin.ui.XPCheckButton
    Public WithEvents chkSaveDruckdatei As galvolin.ui.XPCheckButton
    Public WithEvents chkSaveEAkte As galvolin.ui.XPCheckButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents chkChngAttachToPDF As galvolin.ui.XPCheckButton
    Friend WithEvents WordSchnittstelleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents btnDruckschemaNeu As System.Windows.Forms.Button
    Public WithEvents DruckschemaLöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DruckschemaUmbenennenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TabAblage As System.Windows.Forms.TabPage
    Friend WithEvents grpAbschrift2 As System.Windows.Forms.GroupBox
    Friend WithEvents lblPost As System.Windows.Forms.Label
    Friend WithEvents lblGF As System.Windows.Forms.Label
    Friend WithEvents lblTBS As System.Windows.Forms.Label
    Friend WithEvents lblMandant As System.Windows.Forms.Label
    Public WithEvents chkVersandPDF2 As galvolin.ui.XPCheckButton
    Public WithEvents chkVersandText2 As galvolin.ui.XPCheckButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbMandanten As galvolin.ui.XPComfo
    Friend WithEvents cboGrussformel As galvolin.ui.XPComfo
    Friend WithEvents cboTextbaustein As galvolin.ui.XPComfo
    Public WithEvents optEBrief3 As galvolin.ui.XPRadioButton
    Public WithEvents optEBrief2 As galvolin.ui.XPRadioButton
    Public WithEvents optEBrief1 As galvolin.ui.XPRadioButton
    Friend WithEvents lblVersandweg As System.Windows.Forms.Label
    Friend WithEvents grpSpeichern As System.Windows.Forms.GroupBox
    Public WithEvents chkSendDD As galvolin.ui.XPCheckButton
    Public WithEvents chkSendEAkte As galvolin.ui.XPCheckButton
    Friend WithEvents lblKanzlei As System.Windows.Forms.Label
    Public WithEvents chkSendMandKB As galvolin.ui.XPCheckButton
    Friend WithEvents lblMandantSend As System.Windows.Forms.Label
    Public WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Public WithEvents chkAnlageDuplex As galvolin.ui.XPCheckButton
    Public WithEvents Label23 As System.Windows.Forms.Label
    Public WithEvents chkBEA As galvolin.ui.XPCheckButton
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
