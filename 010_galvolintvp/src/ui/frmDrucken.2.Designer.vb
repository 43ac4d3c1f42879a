Namespace ui
Partial Class frmDrucken
    Inherits System.Windows.Forms.Form

    Public WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Public WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Public WithEvents TabControl1 As System.Windows.Forms.TabControl
    Public WithEvents TabDrucken As System.Windows.Forms.TabPage
    Public WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Public WithEvents chkDokumentSpeichern As galvolin.ui.XPCheckButton
    Public WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Public WithEvents chkSignetAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetOriginal As galvolin.ui.XPCheckButton
    Public WithEvents chkMarkLAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetLAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkLAbschriftDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkLAbschriftDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents cmbSchachtFolgeLAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents cmbSchachtS1LAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents lblLAbschriftSchachtF As System.Windows.Forms.Label
    Public WithEvents lblLAbschriftSchachtS1 As System.Windows.Forms.Label
    Public WithEvents cmbDruckerLAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents Label26 As System.Windows.Forms.Label
    Public WithEvents chkAbschriftDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkAbschriftDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents cmbSchachtFolgeAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents cmbSchachtS1Abschrift As System.Windows.Forms.ComboBox
    Public WithEvents lblAbschriftSchachtF As System.Windows.Forms.Label
    Public WithEvents lblAbschriftSchachtS1 As System.Windows.Forms.Label
    Public WithEvents cmbDruckerAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents Label17 As System.Windows.Forms.Label
    Public WithEvents Label18 As System.Windows.Forms.Label
    Public WithEvents Label15 As System.Windows.Forms.Label
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents chkOriginalDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkOriginalDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents Label14 As System.Windows.Forms.Label
    Public WithEvents cmbSchachtFolgeOriginal As System.Windows.Forms.ComboBox
    Public WithEvents cmbSchachtS1Original As System.Windows.Forms.ComboBox
    Public WithEvents lblOriginalSchachtF As System.Windows.Forms.Label
    Public WithEvents lblOriginalSchachtS1 As System.Windows.Forms.Label
    Public WithEvents cmbDruckerOriginal As System.Windows.Forms.ComboBox
    Public WithEvents Label11 As System.Windows.Forms.Label
    Public WithEvents Label10 As System.Windows.Forms.Label
    Public WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
End Namespace
