Namespace textauswahl.ui
Partial Class frmBearbeiten
    Inherits System.Windows.Forms.Form

    Friend WithEvents CrtlRTFext1 As galvolin.tvp.ui.crtlRTFext
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents mnuPlatzhalter As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ArtikelPronomenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RechnendeTextbausteineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FreieVariablenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E1FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E2FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E3FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E4FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E5FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E6FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E7FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E8FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E9FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E10FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E11ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E13FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E14FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E15FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E16FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E18FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E19FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E27FreieRechenvariableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VordefinierteVariablenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E20RAGebührToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E22UmsatzsteuersatzProzentToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E23UmsatzsteuersatzFaktorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E24UmrechnungsfaktorEUROToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E25GebührNachKostenordnungToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E26GebührNachGerichtskostentabelleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E27HebegebührRAToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E29HebegebührNotarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents E30AufrundungAufEineNachkommastelleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FormatierungenOperatorenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RechenblockBeginnenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AlleVariablenAufNullZurücksetzenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RechenanweisungSichtbarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RechenanweisungUnsichtbarToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IfToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FormatierungszeichenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RechenzeileNachBerechnungLöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ZuweisungBedingungGleichToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BedingungUngleichToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BedingungKleinerAlsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BedingungKleinerOderGleichToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BedingungGrößerAlsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BedingungGrößerOderGleichToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RechenanweisungAdditionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
End Namespace
