Imports galvolin.ui

Partial Class frmDrucken2017
    Inherits System.Windows.Forms.Form

    Public WithEvents XpToolBar1 As XPToolBar
    Friend WithEvents ToolStripEinstellungen As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents WordSchnittstelleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents DruckschemaLöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DruckschemaUmbenennenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents XpsAbschluss1 As XPSAbschluss
    Friend WithEvents panSchema As System.Windows.Forms.Panel
    Public WithEvents btnDruckschemaSpeichern As XPButton
    Public WithEvents btnDruckschemaNeu As XPButton
    Public WithEvents cmbDruckschema As System.Windows.Forms.ComboBox
    Friend WithEvents lblPanSchema As System.Windows.Forms.Label
    Friend WithEvents panExemplar As System.Windows.Forms.Panel
    Friend WithEvents lblPanEx As System.Windows.Forms.Label
    Public WithEvents chkAufdruckOriginal As XPCheckButton
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlOriginal As System.Windows.Forms.TextBox
    Public WithEvents chkAufdruckBeglaubigteAbschrift As XPCheckButton
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlBeglaubigteAbschrift As System.Windows.Forms.TextBox
    Public WithEvents txtAnzahlAbschrift As System.Windows.Forms.TextBox
    Public WithEvents chkAufdruckAbschrift As XPCheckButton
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents cmbAufdruckAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents Label4 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlAbschriftFrei As System.Windows.Forms.TextBox
    Public WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Label6 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlEntwurf As System.Windows.Forms.TextBox
    Public WithEvents cmbAufdruckLAbschrift As System.Windows.Forms.ComboBox
    Public WithEvents Label8 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlLAbschrift As System.Windows.Forms.TextBox
    Friend WithEvents panDrucker As System.Windows.Forms.Panel
    Public WithEvents chkLAbschriftDuplex As XPCheckButton
    Public WithEvents chkMarkLAbschrift As XPCheckButton
    Public WithEvents chkSignetLAbschrift As XPCheckButton
    Public WithEvents chkLAbschriftDuplexF As XPCheckButton
    Public WithEvents chkLAbschriftDuplexS1 As XPCheckButton
End Class
