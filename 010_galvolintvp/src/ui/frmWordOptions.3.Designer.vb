Namespace ui
Partial Class frmWordOptions
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbDollar73 As galvolin.ui.XPComfo
    Friend WithEvents cmbDollar72 As galvolin.ui.XPComfo
    Friend WithEvents cmbDollar71 As galvolin.ui.XPComfo
    Friend WithEvents cmbDollar70 As galvolin.ui.XPComfo
    Friend WithEvents chkDollarSieben As galvolin.ui.XPCheckButton
    Friend WithEvents XPchkAktK As galvolin.ui.XPCheckButton
    Friend WithEvents lblStandardR As System.Windows.Forms.Label
    Friend WithEvents txtRechtsschutz As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optDollar102 As galvolin.ui.XPRadioButton
    Friend WithEvents optDollar101 As galvolin.ui.XPRadioButton
    Friend WithEvents optDollar100 As galvolin.ui.XPRadioButton
    Friend WithEvents lblDollar10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents lblBenutzerNummer As System.Windows.Forms.Label
    Friend WithEvents Label15a As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label17a As System.Windows.Forms.Label
    Friend WithEvents lblDruckdateiverzeichnis As System.Windows.Forms.Label
    Friend WithEvents lblPoolverzeichnis As System.Windows.Forms.Label
    Friend WithEvents lblAuslagerungsverzeichnis As System.Windows.Forms.Label
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents chkNoMenues As galvolin.ui.XPCheckButton
    Friend WithEvents chkLeaveMyKontextmenuInRuh As galvolin.ui.XPCheckButton
    Friend WithEvents chkMeldung As galvolin.ui.XPCheckButton
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents chkBeglGrau As galvolin.ui.XPCheckButton
    Friend WithEvents chkBeglRahm As galvolin.ui.XPCheckButton
    Friend WithEvents chkBeglAuto As galvolin.ui.XPCheckButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents optBeglAutoWeiblich As galvolin.ui.XPRadioButton
    Friend WithEvents optBeglAutoMann As galvolin.ui.XPRadioButton
    Friend WithEvents optBeglAutoRechts As galvolin.ui.XPRadioButton
    Friend WithEvents optBeglAutoLinks As galvolin.ui.XPRadioButton
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents optZustell2 As galvolin.ui.XPRadioButton
    Friend WithEvents optZustell1 As galvolin.ui.XPRadioButton
    Friend WithEvents optZustell0 As galvolin.ui.XPRadioButton
    Friend WithEvents lblD45 As System.Windows.Forms.Label
    Friend WithEvents lblD46 As System.Windows.Forms.Label
    Friend WithEvents lblD42 As System.Windows.Forms.Label
    Friend WithEvents lblD44 As System.Windows.Forms.Label
    Friend WithEvents XPComboGFM As galvolin.ui.XPComfo
    Friend WithEvents XPComboKB As galvolin.ui.XPComfo
    Friend WithEvents XPComboEMFBEK As galvolin.ui.XPComfo
    Friend WithEvents XPComboGFA As galvolin.ui.XPComfo
    Friend WithEvents XPComboZU As galvolin.ui.XPComfo
    Friend WithEvents chkAnschreibAorO As galvolin.ui.XPCheckButton
    Friend WithEvents lblBKPfadKB As System.Windows.Forms.Label
    Friend WithEvents cbBKNrKB As System.Windows.Forms.ComboBox
    Friend WithEvents lblD41 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblD43 As System.Windows.Forms.Label
    Friend WithEvents XPButOeff2 As galvolin.ui.XPButton
    Friend WithEvents XPButOeffnen As galvolin.ui.XPButton
    Friend WithEvents XPButOeff3 As galvolin.ui.XPButton
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAnlStrichDuplex As galvolin.ui.XPCheckButton
    Friend WithEvents chkKopienAlt As galvolin.ui.XPCheckButton
    Friend WithEvents optTermin As galvolin.ui.XPRadioButton
    Friend WithEvents optWV As galvolin.ui.XPRadioButton
    Friend WithEvents chkWVöffnen As galvolin.ui.XPCheckButton
    Friend WithEvents GroupBox14 As System.Windows.Forms.GroupBox

End Class
End Namespace
