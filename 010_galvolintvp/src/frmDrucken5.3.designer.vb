Partial Class frmDrucken5
    Inherits System.Windows.Forms.Form

    Public WithEvents cmbSchachtFolgeLAbschrift As ComboBox
    Public WithEvents cmbSchachtS1LAbschrift As ComboBox
    Public WithEvents lblLAbschriftSchachtF As Label
    Public WithEvents lblLAbschriftSchachtS1 As Label
    Public WithEvents cmbDruckerLAbschrift As ComboBox
    Public WithEvents Label25 As Label
    Public WithEvents Label26 As Label
    Public WithEvents chkAbschriftDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkAbschriftDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkAbschriftDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents cmbSchachtFolgeAbschrift As ComboBox
    Public WithEvents cmbSchachtS1Abschrift As ComboBox
    Public WithEvents lblAbschriftSchachtF As Label
    Public WithEvents lblAbschriftSchachtS1 As Label
    Public WithEvents cmbDruckerAbschrift As ComboBox
    Public WithEvents Label17 As Label
    Public WithEvents Label18 As Label
    Public WithEvents Label15 As Label
    Public WithEvents Label16 As Label
    Public WithEvents chkOriginalDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetOriginal As galvolin.ui.XPCheckButton
    Public WithEvents chkOriginalDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkOriginalDuplexS1 As galvolin.ui.XPCheckButton
    Public WithEvents Label14 As Label
    Public WithEvents cmbSchachtFolgeOriginal As ComboBox
    Public WithEvents cmbSchachtS1Original As ComboBox
    Public WithEvents lblOriginalSchachtF As Label
    Public WithEvents lblOriginalSchachtS1 As Label
    Public WithEvents cmbDruckerOriginal As ComboBox
    Public WithEvents Label11 As Label
    Public WithEvents Label10 As Label
    Friend WithEvents lblPanDrucker As Label
    Friend WithEvents panMandant As Panel
    Friend WithEvents lblPanMandant As Label
    Friend WithEvents panZustell As Panel
    Friend WithEvents lblPanZustell As Label
    Public WithEvents optZA1 As galvolin.ui.XPRadioButton
    Public WithEvents optZA2 As galvolin.ui.XPRadioButton
    Public WithEvents chkAutoZustell As galvolin.ui.XPCheckButton
    Public WithEvents chkEB As galvolin.ui.XPCheckButton
    Friend WithEvents XPComboAZ As galvolin.ui.XPCombo
    Friend WithEvents panSave As Panel
End Class
