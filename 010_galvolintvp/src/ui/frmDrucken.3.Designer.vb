Namespace ui
Partial Class frmDrucken
    Inherits System.Windows.Forms.Form

    Public WithEvents cmbAufdruckLAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlLAbschrift As System.Windows.Forms.TextBox
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlEntwurf As System.Windows.Forms.TextBox
    Public WithEvents cmbAufdruckAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlAbschriftFrei As System.Windows.Forms.TextBox
    Public WithEvents chkAufdruckAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlAbschrift As System.Windows.Forms.TextBox
    Public WithEvents chkAufdruckBeglaubigteAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlBeglaubigteAbschrift As System.Windows.Forms.TextBox
    Public WithEvents chkAufdruckOriginal As galvolin.ui.XPCheckButton
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlOriginal As System.Windows.Forms.TextBox
    Public WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Public WithEvents btnDruckschemaSpeichern As galvolin.ui.XPButton
    Public WithEvents cmbDruckschema As System.Windows.Forms.ComboBox
    Public WithEvents TabAnlagen As System.Windows.Forms.TabPage
    Public WithEvents Egvp1 As EGVP
    Public WithEvents chkAnlagestempelBemerkung As galvolin.ui.XPCheckButton
    Public WithEvents chkAnlageGesammelt As galvolin.ui.XPCheckButton
    Public WithEvents radAnlageAbschrift As galvolin.ui.XPRadioButton
    Public WithEvents radAnlageOriginal As galvolin.ui.XPRadioButton
    Public WithEvents chkLAbschriftDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkAbschriftDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkOriginalDuplex As galvolin.ui.XPCheckButton
    Public WithEvents Label27 As System.Windows.Forms.Label
    Public WithEvents txtDruckbereichBis As System.Windows.Forms.TextBox
    Public WithEvents txtDruckbereichVon As System.Windows.Forms.TextBox
    Public WithEvents TabEVersand As System.Windows.Forms.TabPage
    Public WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Public WithEvents chkVersandPDF As galvolin.ui.XPCheckButton
    Public WithEvents chkVersandText As galvolin.ui.XPCheckButton
    Public WithEvents GrpERV As System.Windows.Forms.GroupBox
End Class
End Namespace
