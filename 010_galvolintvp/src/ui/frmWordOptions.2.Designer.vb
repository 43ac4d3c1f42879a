Namespace ui
Partial Class frmWordOptions
	Inherits System.Windows.Forms.Form

	Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
	Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage6 As System.Windows.Forms.TabPage
    Friend WithEvents StampIt As System.Windows.Forms.TabPage
	Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
	Friend WithEvents lblDiktatAenderung As System.Windows.Forms.Label
    Friend WithEvents txtDiktatzeichen As System.Windows.Forms.TextBox
	Friend WithEvents lblBezDZ As System.Windows.Forms.Label
    Friend WithEvents chkAltGr As galvolin.ui.XPCheckButton
    Friend WithEvents chkDictanet2000 As galvolin.ui.XPCheckButton
	Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
	Friend WithEvents lblAnlagepos As System.Windows.Forms.Label
    Friend WithEvents txtAnlStrich As System.Windows.Forms.TextBox
	Friend WithEvents Label6a As System.Windows.Forms.Label
    Friend WithEvents optTextInsert2 As galvolin.ui.XPRadioButton
    Friend WithEvents optTextInsert1 As galvolin.ui.XPRadioButton
    Friend WithEvents optTextInsert0 As galvolin.ui.XPRadioButton
	Friend WithEvents XPFraA2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkBetreffAdrLangKurz As galvolin.ui.XPCheckButton
    Friend WithEvents chkRubrumVertreter As galvolin.ui.XPCheckButton
    Friend WithEvents chkStoppstelleAutomatisch As galvolin.ui.XPCheckButton
	Friend WithEvents XPFraA1 As System.Windows.Forms.GroupBox
    Friend WithEvents optDDdocX As galvolin.ui.XPRadioButton
    Friend WithEvents optDDdoc As galvolin.ui.XPRadioButton
    Friend WithEvents optDDrtf As galvolin.ui.XPRadioButton
	Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents XpCheckButton5 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton4 As galvolin.ui.XPCheckButton
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpRadioButton6 As galvolin.ui.XPRadioButton
    Friend WithEvents XpRadioButton5 As galvolin.ui.XPRadioButton
    Friend WithEvents XpRadioButton4 As galvolin.ui.XPRadioButton
    Friend WithEvents XpCheckButton3 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton2 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton1 As galvolin.ui.XPCheckButton
    Friend WithEvents XpRadioButton3 As galvolin.ui.XPRadioButton
    Friend WithEvents XpRadioButton2 As galvolin.ui.XPRadioButton
    Friend WithEvents XpRadioButton1 As galvolin.ui.XPRadioButton
    Friend WithEvents txtTextverzeichnis As System.Windows.Forms.TextBox
    Friend WithEvents lblBezTxt As System.Windows.Forms.Label
	Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents chkBKAustausch As galvolin.ui.XPCheckButton
	Friend WithEvents lblBKPfadBeschreibung As System.Windows.Forms.Label
	Friend WithEvents lblBriefkopfPfad As System.Windows.Forms.Label
    Friend WithEvents cbBriefkopfNummer As System.Windows.Forms.ComboBox
	Friend WithEvents Label30 As System.Windows.Forms.Label
	Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
	Friend WithEvents XPchkAktVerschl As galvolin.ui.XPCheckButton
    Friend WithEvents optRS2 As galvolin.ui.XPRadioButton
    Friend WithEvents optRS1 As galvolin.ui.XPRadioButton
    Friend WithEvents optRS0 As galvolin.ui.XPRadioButton
End Class
End Namespace
