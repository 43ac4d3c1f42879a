Partial Class frmDrucken4
    Inherits System.Windows.Forms.Form

    Public WithEvents cmbSchachtFolgeLAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents cmbSchachtS1LAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents lblLAbschriftSchachtF As System.Windows.Forms.Label
    Public WithEvents lblLAbschriftSchachtS1 As System.Windows.Forms.Label
    Public WithEvents cmbDruckerLAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents Label25 As System.Windows.Forms.Label
    Public WithEvents Label26 As System.Windows.Forms.Label
    Public WithEvents chkAbschriftDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetAbschrift As galvolin.ui.XPCheckButton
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
    Public WithEvents chkOriginalDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetOriginal As galvolin.ui.XPCheckButton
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
    Friend WithEvents lblPanDrucker As System.Windows.Forms.Label
    Friend WithEvents panMandant As System.Windows.Forms.Panel
    Friend WithEvents lblPanMandant As System.Windows.Forms.Label
    Friend WithEvents panZustell As System.Windows.Forms.Panel
    Friend WithEvents lblPanZustell As System.Windows.Forms.Label
    Public WithEvents optZA1 As galvolin.ui.XPRadioButton
    Public WithEvents optZA2 As galvolin.ui.XPRadioButton
    Public WithEvents chkAutoZustell As galvolin.ui.XPCheckButton
    Public WithEvents chkEB As galvolin.ui.XPCheckButton
    Friend WithEvents XPComboAZ As galvolin.ui.XPCombo
    Friend WithEvents panSave As System.Windows.Forms.Panel
End Class
