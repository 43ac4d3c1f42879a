Partial Class frmDrucken5
    Inherits System.Windows.Forms.Form

    Public WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents ToolStripEinstellungen As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents WordSchnittstelleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Public WithEvents DruckschemaLöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents DruckschemaUmbenennenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents panSchema As System.Windows.Forms.Panel
    Public WithEvents btnDruckschemaSpeichern As galvolin.ui.XPButton
    Public WithEvents btnDruckschemaNeu As galvolin.ui.XPButton
    Public WithEvents cmbDruckschema As System.Windows.Forms.ComboBox
    Friend WithEvents lblPanSchema As System.Windows.Forms.Label
    Friend WithEvents panExemplar As System.Windows.Forms.Panel
    Friend WithEvents lblPanEx As System.Windows.Forms.Label
    Public WithEvents chkAufdruckOriginal As galvolin.ui.XPCheckButton
    Public WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlOriginal As System.Windows.Forms.TextBox
    Public WithEvents chkAufdruckBeglaubigteAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents txtAnzahlBeglaubigteAbschrift As System.Windows.Forms.TextBox
    Public WithEvents txtAnzahlAbschrift As System.Windows.Forms.TextBox
    Public WithEvents chkAufdruckAbschrift As galvolin.ui.XPCheckButton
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
    Public WithEvents chkLAbschriftDuplex As galvolin.ui.XPCheckButton
    Public WithEvents chkMarkLAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkSignetLAbschrift As galvolin.ui.XPCheckButton
    Public WithEvents chkLAbschriftDuplexF As galvolin.ui.XPCheckButton
    Public WithEvents chkLAbschriftDuplexS1 As galvolin.ui.XPCheckButton

End Class
