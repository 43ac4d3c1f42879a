Namespace textauswahl.ui
Partial Class frmBearbeiten
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist zwingend erforderlich für den Windows Form-Designer.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBearbeiten))
        Me.CrtlRTFext1 = New galvolin.tvp.ui.crtlRTFext()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.mnuPlatzhalter = New System.Windows.Forms.ToolStripDropDownButton()
        Me.ArtikelPronomenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechnendeTextbausteineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FreieVariablenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E1FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E2FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E3FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E4FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E5FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E6FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E7FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E8FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E9FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E10FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E11ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E13FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E14FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E15FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E16FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E18FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E19FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E27FreieRechenvariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VordefinierteVariablenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E20RAGebührToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E22UmsatzsteuersatzProzentToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E23UmsatzsteuersatzFaktorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E24UmrechnungsfaktorEUROToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E25GebührNachKostenordnungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E26GebührNachGerichtskostentabelleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E27HebegebührRAToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E29HebegebührNotarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.E30AufrundungAufEineNachkommastelleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FormatierungenOperatorenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechenblockBeginnenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AlleVariablenAufNullZurücksetzenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.RechenanweisungSichtbarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechenanweisungUnsichtbarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IfToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.FormatierungszeichenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechenzeileNachBerechnungLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ZuweisungBedingungGleichToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BedingungUngleichToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BedingungKleinerAlsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BedingungKleinerOderGleichToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BedingungGrößerAlsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BedingungGrößerOderGleichToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.RechenanweisungAdditionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechenanweisungSubtraktionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechenanweisungMultiplikationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechenanweisungDivisionErgebnisGerundetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StammdatenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllgemeineAktendatenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Betreffzeile1AusKorrespondenzadresseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Betreffzeile2AusKorrespondenzadresseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Betreffzeile3AusKorrespondenzadresseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AktenkurzbezeichnungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AktenkurzbezeichnungGedrehtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AktennummerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AktenlangbezeichnungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnzahlAuftraggeberToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GegenstandswertToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AktensachbearbeiterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.DatumToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DiktatzeichenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator()
        Me.BBlockBeginnenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BBlockBeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NummerierunginnerhalbBlockToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Auftraggeber1BeteiligterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnredeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VorUndNachnameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XNachnameVornameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VNurVornameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NNurNachnameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NachnameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OrtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelefonUndFaxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FNurTelefaxnummernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EEMailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HHomepageToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BankToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ABankNurNameOrtBLZToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BBankNurKontonummerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CBankNurBICToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DBankNurIBANToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NStaatsangehörigkeitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ANurVertretungsverhältnisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BNurGeburtsnameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BevollmächtigterAdressnummer1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnredeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.VorUndNachnameToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.XNachnameVornameToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.VVornameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NNachnameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NachnameToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StraßeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OrtToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelefonUndFaxToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FNurTelefonnummernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HHomepageToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BankToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ABankNurNameOrtBLZToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BBankNurKontonummerToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DBankNurIBANToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NStaatsangehörigkeitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsnameUndVertreterverhältnisToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ANurVertretungsverhältnisToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BNurGeburtsnameToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.Gegner13BeteiligterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnredeToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdresszusatzUndGgfVerteterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VorUndNachnameToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.XNachnameVornameToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.VNurVornameToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NNurNachnameToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NachnameToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StraßeToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OrtToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelefonUndFaxToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FTelefaxnummernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EEMailToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HHomepageToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BankToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ABankNurNameOrtBLZToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BBankNurKontonummerToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CBankNurBICToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DBankNurIBANToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NStaatsangehörigkeitToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ANurVertretungsverhältnisToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BNurGeburtsdatumToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BevollmächtigterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnredeToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.VorUndNachnameToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.XNachnameVornameToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NNurNachnameToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NachnameToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.StraßeToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OrtToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TelefonUndFaxToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FNurTelefaxnummerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EEMailToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HHomepageToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BankToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ABankNurNameOrtBLZToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BBankNurKontonummerToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CBankNurBICToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DBankNurIBANToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.NStaatsangehörigkeitToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ANurVertretungsverhältnisToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BNurGeburtsnameToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.WDMToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpToolBar1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CrtlRTFext1
        '
        Me.CrtlRTFext1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.CrtlRTFext1.AufrufAusWord = False
        Me.CrtlRTFext1.DetectURLs = True
        Me.CrtlRTFext1.EndungPlatzhalterVisible = False
        Me.CrtlRTFext1.Hilfedatei = Nothing
        Me.CrtlRTFext1.Location = New System.Drawing.Point(0, 28)
        Me.CrtlRTFext1.Name = "CrtlRTFext1"
        Me.CrtlRTFext1.SelectedMask = Nothing
        Me.CrtlRTFext1.Size = New System.Drawing.Size(509, 322)
        Me.CrtlRTFext1.TabIndex = 0
        Me.CrtlRTFext1.TextReadOnly = False
        Me.CrtlRTFext1.WdmKurz = Nothing
        Me.CrtlRTFext1.WDMPlatzhalterVisible = False
        Me.CrtlRTFext1.WordWrap = True
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPlatzhalter})
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(509, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'mnuPlatzhalter
        '
        Me.mnuPlatzhalter.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.mnuPlatzhalter.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ArtikelPronomenToolStripMenuItem, Me.RechnendeTextbausteineToolStripMenuItem, Me.StammdatenToolStripMenuItem, Me.WDMToolStripMenuItem})
        Me.mnuPlatzhalter.Image = CType(resources.GetObject("mnuPlatzhalter.Image"), System.Drawing.Image)
        Me.mnuPlatzhalter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.mnuPlatzhalter.Name = "mnuPlatzhalter"
        Me.mnuPlatzhalter.Size = New System.Drawing.Size(78, 23)
        Me.mnuPlatzhalter.Text = "Platzhalter"
        '
        'ArtikelPronomenToolStripMenuItem
        '
        Me.ArtikelPronomenToolStripMenuItem.Name = "ArtikelPronomenToolStripMenuItem"
        Me.ArtikelPronomenToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.ArtikelPronomenToolStripMenuItem.Text = "Artikel/Pronomen/Endungen"
        '
        'RechnendeTextbausteineToolStripMenuItem
        '
        Me.RechnendeTextbausteineToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FreieVariablenToolStripMenuItem, Me.VordefinierteVariablenToolStripMenuItem, Me.FormatierungenOperatorenToolStripMenuItem})
        Me.RechnendeTextbausteineToolStripMenuItem.Name = "RechnendeTextbausteineToolStripMenuItem"
        Me.RechnendeTextbausteineToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.RechnendeTextbausteineToolStripMenuItem.Text = "Rechnende Textbausteine"
        '
        'FreieVariablenToolStripMenuItem
        '
        Me.FreieVariablenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.E1FreieRechenvariableToolStripMenuItem, Me.E2FreieRechenvariableToolStripMenuItem, Me.E3FreieRechenvariableToolStripMenuItem, Me.E4FreieRechenvariableToolStripMenuItem, Me.E5FreieRechenvariableToolStripMenuItem, Me.E6FreieRechenvariableToolStripMenuItem, Me.E7FreieRechenvariableToolStripMenuItem, Me.E8FreieRechenvariableToolStripMenuItem, Me.E9FreieRechenvariableToolStripMenuItem, Me.E10FreieRechenvariableToolStripMenuItem, Me.E11ToolStripMenuItem, Me.EToolStripMenuItem, Me.E13FreieRechenvariableToolStripMenuItem, Me.E14FreieRechenvariableToolStripMenuItem, Me.E15FreieRechenvariableToolStripMenuItem, Me.E16FreieRechenvariableToolStripMenuItem, Me.E18FreieRechenvariableToolStripMenuItem, Me.E19FreieRechenvariableToolStripMenuItem, Me.E27FreieRechenvariableToolStripMenuItem})
        Me.FreieVariablenToolStripMenuItem.Name = "FreieVariablenToolStripMenuItem"
        Me.FreieVariablenToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.FreieVariablenToolStripMenuItem.Text = "Freie Variablen"
        '
        'E1FreieRechenvariableToolStripMenuItem
        '
        Me.E1FreieRechenvariableToolStripMenuItem.Name = "E1FreieRechenvariableToolStripMenuItem"
        Me.E1FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E1FreieRechenvariableToolStripMenuItem.Text = "e1   freie Rechenvariable"
        '
        'E2FreieRechenvariableToolStripMenuItem
        '
        Me.E2FreieRechenvariableToolStripMenuItem.Name = "E2FreieRechenvariableToolStripMenuItem"
        Me.E2FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E2FreieRechenvariableToolStripMenuItem.Text = "e2   freie Rechenvariable"
        '
        'E3FreieRechenvariableToolStripMenuItem
        '
        Me.E3FreieRechenvariableToolStripMenuItem.Name = "E3FreieRechenvariableToolStripMenuItem"
        Me.E3FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E3FreieRechenvariableToolStripMenuItem.Text = "e3   freie Rechenvariable"
        '
        'E4FreieRechenvariableToolStripMenuItem
        '
        Me.E4FreieRechenvariableToolStripMenuItem.Name = "E4FreieRechenvariableToolStripMenuItem"
        Me.E4FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E4FreieRechenvariableToolStripMenuItem.Text = "e4   freie Rechenvariable"
        '
        'E5FreieRechenvariableToolStripMenuItem
        '
        Me.E5FreieRechenvariableToolStripMenuItem.Name = "E5FreieRechenvariableToolStripMenuItem"
        Me.E5FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E5FreieRechenvariableToolStripMenuItem.Text = "e5   freie Rechenvariable"
        '
        'E6FreieRechenvariableToolStripMenuItem
        '
        Me.E6FreieRechenvariableToolStripMenuItem.Name = "E6FreieRechenvariableToolStripMenuItem"
        Me.E6FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E6FreieRechenvariableToolStripMenuItem.Text = "e6   freie Rechenvariable"
        '
        'E7FreieRechenvariableToolStripMenuItem
        '
        Me.E7FreieRechenvariableToolStripMenuItem.Name = "E7FreieRechenvariableToolStripMenuItem"
        Me.E7FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E7FreieRechenvariableToolStripMenuItem.Text = "e7   freie Rechenvariable"
        '
        'E8FreieRechenvariableToolStripMenuItem
        '
        Me.E8FreieRechenvariableToolStripMenuItem.Name = "E8FreieRechenvariableToolStripMenuItem"
        Me.E8FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E8FreieRechenvariableToolStripMenuItem.Text = "e8   freie Rechenvariable"
        '
        'E9FreieRechenvariableToolStripMenuItem
        '
        Me.E9FreieRechenvariableToolStripMenuItem.Name = "E9FreieRechenvariableToolStripMenuItem"
        Me.E9FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E9FreieRechenvariableToolStripMenuItem.Text = "e9   freie Rechenvariable"
        '
        'E10FreieRechenvariableToolStripMenuItem
        '
        Me.E10FreieRechenvariableToolStripMenuItem.Name = "E10FreieRechenvariableToolStripMenuItem"
        Me.E10FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E10FreieRechenvariableToolStripMenuItem.Text = "e10   freie Rechenvariable"
        '
        'E11ToolStripMenuItem
        '
        Me.E11ToolStripMenuItem.Name = "E11ToolStripMenuItem"
        Me.E11ToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E11ToolStripMenuItem.Text = "e11   freie Rechenvariable"
        '
        'EToolStripMenuItem
        '
        Me.EToolStripMenuItem.Name = "EToolStripMenuItem"
        Me.EToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.EToolStripMenuItem.Text = "e12   freie Rechenvariable"
        '
        'E13FreieRechenvariableToolStripMenuItem
        '
        Me.E13FreieRechenvariableToolStripMenuItem.Name = "E13FreieRechenvariableToolStripMenuItem"
        Me.E13FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E13FreieRechenvariableToolStripMenuItem.Text = "e13   freie Rechenvariable"
        '
        'E14FreieRechenvariableToolStripMenuItem
        '
        Me.E14FreieRechenvariableToolStripMenuItem.Name = "E14FreieRechenvariableToolStripMenuItem"
        Me.E14FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E14FreieRechenvariableToolStripMenuItem.Text = "e14   freie Rechenvariable"
        '
        'E15FreieRechenvariableToolStripMenuItem
        '
        Me.E15FreieRechenvariableToolStripMenuItem.Name = "E15FreieRechenvariableToolStripMenuItem"
        Me.E15FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E15FreieRechenvariableToolStripMenuItem.Text = "e15   freie Rechenvariable"
        '
        'E16FreieRechenvariableToolStripMenuItem
        '
        Me.E16FreieRechenvariableToolStripMenuItem.Name = "E16FreieRechenvariableToolStripMenuItem"
        Me.E16FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E16FreieRechenvariableToolStripMenuItem.Text = "e16   freie Rechenvariable"
        '
        'E18FreieRechenvariableToolStripMenuItem
        '
        Me.E18FreieRechenvariableToolStripMenuItem.Name = "E18FreieRechenvariableToolStripMenuItem"
        Me.E18FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E18FreieRechenvariableToolStripMenuItem.Text = "e18   freie Rechenvariable"
        '
        'E19FreieRechenvariableToolStripMenuItem
        '
        Me.E19FreieRechenvariableToolStripMenuItem.Name = "E19FreieRechenvariableToolStripMenuItem"
        Me.E19FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E19FreieRechenvariableToolStripMenuItem.Text = "e19   freie Rechenvariable"
        '
        'E27FreieRechenvariableToolStripMenuItem
        '
        Me.E27FreieRechenvariableToolStripMenuItem.Name = "E27FreieRechenvariableToolStripMenuItem"
        Me.E27FreieRechenvariableToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.E27FreieRechenvariableToolStripMenuItem.Text = "e27   freie Rechenvariable"
        '
        'VordefinierteVariablenToolStripMenuItem
        '
        Me.VordefinierteVariablenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.E20RAGebührToolStripMenuItem, Me.E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem, Me.E22UmsatzsteuersatzProzentToolStripMenuItem, Me.E23UmsatzsteuersatzFaktorToolStripMenuItem, Me.E24UmrechnungsfaktorEUROToolStripMenuItem, Me.E25GebührNachKostenordnungToolStripMenuItem, Me.E26GebührNachGerichtskostentabelleToolStripMenuItem, Me.E27HebegebührRAToolStripMenuItem, Me.E29HebegebührNotarToolStripMenuItem, Me.E30AufrundungAufEineNachkommastelleToolStripMenuItem})
        Me.VordefinierteVariablenToolStripMenuItem.Name = "VordefinierteVariablenToolStripMenuItem"
        Me.VordefinierteVariablenToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.VordefinierteVariablenToolStripMenuItem.Text = "Vordefinierte Variablen"
        '
        'E20RAGebührToolStripMenuItem
        '
        Me.E20RAGebührToolStripMenuItem.Name = "E20RAGebührToolStripMenuItem"
        Me.E20RAGebührToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E20RAGebührToolStripMenuItem.Text = "e20   RA-Gebühr"
        '
        'E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem
        '
        Me.E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem.Name = "E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem"
        Me.E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E21AnzahlAuftraggeberfürGebührenerhöhungToolStripMenuItem.Text = "e21   Anzahl Auftraggeber (für Gebührenerhöhung)"
        '
        'E22UmsatzsteuersatzProzentToolStripMenuItem
        '
        Me.E22UmsatzsteuersatzProzentToolStripMenuItem.Name = "E22UmsatzsteuersatzProzentToolStripMenuItem"
        Me.E22UmsatzsteuersatzProzentToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E22UmsatzsteuersatzProzentToolStripMenuItem.Text = "e22   Umsatzsteuersatz (Prozent)"
        '
        'E23UmsatzsteuersatzFaktorToolStripMenuItem
        '
        Me.E23UmsatzsteuersatzFaktorToolStripMenuItem.Name = "E23UmsatzsteuersatzFaktorToolStripMenuItem"
        Me.E23UmsatzsteuersatzFaktorToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E23UmsatzsteuersatzFaktorToolStripMenuItem.Text = "e23   Umsatzsteuersatz (Faktor)"
        '
        'E24UmrechnungsfaktorEUROToolStripMenuItem
        '
        Me.E24UmrechnungsfaktorEUROToolStripMenuItem.Name = "E24UmrechnungsfaktorEUROToolStripMenuItem"
        Me.E24UmrechnungsfaktorEUROToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E24UmrechnungsfaktorEUROToolStripMenuItem.Text = "e24   Umrechnungsfaktor EURO"
        '
        'E25GebührNachKostenordnungToolStripMenuItem
        '
        Me.E25GebührNachKostenordnungToolStripMenuItem.Name = "E25GebührNachKostenordnungToolStripMenuItem"
        Me.E25GebührNachKostenordnungToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E25GebührNachKostenordnungToolStripMenuItem.Text = "e25   Gebühr nach Kostenordnung"
        '
        'E26GebührNachGerichtskostentabelleToolStripMenuItem
        '
        Me.E26GebührNachGerichtskostentabelleToolStripMenuItem.Name = "E26GebührNachGerichtskostentabelleToolStripMenuItem"
        Me.E26GebührNachGerichtskostentabelleToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E26GebührNachGerichtskostentabelleToolStripMenuItem.Text = "e26   Gebühr nach Gerichtskostentabelle"
        '
        'E27HebegebührRAToolStripMenuItem
        '
        Me.E27HebegebührRAToolStripMenuItem.Name = "E27HebegebührRAToolStripMenuItem"
        Me.E27HebegebührRAToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E27HebegebührRAToolStripMenuItem.Text = "e28   Hebegebühr RA"
        '
        'E29HebegebührNotarToolStripMenuItem
        '
        Me.E29HebegebührNotarToolStripMenuItem.Name = "E29HebegebührNotarToolStripMenuItem"
        Me.E29HebegebührNotarToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E29HebegebührNotarToolStripMenuItem.Text = "e29   Hebegebühr Notar"
        '
        'E30AufrundungAufEineNachkommastelleToolStripMenuItem
        '
        Me.E30AufrundungAufEineNachkommastelleToolStripMenuItem.Name = "E30AufrundungAufEineNachkommastelleToolStripMenuItem"
        Me.E30AufrundungAufEineNachkommastelleToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.E30AufrundungAufEineNachkommastelleToolStripMenuItem.Text = "e30   Aufrundung auf eine Nachkommastelle"
        '
        'FormatierungenOperatorenToolStripMenuItem
        '
        Me.FormatierungenOperatorenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RechenblockBeginnenToolStripMenuItem, Me.AlleVariablenAufNullZurücksetzenToolStripMenuItem, Me.ToolStripMenuItem1, Me.RechenanweisungSichtbarToolStripMenuItem, Me.RechenanweisungUnsichtbarToolStripMenuItem, Me.IfToolStripMenuItem, Me.ToolStripMenuItem2, Me.FormatierungszeichenToolStripMenuItem, Me.RechenzeileNachBerechnungLöschenToolStripMenuItem, Me.ToolStripMenuItem3, Me.ZuweisungBedingungGleichToolStripMenuItem, Me.BedingungUngleichToolStripMenuItem, Me.BedingungKleinerAlsToolStripMenuItem, Me.BedingungKleinerOderGleichToolStripMenuItem, Me.BedingungGrößerAlsToolStripMenuItem, Me.BedingungGrößerOderGleichToolStripMenuItem, Me.ToolStripMenuItem4, Me.RechenanweisungAdditionToolStripMenuItem, Me.RechenanweisungSubtraktionToolStripMenuItem, Me.RechenanweisungMultiplikationToolStripMenuItem, Me.RechenanweisungDivisionErgebnisGerundetToolStripMenuItem, Me.RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem})
        Me.FormatierungenOperatorenToolStripMenuItem.Name = "FormatierungenOperatorenToolStripMenuItem"
        Me.FormatierungenOperatorenToolStripMenuItem.Size = New System.Drawing.Size(233, 22)
        Me.FormatierungenOperatorenToolStripMenuItem.Text = "Formatierungen / Operatoren"
        '
        'RechenblockBeginnenToolStripMenuItem
        '
        Me.RechenblockBeginnenToolStripMenuItem.Name = "RechenblockBeginnenToolStripMenuItem"
        Me.RechenblockBeginnenToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenblockBeginnenToolStripMenuItem.Text = "&&&&*     Rechenblock beginnen"
        '
        'AlleVariablenAufNullZurücksetzenToolStripMenuItem
        '
        Me.AlleVariablenAufNullZurücksetzenToolStripMenuItem.Name = "AlleVariablenAufNullZurücksetzenToolStripMenuItem"
        Me.AlleVariablenAufNullZurücksetzenToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.AlleVariablenAufNullZurücksetzenToolStripMenuItem.Text = "&&&&#    Alle Variablen auf Null zurücksetzen"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(368, 6)
        '
        'RechenanweisungSichtbarToolStripMenuItem
        '
        Me.RechenanweisungSichtbarToolStripMenuItem.Name = "RechenanweisungSichtbarToolStripMenuItem"
        Me.RechenanweisungSichtbarToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenanweisungSichtbarToolStripMenuItem.Text = "()         Rechenanweisung sichtbar"
        '
        'RechenanweisungUnsichtbarToolStripMenuItem
        '
        Me.RechenanweisungUnsichtbarToolStripMenuItem.Name = "RechenanweisungUnsichtbarToolStripMenuItem"
        Me.RechenanweisungUnsichtbarToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenanweisungUnsichtbarToolStripMenuItem.Text = "!!         Rechenanweisung unsichtbar"
        '
        'IfToolStripMenuItem
        '
        Me.IfToolStripMenuItem.Name = "IfToolStripMenuItem"
        Me.IfToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.IfToolStripMenuItem.Text = "!if!!!     Wenn dann Bedingung"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(368, 6)
        '
        'FormatierungszeichenToolStripMenuItem
        '
        Me.FormatierungszeichenToolStripMenuItem.Name = "FormatierungszeichenToolStripMenuItem"
        Me.FormatierungszeichenToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.FormatierungszeichenToolStripMenuItem.Text = "$         Formatierungszeichen"
        '
        'RechenzeileNachBerechnungLöschenToolStripMenuItem
        '
        Me.RechenzeileNachBerechnungLöschenToolStripMenuItem.Name = "RechenzeileNachBerechnungLöschenToolStripMenuItem"
        Me.RechenzeileNachBerechnungLöschenToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenzeileNachBerechnungLöschenToolStripMenuItem.Text = ".          Rechenzeile nach Berechnung löschen"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(368, 6)
        '
        'ZuweisungBedingungGleichToolStripMenuItem
        '
        Me.ZuweisungBedingungGleichToolStripMenuItem.Name = "ZuweisungBedingungGleichToolStripMenuItem"
        Me.ZuweisungBedingungGleichToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.ZuweisungBedingungGleichToolStripMenuItem.Text = "=         Zuweisung / Bedingung gleich"
        '
        'BedingungUngleichToolStripMenuItem
        '
        Me.BedingungUngleichToolStripMenuItem.Name = "BedingungUngleichToolStripMenuItem"
        Me.BedingungUngleichToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.BedingungUngleichToolStripMenuItem.Text = "><      Bedingung ungleich"
        '
        'BedingungKleinerAlsToolStripMenuItem
        '
        Me.BedingungKleinerAlsToolStripMenuItem.Name = "BedingungKleinerAlsToolStripMenuItem"
        Me.BedingungKleinerAlsToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.BedingungKleinerAlsToolStripMenuItem.Text = "<        Bedingung kleiner als"
        '
        'BedingungKleinerOderGleichToolStripMenuItem
        '
        Me.BedingungKleinerOderGleichToolStripMenuItem.Name = "BedingungKleinerOderGleichToolStripMenuItem"
        Me.BedingungKleinerOderGleichToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.BedingungKleinerOderGleichToolStripMenuItem.Text = "<=      Bedingung kleiner oder gleich"
        '
        'BedingungGrößerAlsToolStripMenuItem
        '
        Me.BedingungGrößerAlsToolStripMenuItem.Name = "BedingungGrößerAlsToolStripMenuItem"
        Me.BedingungGrößerAlsToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.BedingungGrößerAlsToolStripMenuItem.Text = ">        Bedingung größer als"
        '
        'BedingungGrößerOderGleichToolStripMenuItem
        '
        Me.BedingungGrößerOderGleichToolStripMenuItem.Name = "BedingungGrößerOderGleichToolStripMenuItem"
        Me.BedingungGrößerOderGleichToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.BedingungGrößerOderGleichToolStripMenuItem.Text = ">=      Bedingung größer oder gleich"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(368, 6)
        '
        'RechenanweisungAdditionToolStripMenuItem
        '
        Me.RechenanweisungAdditionToolStripMenuItem.Name = "RechenanweisungAdditionToolStripMenuItem"
        Me.RechenanweisungAdditionToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenanweisungAdditionToolStripMenuItem.Text = "+        Rechenanweisung Addition"
        '
        'RechenanweisungSubtraktionToolStripMenuItem
        '
        Me.RechenanweisungSubtraktionToolStripMenuItem.Name = "RechenanweisungSubtraktionToolStripMenuItem"
        Me.RechenanweisungSubtraktionToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenanweisungSubtraktionToolStripMenuItem.Text = "-         Rechenanweisung Subtraktion"
        '
        'RechenanweisungMultiplikationToolStripMenuItem
        '
        Me.RechenanweisungMultiplikationToolStripMenuItem.Name = "RechenanweisungMultiplikationToolStripMenuItem"
        Me.RechenanweisungMultiplikationToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenanweisungMultiplikationToolStripMenuItem.Text = "*        Rechenanweisung Multiplikation"
        '
        'RechenanweisungDivisionErgebnisGerundetToolStripMenuItem
        '
        Me.RechenanweisungDivisionErgebnisGerundetToolStripMenuItem.Name = "RechenanweisungDivisionErgebnisGerundetToolStripMenuItem"
        Me.RechenanweisungDivisionErgebnisGerundetToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenanweisungDivisionErgebnisGerundetToolStripMenuItem.Text = "/         Rechenanweisung Division, Ergebnis gerundet"
        '
        'RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem
        '
        Me.RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem.Name = "RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem"
        Me.RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem.Size = New System.Drawing.Size(371, 22)
        Me.RechenanweisungDivisionErgebnisUngerundetToolStripMenuItem.Text = "\        Rechenanweisung Division, Ergebnis ungerundet"
        '
        'StammdatenToolStripMenuItem
        '
        Me.StammdatenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllgemeineAktendatenToolStripMenuItem, Me.Auftraggeber1BeteiligterToolStripMenuItem, Me.BevollmächtigterAdressnummer1ToolStripMenuItem, Me.Gegner13BeteiligterToolStripMenuItem, Me.BevollmächtigterToolStripMenuItem})
        Me.StammdatenToolStripMenuItem.Name = "StammdatenToolStripMenuItem"
        Me.StammdatenToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.StammdatenToolStripMenuItem.Text = "Stammdaten"
        '
        'AllgemeineAktendatenToolStripMenuItem
        '
        Me.AllgemeineAktendatenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Betreffzeile1AusKorrespondenzadresseToolStripMenuItem, Me.Betreffzeile2AusKorrespondenzadresseToolStripMenuItem, Me.Betreffzeile3AusKorrespondenzadresseToolStripMenuItem, Me.AktenkurzbezeichnungToolStripMenuItem, Me.AktenkurzbezeichnungGedrehtToolStripMenuItem, Me.AktennummerToolStripMenuItem, Me.AktenlangbezeichnungToolStripMenuItem, Me.ToolStripMenuItem6, Me.AnzahlAuftraggeberToolStripMenuItem, Me.GegenstandswertToolStripMenuItem, Me.AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem, Me.AktensachbearbeiterToolStripMenuItem, Me.ToolStripMenuItem5, Me.DatumToolStripMenuItem, Me.DiktatzeichenToolStripMenuItem, Me.ToolStripMenuItem7, Me.BBlockBeginnenToolStripMenuItem, Me.BBlockBeendenToolStripMenuItem, Me.NummerierunginnerhalbBlockToolStripMenuItem})
        Me.AllgemeineAktendatenToolStripMenuItem.Name = "AllgemeineAktendatenToolStripMenuItem"
        Me.AllgemeineAktendatenToolStripMenuItem.Size = New System.Drawing.Size(302, 22)
        Me.AllgemeineAktendatenToolStripMenuItem.Text = "Allgemeine Aktendaten"
        '
        'Betreffzeile1AusKorrespondenzadresseToolStripMenuItem
        '
        Me.Betreffzeile1AusKorrespondenzadresseToolStripMenuItem.Name = "Betreffzeile1AusKorrespondenzadresseToolStripMenuItem"
        Me.Betreffzeile1AusKorrespondenzadresseToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.Betreffzeile1AusKorrespondenzadresseToolStripMenuItem.Text = "$1     Betreffzeile 1 aus Korrespondenzadresse"
        '
        'Betreffzeile2AusKorrespondenzadresseToolStripMenuItem
        '
        Me.Betreffzeile2AusKorrespondenzadresseToolStripMenuItem.Name = "Betreffzeile2AusKorrespondenzadresseToolStripMenuItem"
        Me.Betreffzeile2AusKorrespondenzadresseToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.Betreffzeile2AusKorrespondenzadresseToolStripMenuItem.Text = "$2     Betreffzeile 2 aus Korrespondenzadresse"
        '
        'Betreffzeile3AusKorrespondenzadresseToolStripMenuItem
        '
        Me.Betreffzeile3AusKorrespondenzadresseToolStripMenuItem.Name = "Betreffzeile3AusKorrespondenzadresseToolStripMenuItem"
        Me.Betreffzeile3AusKorrespondenzadresseToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.Betreffzeile3AusKorrespondenzadresseToolStripMenuItem.Text = "$3     Betreffzeile 3 aus Korrespondenzadresse"
        '
        'AktenkurzbezeichnungToolStripMenuItem
        '
        Me.AktenkurzbezeichnungToolStripMenuItem.Name = "AktenkurzbezeichnungToolStripMenuItem"
        Me.AktenkurzbezeichnungToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.AktenkurzbezeichnungToolStripMenuItem.Text = "$4     Aktenkurzbezeichnung"
        '
        'AktenkurzbezeichnungGedrehtToolStripMenuItem
        '
        Me.AktenkurzbezeichnungGedrehtToolStripMenuItem.Name = "AktenkurzbezeichnungGedrehtToolStripMenuItem"
        Me.AktenkurzbezeichnungGedrehtToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.AktenkurzbezeichnungGedrehtToolStripMenuItem.Text = "$5     Aktenkurzbezeichnung gedreht"
        '
        'AktennummerToolStripMenuItem
        '
        Me.AktennummerToolStripMenuItem.Name = "AktennummerToolStripMenuItem"
        Me.AktennummerToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.AktennummerToolStripMenuItem.Text = "$6     Aktennummer"
        '
        'AktenlangbezeichnungToolStripMenuItem
        '
        Me.AktenlangbezeichnungToolStripMenuItem.Name = "AktenlangbezeichnungToolStripMenuItem"
        Me.AktenlangbezeichnungToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.AktenlangbezeichnungToolStripMenuItem.Text = "$7     Aktenlangbezeichnung"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(489, 22)
        Me.ToolStripMenuItem6.Text = "$8     Aktenkurzbezeichnung"
        '
        'AnzahlAuftraggeberToolStripMenuItem
        '
        Me.AnzahlAuftraggeberToolStripMenuItem.Name = "AnzahlAuftraggeberToolStripMenuItem"
        Me.AnzahlAuftraggeberToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.AnzahlAuftraggeberToolStripMenuItem.Text = "$9     Anzahl Auftraggeber"
        '
        'GegenstandswertToolStripMenuItem
        '
        Me.GegenstandswertToolStripMenuItem.Name = "GegenstandswertToolStripMenuItem"
        Me.GegenstandswertToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.GegenstandswertToolStripMenuItem.Text = "$10   Gegenstandswert"
        '
        'AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem
        '
        Me.AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem.Name = "AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem"
        Me.AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.AktennummerMitAktensachbearbeiterReferatUndAktenToolStripMenuItem.Text = "$57   Aktennummer mit Aktensachbearbeiter, Referat und Aktenkennzeichen"
        '
        'AktensachbearbeiterToolStripMenuItem
        '
        Me.AktensachbearbeiterToolStripMenuItem.Name = "AktensachbearbeiterToolStripMenuItem"
        Me.AktensachbearbeiterToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.AktensachbearbeiterToolStripMenuItem.Text = "$69   Aktensachbearbeiter"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(486, 6)
        '
        'DatumToolStripMenuItem
        '
        Me.DatumToolStripMenuItem.Name = "DatumToolStripMenuItem"
        Me.DatumToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.DatumToolStripMenuItem.Text = "$56   Datum"
        '
        'DiktatzeichenToolStripMenuItem
        '
        Me.DiktatzeichenToolStripMenuItem.Name = "DiktatzeichenToolStripMenuItem"
        Me.DiktatzeichenToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.DiktatzeichenToolStripMenuItem.Text = "$58   Diktatzeichen"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(486, 6)
        '
        'BBlockBeginnenToolStripMenuItem
        '
        Me.BBlockBeginnenToolStripMenuItem.Name = "BBlockBeginnenToolStripMenuItem"
        Me.BBlockBeginnenToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.BBlockBeginnenToolStripMenuItem.Text = "$B+  Block beginnen"
        '
        'BBlockBeendenToolStripMenuItem
        '
        Me.BBlockBeendenToolStripMenuItem.Name = "BBlockBeendenToolStripMenuItem"
        Me.BBlockBeendenToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.BBlockBeendenToolStripMenuItem.Text = "$B-   Block beenden"
        '
        'NummerierunginnerhalbBlockToolStripMenuItem
        '
        Me.NummerierunginnerhalbBlockToolStripMenuItem.Name = "NummerierunginnerhalbBlockToolStripMenuItem"
        Me.NummerierunginnerhalbBlockToolStripMenuItem.Size = New System.Drawing.Size(489, 22)
        Me.NummerierunginnerhalbBlockToolStripMenuItem.Text = "(#)    Nummerierung (innerhalb Block)"
        '
        'Auftraggeber1BeteiligterToolStripMenuItem
        '
        Me.Auftraggeber1BeteiligterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AnredeToolStripMenuItem, Me.AdresszusatzUndGgfVertreterToolStripMenuItem, Me.VorUndNachnameToolStripMenuItem, Me.XNachnameVornameToolStripMenuItem, Me.VNurVornameToolStripMenuItem, Me.NNurNachnameToolStripMenuItem, Me.NachnameToolStripMenuItem, Me.ToolStripMenuItem9, Me.OrtToolStripMenuItem, Me.TelefonUndFaxToolStripMenuItem, Me.TAlleTelefonnummernOhneFaxToolStripMenuItem, Me.FNurTelefaxnummernToolStripMenuItem, Me.EEMailToolStripMenuItem, Me.HHomepageToolStripMenuItem, Me.BankToolStripMenuItem, Me.ABankNurNameOrtBLZToolStripMenuItem, Me.BBankNurKontonummerToolStripMenuItem, Me.CBankNurBICToolStripMenuItem, Me.DBankNurIBANToolStripMenuItem, Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem, Me.BGeburtsortOderRegistergerichtToolStripMenuItem, Me.NStaatsangehörigkeitToolStripMenuItem, Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem, Me.ANurVertretungsverhältnisToolStripMenuItem, Me.BNurGeburtsnameToolStripMenuItem})
        Me.Auftraggeber1BeteiligterToolStripMenuItem.Name = "Auftraggeber1BeteiligterToolStripMenuItem"
        Me.Auftraggeber1BeteiligterToolStripMenuItem.Size = New System.Drawing.Size(302, 22)
        Me.Auftraggeber1BeteiligterToolStripMenuItem.Text = "Auftraggeber / 1. Beteiligter"
        '
        'AnredeToolStripMenuItem
        '
        Me.AnredeToolStripMenuItem.Name = "AnredeToolStripMenuItem"
        Me.AnredeToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.AnredeToolStripMenuItem.Text = "$11      Anrede"
        '
        'AdresszusatzUndGgfVertreterToolStripMenuItem
        '
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem.Name = "AdresszusatzUndGgfVertreterToolStripMenuItem"
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem.Text = "$12      Adresszusatz und ggf. Vertreter"
        '
        'VorUndNachnameToolStripMenuItem
        '
        Me.VorUndNachnameToolStripMenuItem.Name = "VorUndNachnameToolStripMenuItem"
        Me.VorUndNachnameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.VorUndNachnameToolStripMenuItem.Text = "$13      Vor- und Nachname"
        '
        'XNachnameVornameToolStripMenuItem
        '
        Me.XNachnameVornameToolStripMenuItem.Name = "XNachnameVornameToolStripMenuItem"
        Me.XNachnameVornameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.XNachnameVornameToolStripMenuItem.Text = "$13x    Nachname, Vorname"
        '
        'VNurVornameToolStripMenuItem
        '
        Me.VNurVornameToolStripMenuItem.Name = "VNurVornameToolStripMenuItem"
        Me.VNurVornameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.VNurVornameToolStripMenuItem.Text = "$13v    Nur Vorname"
        '
        'NNurNachnameToolStripMenuItem
        '
        Me.NNurNachnameToolStripMenuItem.Name = "NNurNachnameToolStripMenuItem"
        Me.NNurNachnameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.NNurNachnameToolStripMenuItem.Text = "$13n   Nur Nachname"
        '
        'NachnameToolStripMenuItem
        '
        Me.NachnameToolStripMenuItem.Name = "NachnameToolStripMenuItem"
        Me.NachnameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.NachnameToolStripMenuItem.Text = "$14     Nachname"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(350, 22)
        Me.ToolStripMenuItem9.Text = "$15     Straße"
        '
        'OrtToolStripMenuItem
        '
        Me.OrtToolStripMenuItem.Name = "OrtToolStripMenuItem"
        Me.OrtToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.OrtToolStripMenuItem.Text = "$16     Ort"
        '
        'TelefonUndFaxToolStripMenuItem
        '
        Me.TelefonUndFaxToolStripMenuItem.Name = "TelefonUndFaxToolStripMenuItem"
        Me.TelefonUndFaxToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.TelefonUndFaxToolStripMenuItem.Text = "$17     Telefon und Fax"
        '
        'TAlleTelefonnummernOhneFaxToolStripMenuItem
        '
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem.Name = "TAlleTelefonnummernOhneFaxToolStripMenuItem"
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem.Text = "$17t    Alle Telefonnummern ohne Fax"
        '
        'FNurTelefaxnummernToolStripMenuItem
        '
        Me.FNurTelefaxnummernToolStripMenuItem.Name = "FNurTelefaxnummernToolStripMenuItem"
        Me.FNurTelefaxnummernToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.FNurTelefaxnummernToolStripMenuItem.Text = "$17f    Nur Telefaxnummern"
        '
        'EEMailToolStripMenuItem
        '
        Me.EEMailToolStripMenuItem.Name = "EEMailToolStripMenuItem"
        Me.EEMailToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.EEMailToolStripMenuItem.Text = "$17e   E-Mail"
        '
        'HHomepageToolStripMenuItem
        '
        Me.HHomepageToolStripMenuItem.Name = "HHomepageToolStripMenuItem"
        Me.HHomepageToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.HHomepageToolStripMenuItem.Text = "$17h   Homepage"
        '
        'BankToolStripMenuItem
        '
        Me.BankToolStripMenuItem.Name = "BankToolStripMenuItem"
        Me.BankToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.BankToolStripMenuItem.Text = "$18     Bank"
        '
        'ABankNurNameOrtBLZToolStripMenuItem
        '
        Me.ABankNurNameOrtBLZToolStripMenuItem.Name = "ABankNurNameOrtBLZToolStripMenuItem"
        Me.ABankNurNameOrtBLZToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.ABankNurNameOrtBLZToolStripMenuItem.Text = "$18a   Bank: nur Name Ort BLZ"
        '
        'BBankNurKontonummerToolStripMenuItem
        '
        Me.BBankNurKontonummerToolStripMenuItem.Name = "BBankNurKontonummerToolStripMenuItem"
        Me.BBankNurKontonummerToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.BBankNurKontonummerToolStripMenuItem.Text = "$18b   Bank nur Kontonummer"
        '
        'CBankNurBICToolStripMenuItem
        '
        Me.CBankNurBICToolStripMenuItem.Name = "CBankNurBICToolStripMenuItem"
        Me.CBankNurBICToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.CBankNurBICToolStripMenuItem.Text = "$18c   Bank nur BIC"
        '
        'DBankNurIBANToolStripMenuItem
        '
        Me.DBankNurIBANToolStripMenuItem.Name = "DBankNurIBANToolStripMenuItem"
        Me.DBankNurIBANToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.DBankNurIBANToolStripMenuItem.Text = "$18d   Bank nur IBAN"
        '
        'GeburtsdatumOderHandelsregisternummerToolStripMenuItem
        '
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem.Name = "GeburtsdatumOderHandelsregisternummerToolStripMenuItem"
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem.Text = "$19    Geburtsdatum oder Handelsregisternummer"
        '
        'BGeburtsortOderRegistergerichtToolStripMenuItem
        '
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem.Name = "BGeburtsortOderRegistergerichtToolStripMenuItem"
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem.Text = "$19b  Geburtsort oder Registergericht"
        '
        'NStaatsangehörigkeitToolStripMenuItem
        '
        Me.NStaatsangehörigkeitToolStripMenuItem.Name = "NStaatsangehörigkeitToolStripMenuItem"
        Me.NStaatsangehörigkeitToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.NStaatsangehörigkeitToolStripMenuItem.Text = "$19n  Staatsangehörigkeit"
        '
        'GeburtsnameUndVertretungsverhältnisToolStripMenuItem
        '
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem.Name = "GeburtsnameUndVertretungsverhältnisToolStripMenuItem"
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem.Text = "$20    Geburtsname und Vertretungsverhältnis"
        '
        'ANurVertretungsverhältnisToolStripMenuItem
        '
        Me.ANurVertretungsverhältnisToolStripMenuItem.Name = "ANurVertretungsverhältnisToolStripMenuItem"
        Me.ANurVertretungsverhältnisToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.ANurVertretungsverhältnisToolStripMenuItem.Text = "$20a  Nur Vertretungsverhältnis"
        '
        'BNurGeburtsnameToolStripMenuItem
        '
        Me.BNurGeburtsnameToolStripMenuItem.Name = "BNurGeburtsnameToolStripMenuItem"
        Me.BNurGeburtsnameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.BNurGeburtsnameToolStripMenuItem.Text = "$20b  Nur Geburtsname"
        '
        'BevollmächtigterAdressnummer1ToolStripMenuItem
        '
        Me.BevollmächtigterAdressnummer1ToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AnredeToolStripMenuItem1, Me.AdresszusatzUndGgfVertreterToolStripMenuItem1, Me.VorUndNachnameToolStripMenuItem1, Me.XNachnameVornameToolStripMenuItem1, Me.VVornameToolStripMenuItem, Me.NNachnameToolStripMenuItem, Me.NachnameToolStripMenuItem1, Me.StraßeToolStripMenuItem, Me.OrtToolStripMenuItem1, Me.TelefonUndFaxToolStripMenuItem1, Me.TAlleTelefonnummernOhneFaxToolStripMenuItem1, Me.FNurTelefonnummernToolStripMenuItem, Me.EToolStripMenuItem1, Me.HHomepageToolStripMenuItem1, Me.BankToolStripMenuItem1, Me.ABankNurNameOrtBLZToolStripMenuItem1, Me.BBankNurKontonummerToolStripMenuItem1, Me.CToolStripMenuItem, Me.DBankNurIBANToolStripMenuItem1, Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem1, Me.BGeburtsortOderRegistergerichtToolStripMenuItem1, Me.NStaatsangehörigkeitToolStripMenuItem1, Me.GeburtsnameUndVertreterverhältnisToolStripMenuItem, Me.ANurVertretungsverhältnisToolStripMenuItem1, Me.BNurGeburtsnameToolStripMenuItem1})
        Me.BevollmächtigterAdressnummer1ToolStripMenuItem.Name = "BevollmächtigterAdressnummer1ToolStripMenuItem"
        Me.BevollmächtigterAdressnummer1ToolStripMenuItem.Size = New System.Drawing.Size(302, 22)
        Me.BevollmächtigterAdressnummer1ToolStripMenuItem.Text = "Bevollmächtigter (Adressnummer 1)"
        '
        'AnredeToolStripMenuItem1
        '
        Me.AnredeToolStripMenuItem1.Name = "AnredeToolStripMenuItem1"
        Me.AnredeToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.AnredeToolStripMenuItem1.Text = "$21      Anrede"
        '
        'AdresszusatzUndGgfVertreterToolStripMenuItem1
        '
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem1.Name = "AdresszusatzUndGgfVertreterToolStripMenuItem1"
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem1.Text = "$22      Adresszusatz und ggf. Vertreter"
        '
        'VorUndNachnameToolStripMenuItem1
        '
        Me.VorUndNachnameToolStripMenuItem1.Name = "VorUndNachnameToolStripMenuItem1"
        Me.VorUndNachnameToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.VorUndNachnameToolStripMenuItem1.Text = "$23      Vor- und Nachname"
        '
        'XNachnameVornameToolStripMenuItem1
        '
        Me.XNachnameVornameToolStripMenuItem1.Name = "XNachnameVornameToolStripMenuItem1"
        Me.XNachnameVornameToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.XNachnameVornameToolStripMenuItem1.Text = "$23x    Nachname, Vorname"
        '
        'VVornameToolStripMenuItem
        '
        Me.VVornameToolStripMenuItem.Name = "VVornameToolStripMenuItem"
        Me.VVornameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.VVornameToolStripMenuItem.Text = "$23v    nur Vorname"
        '
        'NNachnameToolStripMenuItem
        '
        Me.NNachnameToolStripMenuItem.Name = "NNachnameToolStripMenuItem"
        Me.NNachnameToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.NNachnameToolStripMenuItem.Text = "$23n   nur Nachname"
        '
        'NachnameToolStripMenuItem1
        '
        Me.NachnameToolStripMenuItem1.Name = "NachnameToolStripMenuItem1"
        Me.NachnameToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.NachnameToolStripMenuItem1.Text = "$24     Nachname"
        '
        'StraßeToolStripMenuItem
        '
        Me.StraßeToolStripMenuItem.Name = "StraßeToolStripMenuItem"
        Me.StraßeToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.StraßeToolStripMenuItem.Text = "$25     Straße"
        '
        'OrtToolStripMenuItem1
        '
        Me.OrtToolStripMenuItem1.Name = "OrtToolStripMenuItem1"
        Me.OrtToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.OrtToolStripMenuItem1.Text = "$26     Ort"
        '
        'TelefonUndFaxToolStripMenuItem1
        '
        Me.TelefonUndFaxToolStripMenuItem1.Name = "TelefonUndFaxToolStripMenuItem1"
        Me.TelefonUndFaxToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.TelefonUndFaxToolStripMenuItem1.Text = "$27     Telefon und Fax"
        '
        'TAlleTelefonnummernOhneFaxToolStripMenuItem1
        '
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem1.Name = "TAlleTelefonnummernOhneFaxToolStripMenuItem1"
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem1.Text = "$27t    Alle Telefonnummern ohne Fax"
        '
        'FNurTelefonnummernToolStripMenuItem
        '
        Me.FNurTelefonnummernToolStripMenuItem.Name = "FNurTelefonnummernToolStripMenuItem"
        Me.FNurTelefonnummernToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.FNurTelefonnummernToolStripMenuItem.Text = "$27f    Nur Telefaxnummern"
        '
        'EToolStripMenuItem1
        '
        Me.EToolStripMenuItem1.Name = "EToolStripMenuItem1"
        Me.EToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.EToolStripMenuItem1.Text = "$27e   E-Mail"
        '
        'HHomepageToolStripMenuItem1
        '
        Me.HHomepageToolStripMenuItem1.Name = "HHomepageToolStripMenuItem1"
        Me.HHomepageToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.HHomepageToolStripMenuItem1.Text = "$27h   Homepage"
        '
        'BankToolStripMenuItem1
        '
        Me.BankToolStripMenuItem1.Name = "BankToolStripMenuItem1"
        Me.BankToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.BankToolStripMenuItem1.Text = "$28     Bank"
        '
        'ABankNurNameOrtBLZToolStripMenuItem1
        '
        Me.ABankNurNameOrtBLZToolStripMenuItem1.Name = "ABankNurNameOrtBLZToolStripMenuItem1"
        Me.ABankNurNameOrtBLZToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.ABankNurNameOrtBLZToolStripMenuItem1.Text = "$28a   Bank: nur Name Ort BLZ"
        '
        'BBankNurKontonummerToolStripMenuItem1
        '
        Me.BBankNurKontonummerToolStripMenuItem1.Name = "BBankNurKontonummerToolStripMenuItem1"
        Me.BBankNurKontonummerToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.BBankNurKontonummerToolStripMenuItem1.Text = "$28b   Bank: nur Kontonummer"
        '
        'CToolStripMenuItem
        '
        Me.CToolStripMenuItem.Name = "CToolStripMenuItem"
        Me.CToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.CToolStripMenuItem.Text = "$28c   Bank: nur BIC"
        '
        'DBankNurIBANToolStripMenuItem1
        '
        Me.DBankNurIBANToolStripMenuItem1.Name = "DBankNurIBANToolStripMenuItem1"
        Me.DBankNurIBANToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.DBankNurIBANToolStripMenuItem1.Text = "$28d   Bank: nur IBAN"
        '
        'GeburtsdatumOderHandelsregisternummerToolStripMenuItem1
        '
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem1.Name = "GeburtsdatumOderHandelsregisternummerToolStripMenuItem1"
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem1.Text = "$29    Geburtsdatum oder Handelsregisternummer"
        '
        'BGeburtsortOderRegistergerichtToolStripMenuItem1
        '
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem1.Name = "BGeburtsortOderRegistergerichtToolStripMenuItem1"
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem1.Text = "$29b  Geburtsort oder Registergericht"
        '
        'NStaatsangehörigkeitToolStripMenuItem1
        '
        Me.NStaatsangehörigkeitToolStripMenuItem1.Name = "NStaatsangehörigkeitToolStripMenuItem1"
        Me.NStaatsangehörigkeitToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.NStaatsangehörigkeitToolStripMenuItem1.Text = "$29n  Staatsangehörigkeit"
        '
        'GeburtsnameUndVertreterverhältnisToolStripMenuItem
        '
        Me.GeburtsnameUndVertreterverhältnisToolStripMenuItem.Name = "GeburtsnameUndVertreterverhältnisToolStripMenuItem"
        Me.GeburtsnameUndVertreterverhältnisToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.GeburtsnameUndVertreterverhältnisToolStripMenuItem.Text = "$30    Geburtsname und Vertreterverhältnis"
        '
        'ANurVertretungsverhältnisToolStripMenuItem1
        '
        Me.ANurVertretungsverhältnisToolStripMenuItem1.Name = "ANurVertretungsverhältnisToolStripMenuItem1"
        Me.ANurVertretungsverhältnisToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.ANurVertretungsverhältnisToolStripMenuItem1.Text = "$30a  Nur Vertretungsverhältnis"
        '
        'BNurGeburtsnameToolStripMenuItem1
        '
        Me.BNurGeburtsnameToolStripMenuItem1.Name = "BNurGeburtsnameToolStripMenuItem1"
        Me.BNurGeburtsnameToolStripMenuItem1.Size = New System.Drawing.Size(350, 22)
        Me.BNurGeburtsnameToolStripMenuItem1.Text = "$30b  Nur Geburtsname"
        '
        'Gegner13BeteiligterToolStripMenuItem
        '
        Me.Gegner13BeteiligterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AnredeToolStripMenuItem2, Me.AdresszusatzUndGgfVerteterToolStripMenuItem, Me.VorUndNachnameToolStripMenuItem2, Me.XNachnameVornameToolStripMenuItem2, Me.VNurVornameToolStripMenuItem1, Me.NNurNachnameToolStripMenuItem1, Me.NachnameToolStripMenuItem2, Me.StraßeToolStripMenuItem1, Me.OrtToolStripMenuItem2, Me.TelefonUndFaxToolStripMenuItem2, Me.TAlleTelefonnummernOhneFaxToolStripMenuItem2, Me.FTelefaxnummernToolStripMenuItem, Me.EEMailToolStripMenuItem1, Me.HHomepageToolStripMenuItem2, Me.BankToolStripMenuItem2, Me.ABankNurNameOrtBLZToolStripMenuItem2, Me.BBankNurKontonummerToolStripMenuItem2, Me.CBankNurBICToolStripMenuItem1, Me.DBankNurIBANToolStripMenuItem2, Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem2, Me.BGeburtsortOderRegistergerichtToolStripMenuItem2, Me.NStaatsangehörigkeitToolStripMenuItem2, Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem1, Me.ANurVertretungsverhältnisToolStripMenuItem2, Me.BNurGeburtsdatumToolStripMenuItem})
        Me.Gegner13BeteiligterToolStripMenuItem.Name = "Gegner13BeteiligterToolStripMenuItem"
        Me.Gegner13BeteiligterToolStripMenuItem.Size = New System.Drawing.Size(302, 22)
        Me.Gegner13BeteiligterToolStripMenuItem.Text = "Gegner 1 / 3. Beteiligter"
        '
        'AnredeToolStripMenuItem2
        '
        Me.AnredeToolStripMenuItem2.Name = "AnredeToolStripMenuItem2"
        Me.AnredeToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.AnredeToolStripMenuItem2.Text = "$31      Anrede"
        '
        'AdresszusatzUndGgfVerteterToolStripMenuItem
        '
        Me.AdresszusatzUndGgfVerteterToolStripMenuItem.Name = "AdresszusatzUndGgfVerteterToolStripMenuItem"
        Me.AdresszusatzUndGgfVerteterToolStripMenuItem.Size = New System.Drawing.Size(353, 22)
        Me.AdresszusatzUndGgfVerteterToolStripMenuItem.Text = "$32      Adresszusatz und ggf. Verteter"
        '
        'VorUndNachnameToolStripMenuItem2
        '
        Me.VorUndNachnameToolStripMenuItem2.Name = "VorUndNachnameToolStripMenuItem2"
        Me.VorUndNachnameToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.VorUndNachnameToolStripMenuItem2.Text = "$33      Vor- und Nachname"
        '
        'XNachnameVornameToolStripMenuItem2
        '
        Me.XNachnameVornameToolStripMenuItem2.Name = "XNachnameVornameToolStripMenuItem2"
        Me.XNachnameVornameToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.XNachnameVornameToolStripMenuItem2.Text = "$33x    Nachname, Vorname"
        '
        'VNurVornameToolStripMenuItem1
        '
        Me.VNurVornameToolStripMenuItem1.Name = "VNurVornameToolStripMenuItem1"
        Me.VNurVornameToolStripMenuItem1.Size = New System.Drawing.Size(353, 22)
        Me.VNurVornameToolStripMenuItem1.Text = "$33v    nur Vorname"
        '
        'NNurNachnameToolStripMenuItem1
        '
        Me.NNurNachnameToolStripMenuItem1.Name = "NNurNachnameToolStripMenuItem1"
        Me.NNurNachnameToolStripMenuItem1.Size = New System.Drawing.Size(353, 22)
        Me.NNurNachnameToolStripMenuItem1.Text = "$33n   nur Nachname"
        '
        'NachnameToolStripMenuItem2
        '
        Me.NachnameToolStripMenuItem2.Name = "NachnameToolStripMenuItem2"
        Me.NachnameToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.NachnameToolStripMenuItem2.Text = "$34     Nachname"
        '
        'StraßeToolStripMenuItem1
        '
        Me.StraßeToolStripMenuItem1.Name = "StraßeToolStripMenuItem1"
        Me.StraßeToolStripMenuItem1.Size = New System.Drawing.Size(353, 22)
        Me.StraßeToolStripMenuItem1.Text = "$35     Straße"
        '
        'OrtToolStripMenuItem2
        '
        Me.OrtToolStripMenuItem2.Name = "OrtToolStripMenuItem2"
        Me.OrtToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.OrtToolStripMenuItem2.Text = "$36     Ort"
        '
        'TelefonUndFaxToolStripMenuItem2
        '
        Me.TelefonUndFaxToolStripMenuItem2.Name = "TelefonUndFaxToolStripMenuItem2"
        Me.TelefonUndFaxToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.TelefonUndFaxToolStripMenuItem2.Text = "$37     Telefon und Fax"
        '
        'TAlleTelefonnummernOhneFaxToolStripMenuItem2
        '
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem2.Name = "TAlleTelefonnummernOhneFaxToolStripMenuItem2"
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem2.Text = "$37t    Alle Telefonnummern ohne Fax"
        '
        'FTelefaxnummernToolStripMenuItem
        '
        Me.FTelefaxnummernToolStripMenuItem.Name = "FTelefaxnummernToolStripMenuItem"
        Me.FTelefaxnummernToolStripMenuItem.Size = New System.Drawing.Size(353, 22)
        Me.FTelefaxnummernToolStripMenuItem.Text = "$37f    Telefaxnummern"
        '
        'EEMailToolStripMenuItem1
        '
        Me.EEMailToolStripMenuItem1.Name = "EEMailToolStripMenuItem1"
        Me.EEMailToolStripMenuItem1.Size = New System.Drawing.Size(353, 22)
        Me.EEMailToolStripMenuItem1.Text = "$37e   E-Mail"
        '
        'HHomepageToolStripMenuItem2
        '
        Me.HHomepageToolStripMenuItem2.Name = "HHomepageToolStripMenuItem2"
        Me.HHomepageToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.HHomepageToolStripMenuItem2.Text = "$37h   Homepage"
        '
        'BankToolStripMenuItem2
        '
        Me.BankToolStripMenuItem2.Name = "BankToolStripMenuItem2"
        Me.BankToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.BankToolStripMenuItem2.Text = "$38     Bank"
        '
        'ABankNurNameOrtBLZToolStripMenuItem2
        '
        Me.ABankNurNameOrtBLZToolStripMenuItem2.Name = "ABankNurNameOrtBLZToolStripMenuItem2"
        Me.ABankNurNameOrtBLZToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.ABankNurNameOrtBLZToolStripMenuItem2.Text = "$38a   Bank: nur Name Ort BLZ"
        '
        'BBankNurKontonummerToolStripMenuItem2
        '
        Me.BBankNurKontonummerToolStripMenuItem2.Name = "BBankNurKontonummerToolStripMenuItem2"
        Me.BBankNurKontonummerToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.BBankNurKontonummerToolStripMenuItem2.Text = "$38b   Bank: nur Kontonummer"
        '
        'CBankNurBICToolStripMenuItem1
        '
        Me.CBankNurBICToolStripMenuItem1.Name = "CBankNurBICToolStripMenuItem1"
        Me.CBankNurBICToolStripMenuItem1.Size = New System.Drawing.Size(353, 22)
        Me.CBankNurBICToolStripMenuItem1.Text = "$38c   Bank: nur BIC"
        '
        'DBankNurIBANToolStripMenuItem2
        '
        Me.DBankNurIBANToolStripMenuItem2.Name = "DBankNurIBANToolStripMenuItem2"
        Me.DBankNurIBANToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.DBankNurIBANToolStripMenuItem2.Text = "$38d   Bank: nur IBAN"
        '
        'GeburtsdatumOderHandelsregisternummerToolStripMenuItem2
        '
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem2.Name = "GeburtsdatumOderHandelsregisternummerToolStripMenuItem2"
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem2.Text = "$39     Geburtsdatum oder Handelsregisternummer"
        '
        'BGeburtsortOderRegistergerichtToolStripMenuItem2
        '
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem2.Name = "BGeburtsortOderRegistergerichtToolStripMenuItem2"
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem2.Text = "$39b   Geburtsort oder Registergericht"
        '
        'NStaatsangehörigkeitToolStripMenuItem2
        '
        Me.NStaatsangehörigkeitToolStripMenuItem2.Name = "NStaatsangehörigkeitToolStripMenuItem2"
        Me.NStaatsangehörigkeitToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.NStaatsangehörigkeitToolStripMenuItem2.Text = "$39n   Staatsangehörigkeit"
        '
        'GeburtsnameUndVertretungsverhältnisToolStripMenuItem1
        '
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem1.Name = "GeburtsnameUndVertretungsverhältnisToolStripMenuItem1"
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem1.Size = New System.Drawing.Size(353, 22)
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem1.Text = "$40     Geburtsname und Vertretungsverhältnis"
        '
        'ANurVertretungsverhältnisToolStripMenuItem2
        '
        Me.ANurVertretungsverhältnisToolStripMenuItem2.Name = "ANurVertretungsverhältnisToolStripMenuItem2"
        Me.ANurVertretungsverhältnisToolStripMenuItem2.Size = New System.Drawing.Size(353, 22)
        Me.ANurVertretungsverhältnisToolStripMenuItem2.Text = "$40a   Nur Vertretungsverhältnis"
        '
        'BNurGeburtsdatumToolStripMenuItem
        '
        Me.BNurGeburtsdatumToolStripMenuItem.Name = "BNurGeburtsdatumToolStripMenuItem"
        Me.BNurGeburtsdatumToolStripMenuItem.Size = New System.Drawing.Size(353, 22)
        Me.BNurGeburtsdatumToolStripMenuItem.Text = "$40b   Nur Geburtsdatum"
        '
        'BevollmächtigterToolStripMenuItem
        '
        Me.BevollmächtigterToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AnredeToolStripMenuItem3, Me.AdresszusatzUndGgfVertreterToolStripMenuItem2, Me.VorUndNachnameToolStripMenuItem3, Me.XNachnameVornameToolStripMenuItem3, Me.ToolStripMenuItem10, Me.NNurNachnameToolStripMenuItem2, Me.NachnameToolStripMenuItem3, Me.StraßeToolStripMenuItem2, Me.OrtToolStripMenuItem3, Me.TelefonUndFaxToolStripMenuItem3, Me.TAlleTelefonnummernOhneFaxToolStripMenuItem3, Me.FNurTelefaxnummerToolStripMenuItem, Me.EEMailToolStripMenuItem2, Me.HHomepageToolStripMenuItem3, Me.BankToolStripMenuItem3, Me.ABankNurNameOrtBLZToolStripMenuItem3, Me.BBankNurKontonummerToolStripMenuItem3, Me.CBankNurBICToolStripMenuItem2, Me.DBankNurIBANToolStripMenuItem3, Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem3, Me.BGeburtsortOderRegistergerichtToolStripMenuItem3, Me.NStaatsangehörigkeitToolStripMenuItem3, Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem2, Me.ANurVertretungsverhältnisToolStripMenuItem3, Me.BNurGeburtsnameToolStripMenuItem2})
        Me.BevollmächtigterToolStripMenuItem.Name = "BevollmächtigterToolStripMenuItem"
        Me.BevollmächtigterToolStripMenuItem.Size = New System.Drawing.Size(302, 22)
        Me.BevollmächtigterToolStripMenuItem.Text = "Bevollmächtigter / Gegner 2 / 2. Beteiligter"
        '
        'AnredeToolStripMenuItem3
        '
        Me.AnredeToolStripMenuItem3.Name = "AnredeToolStripMenuItem3"
        Me.AnredeToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.AnredeToolStripMenuItem3.Text = "$41      Anrede"
        '
        'AdresszusatzUndGgfVertreterToolStripMenuItem2
        '
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem2.Name = "AdresszusatzUndGgfVertreterToolStripMenuItem2"
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem2.Size = New System.Drawing.Size(350, 22)
        Me.AdresszusatzUndGgfVertreterToolStripMenuItem2.Text = "$42      Adresszusatz und ggf. Vertreter"
        '
        'VorUndNachnameToolStripMenuItem3
        '
        Me.VorUndNachnameToolStripMenuItem3.Name = "VorUndNachnameToolStripMenuItem3"
        Me.VorUndNachnameToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.VorUndNachnameToolStripMenuItem3.Text = "$43      Vor- und Nachname"
        '
        'XNachnameVornameToolStripMenuItem3
        '
        Me.XNachnameVornameToolStripMenuItem3.Name = "XNachnameVornameToolStripMenuItem3"
        Me.XNachnameVornameToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.XNachnameVornameToolStripMenuItem3.Text = "$43x    Nachname, Vorname"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(350, 22)
        Me.ToolStripMenuItem10.Text = "$43v    nur Vorname"
        '
        'NNurNachnameToolStripMenuItem2
        '
        Me.NNurNachnameToolStripMenuItem2.Name = "NNurNachnameToolStripMenuItem2"
        Me.NNurNachnameToolStripMenuItem2.Size = New System.Drawing.Size(350, 22)
        Me.NNurNachnameToolStripMenuItem2.Text = "$43n   nur Nachname"
        '
        'NachnameToolStripMenuItem3
        '
        Me.NachnameToolStripMenuItem3.Name = "NachnameToolStripMenuItem3"
        Me.NachnameToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.NachnameToolStripMenuItem3.Text = "$44     Nachname"
        '
        'StraßeToolStripMenuItem2
        '
        Me.StraßeToolStripMenuItem2.Name = "StraßeToolStripMenuItem2"
        Me.StraßeToolStripMenuItem2.Size = New System.Drawing.Size(350, 22)
        Me.StraßeToolStripMenuItem2.Text = "$45     Straße"
        '
        'OrtToolStripMenuItem3
        '
        Me.OrtToolStripMenuItem3.Name = "OrtToolStripMenuItem3"
        Me.OrtToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.OrtToolStripMenuItem3.Text = "$46     Ort"
        '
        'TelefonUndFaxToolStripMenuItem3
        '
        Me.TelefonUndFaxToolStripMenuItem3.Name = "TelefonUndFaxToolStripMenuItem3"
        Me.TelefonUndFaxToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.TelefonUndFaxToolStripMenuItem3.Text = "$47    Telefon und Fax"
        '
        'TAlleTelefonnummernOhneFaxToolStripMenuItem3
        '
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem3.Name = "TAlleTelefonnummernOhneFaxToolStripMenuItem3"
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.TAlleTelefonnummernOhneFaxToolStripMenuItem3.Text = "$47t   Alle Telefonnummern ohne Fax"
        '
        'FNurTelefaxnummerToolStripMenuItem
        '
        Me.FNurTelefaxnummerToolStripMenuItem.Name = "FNurTelefaxnummerToolStripMenuItem"
        Me.FNurTelefaxnummerToolStripMenuItem.Size = New System.Drawing.Size(350, 22)
        Me.FNurTelefaxnummerToolStripMenuItem.Text = "$47f   Nur Telefaxnummer"
        '
        'EEMailToolStripMenuItem2
        '
        Me.EEMailToolStripMenuItem2.Name = "EEMailToolStripMenuItem2"
        Me.EEMailToolStripMenuItem2.Size = New System.Drawing.Size(350, 22)
        Me.EEMailToolStripMenuItem2.Text = "$47e  E-Mail"
        '
        'HHomepageToolStripMenuItem3
        '
        Me.HHomepageToolStripMenuItem3.Name = "HHomepageToolStripMenuItem3"
        Me.HHomepageToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.HHomepageToolStripMenuItem3.Text = "$47h  Homepage"
        '
        'BankToolStripMenuItem3
        '
        Me.BankToolStripMenuItem3.Name = "BankToolStripMenuItem3"
        Me.BankToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.BankToolStripMenuItem3.Text = "$48    Bank"
        '
        'ABankNurNameOrtBLZToolStripMenuItem3
        '
        Me.ABankNurNameOrtBLZToolStripMenuItem3.Name = "ABankNurNameOrtBLZToolStripMenuItem3"
        Me.ABankNurNameOrtBLZToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.ABankNurNameOrtBLZToolStripMenuItem3.Text = "$48a  Bank: nur Name Ort BLZ"
        '
        'BBankNurKontonummerToolStripMenuItem3
        '
        Me.BBankNurKontonummerToolStripMenuItem3.Name = "BBankNurKontonummerToolStripMenuItem3"
        Me.BBankNurKontonummerToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.BBankNurKontonummerToolStripMenuItem3.Text = "$48b  Bank: nur Kontonummer"
        '
        'CBankNurBICToolStripMenuItem2
        '
        Me.CBankNurBICToolStripMenuItem2.Name = "CBankNurBICToolStripMenuItem2"
        Me.CBankNurBICToolStripMenuItem2.Size = New System.Drawing.Size(350, 22)
        Me.CBankNurBICToolStripMenuItem2.Text = "$48c  Bank: nur BIC"
        '
        'DBankNurIBANToolStripMenuItem3
        '
        Me.DBankNurIBANToolStripMenuItem3.Name = "DBankNurIBANToolStripMenuItem3"
        Me.DBankNurIBANToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.DBankNurIBANToolStripMenuItem3.Text = "$48d  Bank: nur IBAN"
        '
        'GeburtsdatumOderHandelsregisternummerToolStripMenuItem3
        '
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem3.Name = "GeburtsdatumOderHandelsregisternummerToolStripMenuItem3"
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.GeburtsdatumOderHandelsregisternummerToolStripMenuItem3.Text = "$49    Geburtsdatum oder Handelsregisternummer"
        '
        'BGeburtsortOderRegistergerichtToolStripMenuItem3
        '
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem3.Name = "BGeburtsortOderRegistergerichtToolStripMenuItem3"
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.BGeburtsortOderRegistergerichtToolStripMenuItem3.Text = "$49b  Geburtsort oder Registergericht"
        '
        'NStaatsangehörigkeitToolStripMenuItem3
        '
        Me.NStaatsangehörigkeitToolStripMenuItem3.Name = "NStaatsangehörigkeitToolStripMenuItem3"
        Me.NStaatsangehörigkeitToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.NStaatsangehörigkeitToolStripMenuItem3.Text = "$49n  Staatsangehörigkeit"
        '
        'GeburtsnameUndVertretungsverhältnisToolStripMenuItem2
        '
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem2.Name = "GeburtsnameUndVertretungsverhältnisToolStripMenuItem2"
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem2.Size = New System.Drawing.Size(350, 22)
        Me.GeburtsnameUndVertretungsverhältnisToolStripMenuItem2.Text = "$50    Geburtsname und Vertretungsverhältnis"
        '
        'ANurVertretungsverhältnisToolStripMenuItem3
        '
        Me.ANurVertretungsverhältnisToolStripMenuItem3.Name = "ANurVertretungsverhältnisToolStripMenuItem3"
        Me.ANurVertretungsverhältnisToolStripMenuItem3.Size = New System.Drawing.Size(350, 22)
        Me.ANurVertretungsverhältnisToolStripMenuItem3.Text = "$50a  nur Vertretungsverhältnis"
        '
        'BNurGeburtsnameToolStripMenuItem2
        '
        Me.BNurGeburtsnameToolStripMenuItem2.Name = "BNurGeburtsnameToolStripMenuItem2"
        Me.BNurGeburtsnameToolStripMenuItem2.Size = New System.Drawing.Size(350, 22)
        Me.BNurGeburtsnameToolStripMenuItem2.Text = "$50b  nur Geburtsname"
        '
        'WDMToolStripMenuItem
        '
        Me.WDMToolStripMenuItem.Name = "WDMToolStripMenuItem"
        Me.WDMToolStripMenuItem.Size = New System.Drawing.Size(228, 22)
        Me.WDMToolStripMenuItem.Text = "WDM"
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 347)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(509, 35)
        Me.XpsAbschluss1.StatusTextVisible = True
        Me.XpsAbschluss1.StatusVisible = True
        Me.XpsAbschluss1.TabIndex = 2
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'frmBearbeiten
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(509, 382)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.CrtlRTFext1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "frmBearbeiten"
        Me.XpToolBar1.ResumeLayout(False)
        Me.XpToolBar1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
