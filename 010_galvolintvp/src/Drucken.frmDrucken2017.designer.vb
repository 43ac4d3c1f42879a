Partial Class frmDrucken2017
    Inherits System.Windows.Forms.Form

    Public WithEvents lblSaveRubrik As System.Windows.Forms.Label
    Friend WithEvents cboRubrik As galvolin.ui.XPComfo
    Public WithEvents lblSaveWeg As System.Windows.Forms.Label
    Friend WithEvents CmbDKSWeg1 As bu.dms.ui.cmbDKSWeg
    Public WithEvents lblSaveSubf As System.Windows.Forms.Label
    Friend WithEvents cboUnterordner As bu.dms.ui.EATreeCombo
    Public WithEvents lblFormat As System.Windows.Forms.Label
    Public WithEvents lblSaveStat As System.Windows.Forms.Label
    Friend WithEvents cmbDokStatus As bu.dms.ui.DMSDocumentBearbeitungsstatus2
    Friend WithEvents cboPostkorb As System.Windows.Forms.ComboBox
    Friend WithEvents picSpeicherformat As System.Windows.Forms.PictureBox
    Friend WithEvents XpComfo1 As galvolin.ui.XPComfo
    Public WithEvents chkRASaveWeb2 As galvolin.ui.XPCheckButton
    Public WithEvents chkRASavePK2 As galvolin.ui.XPCheckButton
    Public WithEvents chkAnlagenalsPDF As galvolin.ui.XPCheckButton
    Friend WithEvents panZoomO As System.Windows.Forms.Panel
    Friend WithEvents panZoomA As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Public WithEvents chkAnlage_EAkte As galvolin.ui.XPCheckButton
    Public WithEvents chkAnlage_Druck As galvolin.ui.XPCheckButton
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
    Public WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents DruckerlisteaktualisierenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRefreshPrinterList As System.Windows.Forms.LinkLabel
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Public WithEvents Label20 As System.Windows.Forms.Label
    Public WithEvents Label19 As System.Windows.Forms.Label
    Public WithEvents Label13 As System.Windows.Forms.Label
    Public WithEvents chkEBriefNew As galvolin.ui.XPCheckButton
    Public WithEvents chkEBriefOriginal As galvolin.ui.XPCheckButton
    Public WithEvents chkSignatur As galvolin.ui.XPCheckButton
    Friend WithEvents picSignatur As System.Windows.Forms.PictureBox
    Friend WithEvents picHilfe As System.Windows.Forms.PictureBox
    Friend WithEvents picInfodesk As System.Windows.Forms.PictureBox
    Friend WithEvents picKalender As System.Windows.Forms.PictureBox
    Friend WithEvents cmdSaveOpen As System.Windows.Forms.Button
    Friend WithEvents XpChkZoomO4 As NoFocusCueButtonXP
    Friend WithEvents XpChkZoomO2 As NoFocusCueButtonXP
    Friend WithEvents XpChkZoomO1 As NoFocusCueButtonXP
    Friend WithEvents XpChkZoomA4 As NoFocusCueButtonXP
    Friend WithEvents XpChkZoomA2 As NoFocusCueButtonXP
    Friend WithEvents XpChkZoomA1 As NoFocusCueButtonXP
End Class
