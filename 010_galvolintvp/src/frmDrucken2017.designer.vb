Partial Class frmDrucken2017
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDrucken2017))
        Dim CDKSWeg1 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg
        Dim CDKSVonAnValue1 As galvolin.bu.dms.Data.CDKSVonAnValue = New galvolin.bu.dms.Data.CDKSVonAnValue
        Dim CDKSKuerzel1 As galvolin.bu.dms.Data.CDKSKuerzel = New galvolin.bu.dms.Data.CDKSKuerzel
        Dim CDKSRichtung1 As galvolin.bu.dms.Data.CDKSRichtung = New galvolin.bu.dms.Data.CDKSRichtung
        Dim CDKSWeg2 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg
        Me.XpToolBar1 = New galvolin.ui.XPToolBar
        Me.ToolStripEinstellungen = New System.Windows.Forms.ToolStripDropDownButton
        Me.WordSchnittstelleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.DruckschemaLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DruckschemaUmbenennenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DruckerlisteaktualisierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
        Me.cbRotzettel = New System.Windows.Forms.CheckBox
        Me.cbEVersand = New System.Windows.Forms.CheckBox
        Me.panSchema = New System.Windows.Forms.Panel
        Me.btnDruckschemaSpeichern = New galvolin.ui.XPButton
        Me.btnDruckschemaNeu = New galvolin.ui.XPButton
        Me.cmbDruckschema = New System.Windows.Forms.ComboBox
        Me.lblPanSchema = New System.Windows.Forms.Label
        Me.panExemplar = New System.Windows.Forms.Panel
        Me.cmbAufdruckLAbschrift = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtAnzahlLAbschrift = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtAnzahlEntwurf = New System.Windows.Forms.TextBox
        Me.cmbAufdruckAbschrift = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtAnzahlAbschriftFrei = New System.Windows.Forms.TextBox
        Me.chkAufdruckAbschrift = New galvolin.ui.XPCheckButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtAnzahlAbschrift = New System.Windows.Forms.TextBox
        Me.chkAufdruckBeglaubigteAbschrift = New galvolin.ui.XPCheckButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtAnzahlBeglaubigteAbschrift = New System.Windows.Forms.TextBox
        Me.chkAufdruckOriginal = New galvolin.ui.XPCheckButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtAnzahlOriginal = New System.Windows.Forms.TextBox
        Me.lblPanEx = New System.Windows.Forms.Label
        Me.panDrucker = New System.Windows.Forms.Panel
        Me.btnSignO = New NoFocusCueButton
        Me.btnSignA = New NoFocusCueButton
        Me.btnMarkLA = New NoFocusCueButton
        Me.btnSignLA = New NoFocusCueButton
        Me.chkFax = New galvolin.ui.XPCheckButton
        Me.chkDruck = New galvolin.ui.XPCheckButton
        Me.chkLAbschriftDuplex = New galvolin.ui.XPCheckButton
        Me.chkMarkLAbschrift = New galvolin.ui.XPCheckButton
        Me.chkSignetLAbschrift = New galvolin.ui.XPCheckButton
        Me.chkLAbschriftDuplexF = New galvolin.ui.XPCheckButton
        Me.chkLAbschriftDuplexS1 = New galvolin.ui.XPCheckButton
        Me.cmbSchachtFolgeLAbschrift = New System.Windows.Forms.ComboBox
        Me.cmbSchachtS1LAbschrift = New System.Windows.Forms.ComboBox
        Me.lblLAbschriftSchachtF = New System.Windows.Forms.Label
        Me.lblLAbschriftSchachtS1 = New System.Windows.Forms.Label
        Me.cmbDruckerLAbschrift = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.chkAbschriftDuplex = New galvolin.ui.XPCheckButton
        Me.chkSignetAbschrift = New galvolin.ui.XPCheckButton
        Me.chkAbschriftDuplexF = New galvolin.ui.XPCheckButton
        Me.chkAbschriftDuplexS1 = New galvolin.ui.XPCheckButton
        Me.cmbSchachtFolgeAbschrift = New System.Windows.Forms.ComboBox
        Me.cmbSchachtS1Abschrift = New System.Windows.Forms.ComboBox
        Me.lblAbschriftSchachtF = New System.Windows.Forms.Label
        Me.lblAbschriftSchachtS1 = New System.Windows.Forms.Label
        Me.cmbDruckerAbschrift = New System.Windows.Forms.ComboBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.chkOriginalDuplex = New galvolin.ui.XPCheckButton
        Me.chkSignetOriginal = New galvolin.ui.XPCheckButton
        Me.chkOriginalDuplexF = New galvolin.ui.XPCheckButton
        Me.chkOriginalDuplexS1 = New galvolin.ui.XPCheckButton
        Me.Label14 = New System.Windows.Forms.Label
        Me.cmbSchachtFolgeOriginal = New System.Windows.Forms.ComboBox
        Me.cmbSchachtS1Original = New System.Windows.Forms.ComboBox
        Me.lblOriginalSchachtF = New System.Windows.Forms.Label
        Me.lblOriginalSchachtS1 = New System.Windows.Forms.Label
        Me.cmbDruckerOriginal = New System.Windows.Forms.ComboBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblPanDrucker = New System.Windows.Forms.Label
        Me.panMandant = New System.Windows.Forms.Panel
        Me.picSignatur = New System.Windows.Forms.PictureBox
        Me.chkSignatur = New galvolin.ui.XPCheckButton
        Me.chkEBriefNew = New galvolin.ui.XPCheckButton
        Me.chkEBriefOriginal = New galvolin.ui.XPCheckButton
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.chkKBdruck = New galvolin.ui.XPCheckButton
        Me.chkEMailKB = New galvolin.ui.XPCheckButton
        Me.chkEMailPDF = New galvolin.ui.XPCheckButton
        Me.chkEMailText = New galvolin.ui.XPCheckButton
        Me.lblPanMandant = New System.Windows.Forms.Label
        Me.panZustell = New System.Windows.Forms.Panel
        Me.chkAutoZustell = New galvolin.ui.XPCheckButton
        Me.chkEB = New galvolin.ui.XPCheckButton
        Me.XPComboAZ = New galvolin.ui.XPCombo
        Me.optZA1 = New galvolin.ui.XPRadioButton
        Me.optZA2 = New galvolin.ui.XPRadioButton
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.panBereich = New System.Windows.Forms.Panel
        Me.lblVon = New System.Windows.Forms.Label
        Me.lblBis = New System.Windows.Forms.Label
        Me.txtDruckbereichBis = New System.Windows.Forms.TextBox
        Me.txtDruckbereichVon = New System.Windows.Forms.TextBox
        Me.panAnlagen = New System.Windows.Forms.Panel
        Me.picInfo = New System.Windows.Forms.PictureBox
        Me.chkAnlage_EAkte = New galvolin.ui.XPCheckButton
        Me.chkAnlage_Druck = New galvolin.ui.XPCheckButton
        Me.chkAnlagenalsPDF = New galvolin.ui.XPCheckButton
        Me.chkAnlagestempelBemerkung = New galvolin.ui.XPCheckButton
        Me.chkAnlageGesammelt = New galvolin.ui.XPCheckButton
        Me.radAnlageAbschrift = New galvolin.ui.XPRadioButton
        Me.radAnlageOriginal = New galvolin.ui.XPRadioButton
        Me.lblPanAnlagen = New System.Windows.Forms.Label
        Me.panOriginal = New System.Windows.Forms.Panel
        Me.chkBeA = New galvolin.ui.XPCheckButton
        Me.chkSignaturmappe = New galvolin.ui.XPCheckButton
        Me.chkEBrief = New galvolin.ui.XPCheckButton
        Me.lblPanOrig = New System.Windows.Forms.Label
        Me.panLine = New System.Windows.Forms.Panel
        Me.panTitle = New System.Windows.Forms.Panel
        Me.picHilfe = New System.Windows.Forms.PictureBox
        Me.picInfodesk = New System.Windows.Forms.PictureBox
        Me.picCancel = New System.Windows.Forms.PictureBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.picTitle = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblZoomA = New System.Windows.Forms.Label
        Me.lblZoomO = New System.Windows.Forms.Label
        Me.btnRefreshPrinterList = New System.Windows.Forms.LinkLabel
        Me.lblAnlagen = New System.Windows.Forms.Label
        Me.chkBEANew = New galvolin.ui.XPCheckButton
        Me.picLupe = New System.Windows.Forms.PictureBox
        Me.picBEA = New System.Windows.Forms.PictureBox
        Me.cmbKurzbrief = New galvolin.ui.XPComfo
        Me.cmbGrussformel = New galvolin.ui.XPComfo
        Me.lblKurzbrief = New System.Windows.Forms.Label
        Me.lblGrussformel = New System.Windows.Forms.Label
        Me.picAddAttachment = New NoFocusCueButton
        Me.XpChkZoomA4 = New NoFocusCueButtonXP
        Me.XpChkZoomA2 = New NoFocusCueButtonXP
        Me.XpChkZoomA1 = New NoFocusCueButtonXP
        Me.XpChkZoomO4 = New NoFocusCueButtonXP
        Me.XpChkZoomO2 = New NoFocusCueButtonXP
        Me.XpChkZoomO1 = New NoFocusCueButtonXP
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.panSaveAll = New System.Windows.Forms.Panel
        Me.pbSofortnachricht = New System.Windows.Forms.PictureBox
        Me.chkSofortnachricht = New galvolin.ui.XPCheckButton
        Me.chkRASaveDD2 = New galvolin.ui.XPCheckButton
        Me.chkRASaveText2 = New galvolin.ui.XPCheckButton
        Me.cmdSaveOpen = New System.Windows.Forms.Button
        Me.picKalender = New System.Windows.Forms.PictureBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.chkRASaveWeb2 = New galvolin.ui.XPCheckButton
        Me.chkRASavePK2 = New galvolin.ui.XPCheckButton
        Me.picSpeicherformat = New System.Windows.Forms.PictureBox
        Me.cboPostkorb = New System.Windows.Forms.ComboBox
        Me.lblFormat = New System.Windows.Forms.Label
        Me.lblSaveStat = New System.Windows.Forms.Label
        Me.cmbDokStatus = New galvolin.bu.dms.ui.DMSDocumentBearbeitungsstatus2
        Me.lblSaveSubf = New System.Windows.Forms.Label
        Me.lblSaveWeg = New System.Windows.Forms.Label
        Me.CmbDKSWeg1 = New galvolin.bu.dms.ui.cmbDKSWeg
        Me.lblSaveRubrik = New System.Windows.Forms.Label
        Me.cboRubrik = New galvolin.ui.XPComfo
        Me.lblSaveSW = New System.Windows.Forms.Label
        Me.cboSchlagwort = New galvolin.ui.XPComfo
        Me.lblSaveBemerk = New System.Windows.Forms.Label
        Me.cboBemerkung = New galvolin.ui.XPComfo
        Me.lblSaveBet = New System.Windows.Forms.Label
        Me.cboAbsenderEmpfaenger = New galvolin.bu.dms.ui.AbsenderEmpfaengerV2
        Me.CtrlDKSVonAn1 = New galvolin.bu.dms.ui.ctrlDKSVonAn
        Me.lblSaveDK = New System.Windows.Forms.Label
        Me.lblAktenbezeichnung = New System.Windows.Forms.Label
        Me.XpDatumN1 = New galvolin.ui.XPDatumN
        Me.lblSaveAkte = New System.Windows.Forms.Label
        Me.AktenNr = New galvolin.stm.ui.XPAktenNr
        Me.chkRASaveEAkte = New galvolin.tvp.SaveControls.RASaveCheckBox
        Me.DdNummerAuswahl1 = New galvolin.tvp.SaveControls.DDNummerAuswahl
        Me.cboUnterordner = New galvolin.bu.dms.ui.EATreeCombo
        Me.txtSave = New System.Windows.Forms.TextBox
        Me.XpComfo1 = New galvolin.ui.XPComfo
        Me.chkRASaveELO = New galvolin.tvp.SaveControls.RASaveCheckBox
        Me.panZoom = New System.Windows.Forms.Panel
        Me.panZoomA = New System.Windows.Forms.Panel
        Me.panZoomO = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider
        Me.lblSpeichern = New System.Windows.Forms.Label
        Me.panbeA = New System.Windows.Forms.Panel
        Me.lblBEAan = New System.Windows.Forms.Label
        Me.cmbBEAan = New System.Windows.Forms.ComboBox
        Me.cmbBEAvon = New System.Windows.Forms.ComboBox
        Me.lblBEAvon = New System.Windows.Forms.Label
        Me.chkEVersand = New galvolin.ui.XPCheckButton
        Me.ToolTip3 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnWiedervorlagen = New galvolin.ui.XPButton
        Me.btnVerfuegung = New galvolin.ui.XPButton
        Me.btnNotiz = New galvolin.ui.XPButton
        Me.XpToolBar1.SuspendLayout()
        Me.XpsAbschluss1.SuspendLayout()
        Me.panSchema.SuspendLayout()
        Me.panExemplar.SuspendLayout()
        Me.panDrucker.SuspendLayout()
        Me.panMandant.SuspendLayout()
        CType(Me.picSignatur, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panZustell.SuspendLayout()
        Me.panBereich.SuspendLayout()
        Me.panAnlagen.SuspendLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panOriginal.SuspendLayout()
        Me.panLine.SuspendLayout()
        Me.panTitle.SuspendLayout()
        CType(Me.picHilfe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picInfodesk, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picLupe, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBEA, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panSaveAll.SuspendLayout()
        CType(Me.pbSofortnachricht, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picKalender, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSpeicherformat, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panZoom.SuspendLayout()
        Me.panZoomA.SuspendLayout()
        Me.panZoomO.SuspendLayout()
        Me.panbeA.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpToolBar1
        '
        Me.XpToolBar1.AutoSize = False
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Dock = System.Windows.Forms.DockStyle.None
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripEinstellungen, Me.ToolStripDropDownButton1})
        Me.XpToolBar1.Location = New System.Drawing.Point(1, 34)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.MitHilfeInfo = False
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(627, 26)
        Me.XpToolBar1.TabIndex = 2
        Me.XpToolBar1.TabStop = True
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'ToolStripEinstellungen
        '
        Me.ToolStripEinstellungen.BackColor = System.Drawing.Color.White
        Me.ToolStripEinstellungen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripEinstellungen.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WordSchnittstelleToolStripMenuItem, Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem, Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem})
        Me.ToolStripEinstellungen.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.ToolStripEinstellungen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEinstellungen.Name = "ToolStripEinstellungen"
        Me.ToolStripEinstellungen.Size = New System.Drawing.Size(103, 23)
        Me.ToolStripEinstellungen.Text = "Einstellungen"
        '
        'WordSchnittstelleToolStripMenuItem
        '
        Me.WordSchnittstelleToolStripMenuItem.Name = "WordSchnittstelleToolStripMenuItem"
        Me.WordSchnittstelleToolStripMenuItem.Size = New System.Drawing.Size(416, 24)
        Me.WordSchnittstelleToolStripMenuItem.Text = "Word-Schnittstelle"
        '
        'ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem
        '
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Name = "ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem"
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Size = New System.Drawing.Size(416, 24)
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Text = "&Zeichnungen und Textfelder beim Original ausblenden"
        '
        'ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem
        '
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Name = "ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem"
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Size = New System.Drawing.Size(416, 24)
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Text = "Zeichnungen und Textfelder bei Abschriften ausblenden"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DruckschemaLöschenToolStripMenuItem, Me.DruckschemaUmbenennenToolStripMenuItem, Me.DruckerlisteaktualisierenToolStripMenuItem})
        Me.ToolStripDropDownButton1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(58, 23)
        Me.ToolStripDropDownButton1.Text = "Extras"
        '
        'DruckschemaLöschenToolStripMenuItem
        '
        Me.DruckschemaLöschenToolStripMenuItem.Name = "DruckschemaLöschenToolStripMenuItem"
        Me.DruckschemaLöschenToolStripMenuItem.Size = New System.Drawing.Size(245, 24)
        Me.DruckschemaLöschenToolStripMenuItem.Text = "&Druckschema löschen"
        '
        'DruckschemaUmbenennenToolStripMenuItem
        '
        Me.DruckschemaUmbenennenToolStripMenuItem.Name = "DruckschemaUmbenennenToolStripMenuItem"
        Me.DruckschemaUmbenennenToolStripMenuItem.Size = New System.Drawing.Size(245, 24)
        Me.DruckschemaUmbenennenToolStripMenuItem.Text = "Druckschema &umbenennen"
        '
        'DruckerlisteaktualisierenToolStripMenuItem
        '
        Me.DruckerlisteaktualisierenToolStripMenuItem.Name = "DruckerlisteaktualisierenToolStripMenuItem"
        Me.DruckerlisteaktualisierenToolStripMenuItem.Size = New System.Drawing.Size(245, 24)
        Me.DruckerlisteaktualisierenToolStripMenuItem.Text = "Druckerliste &aktualisieren"
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Controls.Add(Me.cbRotzettel)
        Me.XpsAbschluss1.Controls.Add(Me.cbEVersand)
        Me.XpsAbschluss1.Location = New System.Drawing.Point(3, 557)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(1350, 35)
        Me.XpsAbschluss1.TabIndex = 6
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'cbRotzettel
        '
        Me.cbRotzettel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbRotzettel.AutoSize = True
        Me.cbRotzettel.Location = New System.Drawing.Point(1082, 13)
        Me.cbRotzettel.Name = "cbRotzettel"
        Me.cbRotzettel.Size = New System.Drawing.Size(15, 14)
        Me.cbRotzettel.TabIndex = 10009
        Me.ToolTip1.SetToolTip(Me.cbRotzettel, "Rotzettel")
        Me.cbRotzettel.UseVisualStyleBackColor = True
        '
        'cbEVersand
        '
        Me.cbEVersand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbEVersand.AutoSize = True
        Me.cbEVersand.Location = New System.Drawing.Point(1007, 13)
        Me.cbEVersand.Name = "cbEVersand"
        Me.cbEVersand.Size = New System.Drawing.Size(15, 14)
        Me.cbEVersand.TabIndex = 10008
        Me.ToolTip1.SetToolTip(Me.cbEVersand, "E-Versand")
        Me.cbEVersand.UseVisualStyleBackColor = True
        '
        'panSchema
        '
        Me.panSchema.BackColor = System.Drawing.Color.White
        Me.panSchema.Controls.Add(Me.btnDruckschemaSpeichern)
        Me.panSchema.Controls.Add(Me.btnDruckschemaNeu)
        Me.panSchema.Controls.Add(Me.cmbDruckschema)
        Me.panSchema.Controls.Add(Me.lblPanSchema)
        Me.panSchema.Location = New System.Drawing.Point(9, 70)
        Me.panSchema.Name = "panSchema"
        Me.panSchema.Size = New System.Drawing.Size(315, 57)
        Me.panSchema.TabIndex = 9
        '
        'btnDruckschemaSpeichern
        '
        Me.btnDruckschemaSpeichern.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDruckschemaSpeichern.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnDruckschemaSpeichern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDruckschemaSpeichern.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnDruckschemaSpeichern.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnDruckschemaSpeichern.Location = New System.Drawing.Point(265, 21)
        Me.btnDruckschemaSpeichern.Name = "btnDruckschemaSpeichern"
        Me.btnDruckschemaSpeichern.Size = New System.Drawing.Size(27, 25)
        Me.btnDruckschemaSpeichern.StandardButtonMitText = False
        Me.btnDruckschemaSpeichern.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Drucken
        Me.btnDruckschemaSpeichern.Style = galvolin.ui.XPButton.BtnStyle.Standard_klein
        Me.btnDruckschemaSpeichern.TabIndex = 5
        Me.btnDruckschemaSpeichern.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip2.SetToolTip(Me.btnDruckschemaSpeichern, "Druckschema speichern")
        Me.btnDruckschemaSpeichern.UseMnemonic = False
        Me.btnDruckschemaSpeichern.UseVisualStyleBackColor = True
        '
        'btnDruckschemaNeu
        '
        Me.btnDruckschemaNeu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDruckschemaNeu.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnDruckschemaNeu.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDruckschemaNeu.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.btnDruckschemaNeu.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDruckschemaNeu.Location = New System.Drawing.Point(210, 21)
        Me.btnDruckschemaNeu.Name = "btnDruckschemaNeu"
        Me.btnDruckschemaNeu.Size = New System.Drawing.Size(56, 25)
        Me.btnDruckschemaNeu.Style = galvolin.ui.XPButton.BtnStyle.Standard_klein
        Me.btnDruckschemaNeu.TabIndex = 4
        Me.btnDruckschemaNeu.Text = "&Neu"
        Me.btnDruckschemaNeu.UseVisualStyleBackColor = True
        '
        'cmbDruckschema
        '
        Me.cmbDruckschema.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDruckschema.DropDownWidth = 47
        Me.cmbDruckschema.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckschema.FormattingEnabled = True
        Me.cmbDruckschema.Location = New System.Drawing.Point(7, 21)
        Me.cmbDruckschema.Name = "cmbDruckschema"
        Me.cmbDruckschema.Size = New System.Drawing.Size(204, 25)
        Me.cmbDruckschema.TabIndex = 3
        '
        'lblPanSchema
        '
        Me.lblPanSchema.AutoSize = True
        Me.lblPanSchema.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanSchema.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPanSchema.Location = New System.Drawing.Point(5, 0)
        Me.lblPanSchema.Name = "lblPanSchema"
        Me.lblPanSchema.Size = New System.Drawing.Size(55, 17)
        Me.lblPanSchema.TabIndex = 0
        Me.lblPanSchema.Text = "Schema"
        '
        'panExemplar
        '
        Me.panExemplar.Controls.Add(Me.cmbAufdruckLAbschrift)
        Me.panExemplar.Controls.Add(Me.Label8)
        Me.panExemplar.Controls.Add(Me.txtAnzahlLAbschrift)
        Me.panExemplar.Controls.Add(Me.Label7)
        Me.panExemplar.Controls.Add(Me.Label6)
        Me.panExemplar.Controls.Add(Me.txtAnzahlEntwurf)
        Me.panExemplar.Controls.Add(Me.cmbAufdruckAbschrift)
        Me.panExemplar.Controls.Add(Me.Label4)
        Me.panExemplar.Controls.Add(Me.txtAnzahlAbschriftFrei)
        Me.panExemplar.Controls.Add(Me.chkAufdruckAbschrift)
        Me.panExemplar.Controls.Add(Me.Label3)
        Me.panExemplar.Controls.Add(Me.txtAnzahlAbschrift)
        Me.panExemplar.Controls.Add(Me.chkAufdruckBeglaubigteAbschrift)
        Me.panExemplar.Controls.Add(Me.Label2)
        Me.panExemplar.Controls.Add(Me.txtAnzahlBeglaubigteAbschrift)
        Me.panExemplar.Controls.Add(Me.chkAufdruckOriginal)
        Me.panExemplar.Controls.Add(Me.Label1)
        Me.panExemplar.Controls.Add(Me.txtAnzahlOriginal)
        Me.panExemplar.Controls.Add(Me.lblPanEx)
        Me.panExemplar.Location = New System.Drawing.Point(9, 130)
        Me.panExemplar.Name = "panExemplar"
        Me.panExemplar.Size = New System.Drawing.Size(315, 203)
        Me.panExemplar.TabIndex = 10
        '
        'cmbAufdruckLAbschrift
        '
        Me.cmbAufdruckLAbschrift.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAufdruckLAbschrift.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAufdruckLAbschrift.DropDownWidth = 47
        Me.cmbAufdruckLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbAufdruckLAbschrift.FormattingEnabled = True
        Me.cmbAufdruckLAbschrift.Location = New System.Drawing.Point(80, 142)
        Me.cmbAufdruckLAbschrift.Name = "cmbAufdruckLAbschrift"
        Me.cmbAufdruckLAbschrift.Size = New System.Drawing.Size(228, 25)
        Me.cmbAufdruckLAbschrift.TabIndex = 23
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(50, 146)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(26, 19)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "LA"
        '
        'txtAnzahlLAbschrift
        '
        Me.txtAnzahlLAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlLAbschrift.Location = New System.Drawing.Point(7, 142)
        Me.txtAnzahlLAbschrift.Name = "txtAnzahlLAbschrift"
        Me.txtAnzahlLAbschrift.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlLAbschrift.TabIndex = 21
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(80, 176)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 19)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Entwurf"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(50, 176)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 19)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "E"
        '
        'txtAnzahlEntwurf
        '
        Me.txtAnzahlEntwurf.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlEntwurf.Location = New System.Drawing.Point(7, 172)
        Me.txtAnzahlEntwurf.Name = "txtAnzahlEntwurf"
        Me.txtAnzahlEntwurf.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlEntwurf.TabIndex = 18
        '
        'cmbAufdruckAbschrift
        '
        Me.cmbAufdruckAbschrift.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAufdruckAbschrift.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAufdruckAbschrift.DropDownWidth = 47
        Me.cmbAufdruckAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbAufdruckAbschrift.FormattingEnabled = True
        Me.cmbAufdruckAbschrift.Location = New System.Drawing.Point(80, 111)
        Me.cmbAufdruckAbschrift.Name = "cmbAufdruckAbschrift"
        Me.cmbAufdruckAbschrift.Size = New System.Drawing.Size(228, 25)
        Me.cmbAufdruckAbschrift.TabIndex = 14
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(50, 115)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 19)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "A"
        Me.ToolTip1.SetToolTip(Me.Label4, "Abschriften - In diesem Feld kann die gewünschte Anzahl an Ausdrucken angegeben w" & _
                "erden, die auf dem Drucker für Abschriften ausgegeben werden soll.")
        '
        'txtAnzahlAbschriftFrei
        '
        Me.txtAnzahlAbschriftFrei.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlAbschriftFrei.Location = New System.Drawing.Point(7, 111)
        Me.txtAnzahlAbschriftFrei.Name = "txtAnzahlAbschriftFrei"
        Me.txtAnzahlAbschriftFrei.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlAbschriftFrei.TabIndex = 12
        '
        'chkAufdruckAbschrift
        '
        Me.chkAufdruckAbschrift.AutoSize = True
        Me.chkAufdruckAbschrift.BoxTextSpacing = 3
        Me.chkAufdruckAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAufdruckAbschrift.Location = New System.Drawing.Point(80, 82)
        Me.chkAufdruckAbschrift.Name = "chkAufdruckAbschrift"
        Me.chkAufdruckAbschrift.Size = New System.Drawing.Size(106, 25)
        Me.chkAufdruckAbschrift.TabIndex = 11
        Me.chkAufdruckAbschrift.Text = " Abs&chrift"
        Me.chkAufdruckAbschrift.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(50, 85)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 19)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "A"
        Me.ToolTip1.SetToolTip(Me.Label3, "Abschriften - In diesem Feld kann die gewünschte Anzahl an Ausdrucken angegeben w" & _
                "erden, die auf dem Drucker für Abschriften ausgegeben werden soll.")
        '
        'txtAnzahlAbschrift
        '
        Me.txtAnzahlAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlAbschrift.Location = New System.Drawing.Point(7, 81)
        Me.txtAnzahlAbschrift.Name = "txtAnzahlAbschrift"
        Me.txtAnzahlAbschrift.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlAbschrift.TabIndex = 9
        '
        'chkAufdruckBeglaubigteAbschrift
        '
        Me.chkAufdruckBeglaubigteAbschrift.AutoSize = True
        Me.chkAufdruckBeglaubigteAbschrift.BoxTextSpacing = 3
        Me.chkAufdruckBeglaubigteAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAufdruckBeglaubigteAbschrift.Location = New System.Drawing.Point(80, 52)
        Me.chkAufdruckBeglaubigteAbschrift.Name = "chkAufdruckBeglaubigteAbschrift"
        Me.chkAufdruckBeglaubigteAbschrift.Size = New System.Drawing.Size(182, 25)
        Me.chkAufdruckBeglaubigteAbschrift.TabIndex = 8
        Me.chkAufdruckBeglaubigteAbschrift.Text = " &Beglaubigte Abschrift"
        Me.chkAufdruckBeglaubigteAbschrift.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(50, 55)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 19)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "A"
        Me.ToolTip1.SetToolTip(Me.Label2, "Abschriften - In diesem Feld kann die gewünschte Anzahl an Ausdrucken angegeben w" & _
                "erden, die auf dem Drucker für Abschriften ausgegeben werden soll.")
        '
        'txtAnzahlBeglaubigteAbschrift
        '
        Me.txtAnzahlBeglaubigteAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlBeglaubigteAbschrift.Location = New System.Drawing.Point(7, 51)
        Me.txtAnzahlBeglaubigteAbschrift.Name = "txtAnzahlBeglaubigteAbschrift"
        Me.txtAnzahlBeglaubigteAbschrift.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlBeglaubigteAbschrift.TabIndex = 6
        '
        'chkAufdruckOriginal
        '
        Me.chkAufdruckOriginal.BoxTextSpacing = 3
        Me.chkAufdruckOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAufdruckOriginal.Location = New System.Drawing.Point(80, 22)
        Me.chkAufdruckOriginal.Name = "chkAufdruckOriginal"
        Me.chkAufdruckOriginal.Size = New System.Drawing.Size(217, 29)
        Me.chkAufdruckOriginal.TabIndex = 5
        Me.chkAufdruckOriginal.Text = " &Original"
        Me.chkAufdruckOriginal.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(50, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(20, 19)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "O"
        Me.ToolTip1.SetToolTip(Me.Label1, "Originale - In diesem Feld kann die gewünschte Anzahl an Ausdrucken angegeben wer" & _
                "den, die auf dem Drucker für Originale ausgegeben werden soll.")
        '
        'txtAnzahlOriginal
        '
        Me.txtAnzahlOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlOriginal.Location = New System.Drawing.Point(7, 21)
        Me.txtAnzahlOriginal.MaxLength = 2
        Me.txtAnzahlOriginal.Name = "txtAnzahlOriginal"
        Me.txtAnzahlOriginal.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlOriginal.TabIndex = 3
        '
        'lblPanEx
        '
        Me.lblPanEx.AutoSize = True
        Me.lblPanEx.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanEx.Location = New System.Drawing.Point(5, 0)
        Me.lblPanEx.Name = "lblPanEx"
        Me.lblPanEx.Size = New System.Drawing.Size(145, 17)
        Me.lblPanEx.TabIndex = 0
        Me.lblPanEx.Text = "Exemplare + Aufdruck"
        '
        'panDrucker
        '
        Me.panDrucker.BackColor = System.Drawing.Color.White
        Me.panDrucker.Controls.Add(Me.btnSignO)
        Me.panDrucker.Controls.Add(Me.btnSignA)
        Me.panDrucker.Controls.Add(Me.btnMarkLA)
        Me.panDrucker.Controls.Add(Me.btnSignLA)
        Me.panDrucker.Controls.Add(Me.chkFax)
        Me.panDrucker.Controls.Add(Me.chkDruck)
        Me.panDrucker.Controls.Add(Me.chkLAbschriftDuplex)
        Me.panDrucker.Controls.Add(Me.chkMarkLAbschrift)
        Me.panDrucker.Controls.Add(Me.chkSignetLAbschrift)
        Me.panDrucker.Controls.Add(Me.chkLAbschriftDuplexF)
        Me.panDrucker.Controls.Add(Me.chkLAbschriftDuplexS1)
        Me.panDrucker.Controls.Add(Me.cmbSchachtFolgeLAbschrift)
        Me.panDrucker.Controls.Add(Me.cmbSchachtS1LAbschrift)
        Me.panDrucker.Controls.Add(Me.lblLAbschriftSchachtF)
        Me.panDrucker.Controls.Add(Me.lblLAbschriftSchachtS1)
        Me.panDrucker.Controls.Add(Me.cmbDruckerLAbschrift)
        Me.panDrucker.Controls.Add(Me.Label25)
        Me.panDrucker.Controls.Add(Me.Label26)
        Me.panDrucker.Controls.Add(Me.chkAbschriftDuplex)
        Me.panDrucker.Controls.Add(Me.chkSignetAbschrift)
        Me.panDrucker.Controls.Add(Me.chkAbschriftDuplexF)
        Me.panDrucker.Controls.Add(Me.chkAbschriftDuplexS1)
        Me.panDrucker.Controls.Add(Me.cmbSchachtFolgeAbschrift)
        Me.panDrucker.Controls.Add(Me.cmbSchachtS1Abschrift)
        Me.panDrucker.Controls.Add(Me.lblAbschriftSchachtF)
        Me.panDrucker.Controls.Add(Me.lblAbschriftSchachtS1)
        Me.panDrucker.Controls.Add(Me.cmbDruckerAbschrift)
        Me.panDrucker.Controls.Add(Me.Label17)
        Me.panDrucker.Controls.Add(Me.Label18)
        Me.panDrucker.Controls.Add(Me.Label15)
        Me.panDrucker.Controls.Add(Me.Label16)
        Me.panDrucker.Controls.Add(Me.chkOriginalDuplex)
        Me.panDrucker.Controls.Add(Me.chkSignetOriginal)
        Me.panDrucker.Controls.Add(Me.chkOriginalDuplexF)
        Me.panDrucker.Controls.Add(Me.chkOriginalDuplexS1)
        Me.panDrucker.Controls.Add(Me.Label14)
        Me.panDrucker.Controls.Add(Me.cmbSchachtFolgeOriginal)
        Me.panDrucker.Controls.Add(Me.cmbSchachtS1Original)
        Me.panDrucker.Controls.Add(Me.lblOriginalSchachtF)
        Me.panDrucker.Controls.Add(Me.lblOriginalSchachtS1)
        Me.panDrucker.Controls.Add(Me.cmbDruckerOriginal)
        Me.panDrucker.Controls.Add(Me.Label11)
        Me.panDrucker.Controls.Add(Me.Label10)
        Me.panDrucker.Controls.Add(Me.lblPanDrucker)
        Me.panDrucker.Location = New System.Drawing.Point(323, 70)
        Me.panDrucker.Name = "panDrucker"
        Me.panDrucker.Size = New System.Drawing.Size(341, 412)
        Me.panDrucker.TabIndex = 11
        '
        'btnSignO
        '
        Me.btnSignO.BackColor = System.Drawing.Color.White
        Me.btnSignO.BackgroundImage = CType(resources.GetObject("btnSignO.BackgroundImage"), System.Drawing.Image)
        Me.btnSignO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnSignO.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnSignO.FlatAppearance.BorderSize = 2
        Me.btnSignO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSignO.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSignO.Location = New System.Drawing.Point(270, 51)
        Me.btnSignO.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSignO.Name = "btnSignO"
        Me.btnSignO.Size = New System.Drawing.Size(26, 26)
        Me.btnSignO.TabIndex = 75
        Me.ToolTip1.SetToolTip(Me.btnSignO, "Einfügen eines Logos am oberen rechten Blattrand")
        Me.btnSignO.UseVisualStyleBackColor = False
        '
        'btnSignA
        '
        Me.btnSignA.BackColor = System.Drawing.Color.White
        Me.btnSignA.BackgroundImage = CType(resources.GetObject("btnSignA.BackgroundImage"), System.Drawing.Image)
        Me.btnSignA.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnSignA.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnSignA.FlatAppearance.BorderSize = 2
        Me.btnSignA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSignA.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSignA.Location = New System.Drawing.Point(270, 171)
        Me.btnSignA.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSignA.Name = "btnSignA"
        Me.btnSignA.Size = New System.Drawing.Size(26, 26)
        Me.btnSignA.TabIndex = 74
        Me.ToolTip1.SetToolTip(Me.btnSignA, "Einfügen eines Logos am oberen rechten Blattrand")
        Me.btnSignA.UseVisualStyleBackColor = False
        '
        'btnMarkLA
        '
        Me.btnMarkLA.BackColor = System.Drawing.Color.White
        Me.btnMarkLA.BackgroundImage = CType(resources.GetObject("btnMarkLA.BackgroundImage"), System.Drawing.Image)
        Me.btnMarkLA.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnMarkLA.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnMarkLA.FlatAppearance.BorderSize = 2
        Me.btnMarkLA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMarkLA.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnMarkLA.Location = New System.Drawing.Point(270, 291)
        Me.btnMarkLA.Margin = New System.Windows.Forms.Padding(0)
        Me.btnMarkLA.Name = "btnMarkLA"
        Me.btnMarkLA.Size = New System.Drawing.Size(26, 26)
        Me.btnMarkLA.TabIndex = 73
        Me.ToolTip1.SetToolTip(Me.btnMarkLA, "Aufdruck eines schwarzen Dreiecks am oberen rechten Blattrand")
        Me.btnMarkLA.UseVisualStyleBackColor = False
        '
        'btnSignLA
        '
        Me.btnSignLA.BackColor = System.Drawing.Color.White
        Me.btnSignLA.BackgroundImage = CType(resources.GetObject("btnSignLA.BackgroundImage"), System.Drawing.Image)
        Me.btnSignLA.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.btnSignLA.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnSignLA.FlatAppearance.BorderSize = 2
        Me.btnSignLA.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSignLA.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSignLA.Location = New System.Drawing.Point(237, 291)
        Me.btnSignLA.Margin = New System.Windows.Forms.Padding(0)
        Me.btnSignLA.Name = "btnSignLA"
        Me.btnSignLA.Size = New System.Drawing.Size(26, 26)
        Me.btnSignLA.TabIndex = 72
        Me.ToolTip1.SetToolTip(Me.btnSignLA, "Einfügen eines Logos am oberen rechten Blattrand")
        Me.btnSignLA.UseVisualStyleBackColor = False
        '
        'chkFax
        '
        Me.chkFax.BoxTextSpacing = 3
        Me.chkFax.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkFax.Location = New System.Drawing.Point(89, 52)
        Me.chkFax.Name = "chkFax"
        Me.chkFax.Size = New System.Drawing.Size(75, 25)
        Me.chkFax.TabIndex = 71
        Me.chkFax.Text = "Fax"
        Me.chkFax.UseVisualStyleBackColor = True
        '
        'chkDruck
        '
        Me.chkDruck.BoxTextSpacing = 3
        Me.chkDruck.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkDruck.Location = New System.Drawing.Point(9, 52)
        Me.chkDruck.Name = "chkDruck"
        Me.chkDruck.Size = New System.Drawing.Size(75, 25)
        Me.chkDruck.TabIndex = 70
        Me.chkDruck.Text = "Druck"
        Me.chkDruck.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplex
        '
        Me.chkLAbschriftDuplex.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLAbschriftDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplex.Location = New System.Drawing.Point(299, 322)
        Me.chkLAbschriftDuplex.Name = "chkLAbschriftDuplex"
        Me.chkLAbschriftDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkLAbschriftDuplex.TabIndex = 63
        Me.chkLAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkMarkLAbschrift
        '
        Me.chkMarkLAbschrift.BoxTextSpacing = 3
        Me.chkMarkLAbschrift.Enabled = False
        Me.chkMarkLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkMarkLAbschrift.Location = New System.Drawing.Point(240, 4)
        Me.chkMarkLAbschrift.Name = "chkMarkLAbschrift"
        Me.chkMarkLAbschrift.Size = New System.Drawing.Size(98, 25)
        Me.chkMarkLAbschrift.TabIndex = 61
        Me.chkMarkLAbschrift.Text = " &Markierung"
        Me.chkMarkLAbschrift.UseVisualStyleBackColor = True
        Me.chkMarkLAbschrift.Visible = False
        '
        'chkSignetLAbschrift
        '
        Me.chkSignetLAbschrift.BoxTextSpacing = 3
        Me.chkSignetLAbschrift.Enabled = False
        Me.chkSignetLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetLAbschrift.Location = New System.Drawing.Point(240, 22)
        Me.chkSignetLAbschrift.Name = "chkSignetLAbschrift"
        Me.chkSignetLAbschrift.Size = New System.Drawing.Size(72, 25)
        Me.chkSignetLAbschrift.TabIndex = 60
        Me.chkSignetLAbschrift.Text = " Sig&net"
        Me.chkSignetLAbschrift.UseVisualStyleBackColor = True
        Me.chkSignetLAbschrift.Visible = False
        '
        'chkLAbschriftDuplexF
        '
        Me.chkLAbschriftDuplexF.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLAbschriftDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplexF.Location = New System.Drawing.Point(307, 382)
        Me.chkLAbschriftDuplexF.Name = "chkLAbschriftDuplexF"
        Me.chkLAbschriftDuplexF.Size = New System.Drawing.Size(17, 25)
        Me.chkLAbschriftDuplexF.TabIndex = 69
        Me.chkLAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplexS1
        '
        Me.chkLAbschriftDuplexS1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkLAbschriftDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplexS1.Location = New System.Drawing.Point(299, 352)
        Me.chkLAbschriftDuplexS1.Name = "chkLAbschriftDuplexS1"
        Me.chkLAbschriftDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkLAbschriftDuplexS1.TabIndex = 66
        Me.chkLAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeLAbschrift
        '
        Me.cmbSchachtFolgeLAbschrift.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSchachtFolgeLAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtFolgeLAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeLAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtFolgeLAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeLAbschrift.Location = New System.Drawing.Point(89, 381)
        Me.cmbSchachtFolgeLAbschrift.Name = "cmbSchachtFolgeLAbschrift"
        Me.cmbSchachtFolgeLAbschrift.Size = New System.Drawing.Size(207, 26)
        Me.cmbSchachtFolgeLAbschrift.TabIndex = 68
        '
        'cmbSchachtS1LAbschrift
        '
        Me.cmbSchachtS1LAbschrift.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSchachtS1LAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtS1LAbschrift.DropDownWidth = 48
        Me.cmbSchachtS1LAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtS1LAbschrift.FormattingEnabled = True
        Me.cmbSchachtS1LAbschrift.Location = New System.Drawing.Point(89, 351)
        Me.cmbSchachtS1LAbschrift.Name = "cmbSchachtS1LAbschrift"
        Me.cmbSchachtS1LAbschrift.Size = New System.Drawing.Size(207, 26)
        Me.cmbSchachtS1LAbschrift.TabIndex = 65
        '
        'lblLAbschriftSchachtF
        '
        Me.lblLAbschriftSchachtF.AutoSize = True
        Me.lblLAbschriftSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblLAbschriftSchachtF.Location = New System.Drawing.Point(5, 385)
        Me.lblLAbschriftSchachtF.Name = "lblLAbschriftSchachtF"
        Me.lblLAbschriftSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblLAbschriftSchachtF.TabIndex = 67
        Me.lblLAbschriftSchachtF.Text = "Fo&lgeseiten"
        '
        'lblLAbschriftSchachtS1
        '
        Me.lblLAbschriftSchachtS1.AutoSize = True
        Me.lblLAbschriftSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblLAbschriftSchachtS1.Location = New System.Drawing.Point(5, 355)
        Me.lblLAbschriftSchachtS1.Name = "lblLAbschriftSchachtS1"
        Me.lblLAbschriftSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblLAbschriftSchachtS1.TabIndex = 64
        Me.lblLAbschriftSchachtS1.Text = "1. Sei&te"
        '
        'cmbDruckerLAbschrift
        '
        Me.cmbDruckerLAbschrift.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDruckerLAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerLAbschrift.DropDownWidth = 48
        Me.cmbDruckerLAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckerLAbschrift.FormattingEnabled = True
        Me.cmbDruckerLAbschrift.Location = New System.Drawing.Point(9, 321)
        Me.cmbDruckerLAbschrift.Name = "cmbDruckerLAbschrift"
        Me.cmbDruckerLAbschrift.Size = New System.Drawing.Size(287, 26)
        Me.cmbDruckerLAbschrift.TabIndex = 62
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label25.Location = New System.Drawing.Point(26, 295)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(113, 19)
        Me.Label25.TabIndex = 68
        Me.Label25.Text = "Letzte Abschrift"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(5, 295)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(26, 19)
        Me.Label26.TabIndex = 67
        Me.Label26.Text = "LA"
        '
        'chkAbschriftDuplex
        '
        Me.chkAbschriftDuplex.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAbschriftDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplex.Location = New System.Drawing.Point(299, 202)
        Me.chkAbschriftDuplex.Name = "chkAbschriftDuplex"
        Me.chkAbschriftDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplex.TabIndex = 53
        Me.chkAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkSignetAbschrift
        '
        Me.chkSignetAbschrift.Enabled = False
        Me.chkSignetAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetAbschrift.Location = New System.Drawing.Point(193, 172)
        Me.chkSignetAbschrift.Name = "chkSignetAbschrift"
        Me.chkSignetAbschrift.Size = New System.Drawing.Size(80, 25)
        Me.chkSignetAbschrift.TabIndex = 51
        Me.chkSignetAbschrift.Text = " Si&gnet"
        Me.chkSignetAbschrift.UseVisualStyleBackColor = True
        Me.chkSignetAbschrift.Visible = False
        '
        'chkAbschriftDuplexF
        '
        Me.chkAbschriftDuplexF.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAbschriftDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplexF.Location = New System.Drawing.Point(299, 262)
        Me.chkAbschriftDuplexF.Name = "chkAbschriftDuplexF"
        Me.chkAbschriftDuplexF.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplexF.TabIndex = 59
        Me.chkAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkAbschriftDuplexS1
        '
        Me.chkAbschriftDuplexS1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkAbschriftDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplexS1.Location = New System.Drawing.Point(299, 232)
        Me.chkAbschriftDuplexS1.Name = "chkAbschriftDuplexS1"
        Me.chkAbschriftDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplexS1.TabIndex = 56
        Me.chkAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeAbschrift
        '
        Me.cmbSchachtFolgeAbschrift.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSchachtFolgeAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtFolgeAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtFolgeAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeAbschrift.Location = New System.Drawing.Point(89, 261)
        Me.cmbSchachtFolgeAbschrift.Name = "cmbSchachtFolgeAbschrift"
        Me.cmbSchachtFolgeAbschrift.Size = New System.Drawing.Size(207, 26)
        Me.cmbSchachtFolgeAbschrift.TabIndex = 58
        '
        'cmbSchachtS1Abschrift
        '
        Me.cmbSchachtS1Abschrift.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSchachtS1Abschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtS1Abschrift.DropDownWidth = 48
        Me.cmbSchachtS1Abschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtS1Abschrift.FormattingEnabled = True
        Me.cmbSchachtS1Abschrift.Location = New System.Drawing.Point(89, 231)
        Me.cmbSchachtS1Abschrift.Name = "cmbSchachtS1Abschrift"
        Me.cmbSchachtS1Abschrift.Size = New System.Drawing.Size(207, 26)
        Me.cmbSchachtS1Abschrift.TabIndex = 55
        '
        'lblAbschriftSchachtF
        '
        Me.lblAbschriftSchachtF.AutoSize = True
        Me.lblAbschriftSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAbschriftSchachtF.Location = New System.Drawing.Point(5, 265)
        Me.lblAbschriftSchachtF.Name = "lblAbschriftSchachtF"
        Me.lblAbschriftSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblAbschriftSchachtF.TabIndex = 57
        Me.lblAbschriftSchachtF.Text = "F&olgeseiten"
        '
        'lblAbschriftSchachtS1
        '
        Me.lblAbschriftSchachtS1.AutoSize = True
        Me.lblAbschriftSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAbschriftSchachtS1.Location = New System.Drawing.Point(5, 235)
        Me.lblAbschriftSchachtS1.Name = "lblAbschriftSchachtS1"
        Me.lblAbschriftSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblAbschriftSchachtS1.TabIndex = 54
        Me.lblAbschriftSchachtS1.Text = "1. S&eite"
        '
        'cmbDruckerAbschrift
        '
        Me.cmbDruckerAbschrift.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDruckerAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerAbschrift.DropDownWidth = 48
        Me.cmbDruckerAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckerAbschrift.FormattingEnabled = True
        Me.cmbDruckerAbschrift.Location = New System.Drawing.Point(9, 201)
        Me.cmbDruckerAbschrift.Name = "cmbDruckerAbschrift"
        Me.cmbDruckerAbschrift.Size = New System.Drawing.Size(287, 26)
        Me.cmbDruckerAbschrift.TabIndex = 52
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label17.Location = New System.Drawing.Point(127, 175)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(59, 19)
        Me.Label17.TabIndex = 57
        Me.Label17.Text = "Entwurf"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(109, 175)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(16, 19)
        Me.Label18.TabIndex = 56
        Me.Label18.Text = "E"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label15.Location = New System.Drawing.Point(26, 175)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(95, 19)
        Me.Label15.TabIndex = 55
        Me.Label15.Text = "Abschriften /"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(5, 175)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(19, 19)
        Me.Label16.TabIndex = 54
        Me.Label16.Text = "A"
        '
        'chkOriginalDuplex
        '
        Me.chkOriginalDuplex.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkOriginalDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplex.Location = New System.Drawing.Point(299, 82)
        Me.chkOriginalDuplex.Name = "chkOriginalDuplex"
        Me.chkOriginalDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplex.TabIndex = 44
        Me.chkOriginalDuplex.UseVisualStyleBackColor = True
        '
        'chkSignetOriginal
        '
        Me.chkSignetOriginal.AutoSize = True
        Me.chkSignetOriginal.BoxTextSpacing = 3
        Me.chkSignetOriginal.Enabled = False
        Me.chkSignetOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetOriginal.Location = New System.Drawing.Point(89, 22)
        Me.chkSignetOriginal.Name = "chkSignetOriginal"
        Me.chkSignetOriginal.Size = New System.Drawing.Size(90, 25)
        Me.chkSignetOriginal.TabIndex = 42
        Me.chkSignetOriginal.Text = " &Signet"
        Me.chkSignetOriginal.UseVisualStyleBackColor = True
        Me.chkSignetOriginal.Visible = False
        '
        'chkOriginalDuplexF
        '
        Me.chkOriginalDuplexF.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkOriginalDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplexF.Location = New System.Drawing.Point(299, 142)
        Me.chkOriginalDuplexF.Name = "chkOriginalDuplexF"
        Me.chkOriginalDuplexF.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplexF.TabIndex = 50
        Me.chkOriginalDuplexF.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplexS1
        '
        Me.chkOriginalDuplexS1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkOriginalDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplexS1.Location = New System.Drawing.Point(299, 112)
        Me.chkOriginalDuplexS1.Name = "chkOriginalDuplexS1"
        Me.chkOriginalDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplexS1.TabIndex = 47
        Me.chkOriginalDuplexS1.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label14.Location = New System.Drawing.Point(289, 25)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(51, 19)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "Duplex"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmbSchachtFolgeOriginal
        '
        Me.cmbSchachtFolgeOriginal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSchachtFolgeOriginal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtFolgeOriginal.DropDownWidth = 45
        Me.cmbSchachtFolgeOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtFolgeOriginal.FormattingEnabled = True
        Me.cmbSchachtFolgeOriginal.Location = New System.Drawing.Point(89, 141)
        Me.cmbSchachtFolgeOriginal.Name = "cmbSchachtFolgeOriginal"
        Me.cmbSchachtFolgeOriginal.Size = New System.Drawing.Size(207, 26)
        Me.cmbSchachtFolgeOriginal.TabIndex = 49
        '
        'cmbSchachtS1Original
        '
        Me.cmbSchachtS1Original.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbSchachtS1Original.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtS1Original.DropDownWidth = 45
        Me.cmbSchachtS1Original.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtS1Original.FormattingEnabled = True
        Me.cmbSchachtS1Original.Location = New System.Drawing.Point(89, 111)
        Me.cmbSchachtS1Original.Name = "cmbSchachtS1Original"
        Me.cmbSchachtS1Original.Size = New System.Drawing.Size(207, 26)
        Me.cmbSchachtS1Original.TabIndex = 46
        '
        'lblOriginalSchachtF
        '
        Me.lblOriginalSchachtF.AutoSize = True
        Me.lblOriginalSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblOriginalSchachtF.Location = New System.Drawing.Point(5, 145)
        Me.lblOriginalSchachtF.Name = "lblOriginalSchachtF"
        Me.lblOriginalSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblOriginalSchachtF.TabIndex = 48
        Me.lblOriginalSchachtF.Text = "&Folgeseiten"
        '
        'lblOriginalSchachtS1
        '
        Me.lblOriginalSchachtS1.AutoSize = True
        Me.lblOriginalSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblOriginalSchachtS1.Location = New System.Drawing.Point(5, 115)
        Me.lblOriginalSchachtS1.Name = "lblOriginalSchachtS1"
        Me.lblOriginalSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblOriginalSchachtS1.TabIndex = 45
        Me.lblOriginalSchachtS1.Text = "&1. Seite"
        '
        'cmbDruckerOriginal
        '
        Me.cmbDruckerOriginal.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDruckerOriginal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerOriginal.DropDownWidth = 45
        Me.cmbDruckerOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckerOriginal.FormattingEnabled = True
        Me.cmbDruckerOriginal.Location = New System.Drawing.Point(9, 81)
        Me.cmbDruckerOriginal.Name = "cmbDruckerOriginal"
        Me.cmbDruckerOriginal.Size = New System.Drawing.Size(287, 26)
        Me.cmbDruckerOriginal.TabIndex = 43
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold)
        Me.Label11.Location = New System.Drawing.Point(26, 25)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(63, 19)
        Me.Label11.TabIndex = 41
        Me.Label11.Text = "Original"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(5, 25)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(20, 19)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "O"
        '
        'lblPanDrucker
        '
        Me.lblPanDrucker.AutoSize = True
        Me.lblPanDrucker.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanDrucker.Location = New System.Drawing.Point(5, 0)
        Me.lblPanDrucker.Name = "lblPanDrucker"
        Me.lblPanDrucker.Size = New System.Drawing.Size(168, 17)
        Me.lblPanDrucker.TabIndex = 0
        Me.lblPanDrucker.Text = "Drucker + Kombinationen"
        '
        'panMandant
        '
        Me.panMandant.Controls.Add(Me.picSignatur)
        Me.panMandant.Controls.Add(Me.chkSignatur)
        Me.panMandant.Controls.Add(Me.chkEBriefNew)
        Me.panMandant.Controls.Add(Me.chkEBriefOriginal)
        Me.panMandant.Controls.Add(Me.Label20)
        Me.panMandant.Controls.Add(Me.Label19)
        Me.panMandant.Controls.Add(Me.Label13)
        Me.panMandant.Controls.Add(Me.chkKBdruck)
        Me.panMandant.Controls.Add(Me.chkEMailKB)
        Me.panMandant.Controls.Add(Me.chkEMailPDF)
        Me.panMandant.Controls.Add(Me.chkEMailText)
        Me.panMandant.Controls.Add(Me.lblPanMandant)
        Me.panMandant.Location = New System.Drawing.Point(1075, 9)
        Me.panMandant.Name = "panMandant"
        Me.panMandant.Size = New System.Drawing.Size(278, 115)
        Me.panMandant.TabIndex = 12
        Me.panMandant.Visible = False
        '
        'picSignatur
        '
        Me.picSignatur.Image = CType(resources.GetObject("picSignatur.Image"), System.Drawing.Image)
        Me.picSignatur.Location = New System.Drawing.Point(270, 45)
        Me.picSignatur.Margin = New System.Windows.Forms.Padding(4)
        Me.picSignatur.Name = "picSignatur"
        Me.picSignatur.Size = New System.Drawing.Size(22, 21)
        Me.picSignatur.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picSignatur.TabIndex = 98
        Me.picSignatur.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picSignatur, "Signaturordner")
        Me.picSignatur.Visible = False
        '
        'chkSignatur
        '
        Me.chkSignatur.BackColor = System.Drawing.Color.Transparent
        Me.chkSignatur.BoxTextSpacing = 3
        Me.chkSignatur.Enabled = False
        Me.chkSignatur.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignatur.Location = New System.Drawing.Point(250, 43)
        Me.chkSignatur.Name = "chkSignatur"
        Me.chkSignatur.Size = New System.Drawing.Size(47, 25)
        Me.chkSignatur.TabIndex = 38
        Me.chkSignatur.UseVisualStyleBackColor = False
        Me.chkSignatur.Visible = False
        '
        'chkEBriefNew
        '
        Me.chkEBriefNew.AutoSize = True
        Me.chkEBriefNew.BackColor = System.Drawing.Color.Transparent
        Me.chkEBriefNew.BoxTextSpacing = 3
        Me.chkEBriefNew.Enabled = False
        Me.chkEBriefNew.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEBriefNew.Location = New System.Drawing.Point(77, 43)
        Me.chkEBriefNew.Name = "chkEBriefNew"
        Me.chkEBriefNew.Size = New System.Drawing.Size(73, 25)
        Me.chkEBriefNew.TabIndex = 37
        Me.chkEBriefNew.Text = "PDF"
        Me.chkEBriefNew.UseVisualStyleBackColor = False
        '
        'chkEBriefOriginal
        '
        Me.chkEBriefOriginal.BackColor = System.Drawing.Color.Transparent
        Me.chkEBriefOriginal.BoxTextSpacing = 3
        Me.chkEBriefOriginal.Enabled = False
        Me.chkEBriefOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEBriefOriginal.Location = New System.Drawing.Point(161, 43)
        Me.chkEBriefOriginal.Name = "chkEBriefOriginal"
        Me.chkEBriefOriginal.Size = New System.Drawing.Size(87, 25)
        Me.chkEBriefOriginal.TabIndex = 36
        Me.chkEBriefOriginal.Text = "Original"
        Me.chkEBriefOriginal.UseVisualStyleBackColor = False
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(7, 45)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(49, 19)
        Me.Label20.TabIndex = 35
        Me.Label20.Text = "E-Brief"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(7, 19)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(48, 19)
        Me.Label19.TabIndex = 34
        Me.Label19.Text = "E-Mail"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(7, 70)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(63, 19)
        Me.Label13.TabIndex = 33
        Me.Label13.Text = "Kurzbrief"
        '
        'chkKBdruck
        '
        Me.chkKBdruck.AutoSize = True
        Me.chkKBdruck.BackColor = System.Drawing.Color.Transparent
        Me.chkKBdruck.BoxTextSpacing = 3
        Me.chkKBdruck.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkKBdruck.Location = New System.Drawing.Point(77, 68)
        Me.chkKBdruck.Name = "chkKBdruck"
        Me.chkKBdruck.Size = New System.Drawing.Size(84, 25)
        Me.chkKBdruck.TabIndex = 32
        Me.chkKBdruck.Text = "Druck"
        Me.chkKBdruck.UseVisualStyleBackColor = False
        '
        'chkEMailKB
        '
        Me.chkEMailKB.BackColor = System.Drawing.Color.Transparent
        Me.chkEMailKB.BoxTextSpacing = 3
        Me.chkEMailKB.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEMailKB.Location = New System.Drawing.Point(161, 68)
        Me.chkEMailKB.Name = "chkEMailKB"
        Me.chkEMailKB.Size = New System.Drawing.Size(87, 25)
        Me.chkEMailKB.TabIndex = 31
        Me.chkEMailKB.Text = "E-Mail"
        Me.chkEMailKB.UseVisualStyleBackColor = False
        '
        'chkEMailPDF
        '
        Me.chkEMailPDF.AutoSize = True
        Me.chkEMailPDF.BackColor = System.Drawing.Color.Transparent
        Me.chkEMailPDF.BoxTextSpacing = 3
        Me.chkEMailPDF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEMailPDF.Location = New System.Drawing.Point(77, 18)
        Me.chkEMailPDF.Name = "chkEMailPDF"
        Me.chkEMailPDF.Size = New System.Drawing.Size(73, 25)
        Me.chkEMailPDF.TabIndex = 30
        Me.chkEMailPDF.Text = "PDF"
        Me.chkEMailPDF.UseVisualStyleBackColor = False
        '
        'chkEMailText
        '
        Me.chkEMailText.BackColor = System.Drawing.Color.Transparent
        Me.chkEMailText.BoxTextSpacing = 3
        Me.chkEMailText.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEMailText.Location = New System.Drawing.Point(161, 18)
        Me.chkEMailText.Name = "chkEMailText"
        Me.chkEMailText.Size = New System.Drawing.Size(87, 25)
        Me.chkEMailText.TabIndex = 29
        Me.chkEMailText.Text = "Original"
        Me.chkEMailText.UseVisualStyleBackColor = False
        '
        'lblPanMandant
        '
        Me.lblPanMandant.AutoSize = True
        Me.lblPanMandant.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanMandant.Location = New System.Drawing.Point(5, 0)
        Me.lblPanMandant.Name = "lblPanMandant"
        Me.lblPanMandant.Size = New System.Drawing.Size(142, 17)
        Me.lblPanMandant.TabIndex = 0
        Me.lblPanMandant.Text = "Abschrift an Mandant"
        '
        'panZustell
        '
        Me.panZustell.Controls.Add(Me.chkAutoZustell)
        Me.panZustell.Controls.Add(Me.chkEB)
        Me.panZustell.Controls.Add(Me.XPComboAZ)
        Me.panZustell.Controls.Add(Me.optZA1)
        Me.panZustell.Controls.Add(Me.optZA2)
        Me.panZustell.Controls.Add(Me.TextBox1)
        Me.panZustell.Location = New System.Drawing.Point(323, 488)
        Me.panZustell.Name = "panZustell"
        Me.panZustell.Size = New System.Drawing.Size(333, 69)
        Me.panZustell.TabIndex = 13
        '
        'chkAutoZustell
        '
        Me.chkAutoZustell.BoxTextSpacing = 3
        Me.chkAutoZustell.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoZustell.Location = New System.Drawing.Point(7, 8)
        Me.chkAutoZustell.Name = "chkAutoZustell"
        Me.chkAutoZustell.Size = New System.Drawing.Size(145, 25)
        Me.chkAutoZustell.TabIndex = 33
        Me.chkAutoZustell.Text = " &Zustellanschreiben"
        Me.chkAutoZustell.UseVisualStyleBackColor = True
        '
        'chkEB
        '
        Me.chkEB.BoxTextSpacing = 3
        Me.chkEB.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEB.Location = New System.Drawing.Point(31, 37)
        Me.chkEB.Name = "chkEB"
        Me.chkEB.Size = New System.Drawing.Size(81, 25)
        Me.chkEB.TabIndex = 34
        Me.chkEB.Text = " Mi&t EB"
        Me.chkEB.UseVisualStyleBackColor = True
        '
        'XPComboAZ
        '
        Me.XPComboAZ.Appearance = galvolin.ui.XPCombo.enumComboAppearance.Appearance_XP
        Me.XPComboAZ.BackColor = System.Drawing.Color.White
        Me.XPComboAZ.Location = New System.Drawing.Point(156, 8)
        Me.XPComboAZ.MultiSelect = True
        Me.XPComboAZ.Name = "XPComboAZ"
        Me.XPComboAZ.SelectedIndex = -1
        Me.XPComboAZ.Size = New System.Drawing.Size(140, 22)
        Me.XPComboAZ.Style = galvolin.ui.XPCombo.enumComboStyle.Dropdown_Liste
        Me.XPComboAZ.TabIndex = 35
        Me.XPComboAZ.Ziffernwahl = False
        Me.XPComboAZ.ZInit = True
        '
        'optZA1
        '
        Me.optZA1.AutoSize = True
        Me.optZA1.BoxTextSpacing = 3
        Me.optZA1.Checked = True
        Me.optZA1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.optZA1.Location = New System.Drawing.Point(157, 36)
        Me.optZA1.Name = "optZA1"
        Me.optZA1.Size = New System.Drawing.Size(74, 25)
        Me.optZA1.TabIndex = 36
        Me.optZA1.TabStop = True
        Me.optZA1.Text = " &1-fach"
        Me.optZA1.UseVisualStyleBackColor = True
        '
        'optZA2
        '
        Me.optZA2.AutoSize = True
        Me.optZA2.BoxTextSpacing = 3
        Me.optZA2.Checked = True
        Me.optZA2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.optZA2.Location = New System.Drawing.Point(233, 36)
        Me.optZA2.Name = "optZA2"
        Me.optZA2.Size = New System.Drawing.Size(74, 25)
        Me.optZA2.TabIndex = 37
        Me.optZA2.TabStop = True
        Me.optZA2.Text = " &2-fach"
        Me.optZA2.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(259, 8)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(65, 25)
        Me.TextBox1.TabIndex = 38
        Me.TextBox1.Visible = False
        '
        'panBereich
        '
        Me.panBereich.BackColor = System.Drawing.Color.White
        Me.panBereich.Controls.Add(Me.lblVon)
        Me.panBereich.Controls.Add(Me.lblBis)
        Me.panBereich.Controls.Add(Me.txtDruckbereichBis)
        Me.panBereich.Controls.Add(Me.txtDruckbereichVon)
        Me.panBereich.Location = New System.Drawing.Point(9, 337)
        Me.panBereich.Name = "panBereich"
        Me.panBereich.Size = New System.Drawing.Size(315, 28)
        Me.panBereich.TabIndex = 15
        '
        'lblVon
        '
        Me.lblVon.AutoSize = True
        Me.lblVon.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblVon.Location = New System.Drawing.Point(7, 4)
        Me.lblVon.Name = "lblVon"
        Me.lblVon.Size = New System.Drawing.Size(89, 19)
        Me.lblVon.TabIndex = 70
        Me.lblVon.Text = "Druckbereich"
        '
        'lblBis
        '
        Me.lblBis.AutoSize = True
        Me.lblBis.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblBis.Location = New System.Drawing.Point(148, 4)
        Me.lblBis.Name = "lblBis"
        Me.lblBis.Size = New System.Drawing.Size(26, 19)
        Me.lblBis.TabIndex = 72
        Me.lblBis.Text = "b&is"
        '
        'txtDruckbereichBis
        '
        Me.txtDruckbereichBis.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtDruckbereichBis.Location = New System.Drawing.Point(186, 2)
        Me.txtDruckbereichBis.MaxLength = 3
        Me.txtDruckbereichBis.Name = "txtDruckbereichBis"
        Me.txtDruckbereichBis.Size = New System.Drawing.Size(33, 25)
        Me.txtDruckbereichBis.TabIndex = 73
        Me.txtDruckbereichBis.Text = "1"
        '
        'txtDruckbereichVon
        '
        Me.txtDruckbereichVon.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtDruckbereichVon.Location = New System.Drawing.Point(103, 2)
        Me.txtDruckbereichVon.MaxLength = 3
        Me.txtDruckbereichVon.Name = "txtDruckbereichVon"
        Me.txtDruckbereichVon.Size = New System.Drawing.Size(32, 25)
        Me.txtDruckbereichVon.TabIndex = 71
        Me.txtDruckbereichVon.Text = "1"
        '
        'panAnlagen
        '
        Me.panAnlagen.BackColor = System.Drawing.Color.White
        Me.panAnlagen.Controls.Add(Me.picInfo)
        Me.panAnlagen.Controls.Add(Me.chkAnlage_EAkte)
        Me.panAnlagen.Controls.Add(Me.chkAnlage_Druck)
        Me.panAnlagen.Controls.Add(Me.chkAnlagenalsPDF)
        Me.panAnlagen.Controls.Add(Me.chkAnlagestempelBemerkung)
        Me.panAnlagen.Controls.Add(Me.chkAnlageGesammelt)
        Me.panAnlagen.Controls.Add(Me.radAnlageAbschrift)
        Me.panAnlagen.Controls.Add(Me.radAnlageOriginal)
        Me.panAnlagen.Controls.Add(Me.lblPanAnlagen)
        Me.panAnlagen.Location = New System.Drawing.Point(688, 12)
        Me.panAnlagen.Name = "panAnlagen"
        Me.panAnlagen.Size = New System.Drawing.Size(143, 179)
        Me.panAnlagen.TabIndex = 16
        Me.panAnlagen.Visible = False
        '
        'picInfo
        '
        Me.picInfo.Image = CType(resources.GetObject("picInfo.Image"), System.Drawing.Image)
        Me.picInfo.Location = New System.Drawing.Point(421, 52)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(27, 26)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 28
        Me.picInfo.TabStop = False
        '
        'chkAnlage_EAkte
        '
        Me.chkAnlage_EAkte.BackColor = System.Drawing.Color.Transparent
        Me.chkAnlage_EAkte.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlage_EAkte.Location = New System.Drawing.Point(5, 27)
        Me.chkAnlage_EAkte.Name = "chkAnlage_EAkte"
        Me.chkAnlage_EAkte.Size = New System.Drawing.Size(127, 20)
        Me.chkAnlage_EAkte.TabIndex = 27
        Me.chkAnlage_EAkte.Text = " E-Akte speichern"
        Me.chkAnlage_EAkte.UseVisualStyleBackColor = False
        '
        'chkAnlage_Druck
        '
        Me.chkAnlage_Druck.BackColor = System.Drawing.Color.Transparent
        Me.chkAnlage_Druck.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlage_Druck.Location = New System.Drawing.Point(232, 27)
        Me.chkAnlage_Druck.Name = "chkAnlage_Druck"
        Me.chkAnlage_Druck.Size = New System.Drawing.Size(80, 20)
        Me.chkAnlage_Druck.TabIndex = 26
        Me.chkAnlage_Druck.Text = " Drucken"
        Me.chkAnlage_Druck.UseVisualStyleBackColor = False
        '
        'chkAnlagenalsPDF
        '
        Me.chkAnlagenalsPDF.BackColor = System.Drawing.Color.Transparent
        Me.chkAnlagenalsPDF.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlagenalsPDF.Location = New System.Drawing.Point(5, 119)
        Me.chkAnlagenalsPDF.Name = "chkAnlagenalsPDF"
        Me.chkAnlagenalsPDF.Size = New System.Drawing.Size(436, 20)
        Me.chkAnlagenalsPDF.TabIndex = 24
        Me.chkAnlagenalsPDF.Text = " Anlagen für elektronischen Rechtsverkehr in PDF wandeln"
        Me.chkAnlagenalsPDF.UseVisualStyleBackColor = False
        '
        'chkAnlagestempelBemerkung
        '
        Me.chkAnlagestempelBemerkung.BackColor = System.Drawing.Color.Transparent
        Me.chkAnlagestempelBemerkung.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlagestempelBemerkung.Location = New System.Drawing.Point(5, 92)
        Me.chkAnlagestempelBemerkung.Name = "chkAnlagestempelBemerkung"
        Me.chkAnlagestempelBemerkung.Size = New System.Drawing.Size(436, 20)
        Me.chkAnlagestempelBemerkung.TabIndex = 20
        Me.chkAnlagestempelBemerkung.Text = " &Bemerkung als Anlagestempel"
        Me.chkAnlagestempelBemerkung.UseVisualStyleBackColor = False
        '
        'chkAnlageGesammelt
        '
        Me.chkAnlageGesammelt.BackColor = System.Drawing.Color.Transparent
        Me.chkAnlageGesammelt.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlageGesammelt.Location = New System.Drawing.Point(5, 145)
        Me.chkAnlageGesammelt.Name = "chkAnlageGesammelt"
        Me.chkAnlageGesammelt.Size = New System.Drawing.Size(436, 20)
        Me.chkAnlageGesammelt.TabIndex = 19
        Me.chkAnlageGesammelt.Text = "Dokument und Anlagen zu einer PDF-Datei zusammenfassen"
        Me.chkAnlageGesammelt.UseVisualStyleBackColor = False
        '
        'radAnlageAbschrift
        '
        Me.radAnlageAbschrift.BackColor = System.Drawing.Color.Transparent
        Me.radAnlageAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageAbschrift.Location = New System.Drawing.Point(253, 67)
        Me.radAnlageAbschrift.Name = "radAnlageAbschrift"
        Me.radAnlageAbschrift.Size = New System.Drawing.Size(186, 21)
        Me.radAnlageAbschrift.TabIndex = 18
        Me.radAnlageAbschrift.Text = " Wie &Abschrift drucken"
        Me.radAnlageAbschrift.UseVisualStyleBackColor = False
        '
        'radAnlageOriginal
        '
        Me.radAnlageOriginal.BackColor = System.Drawing.Color.Transparent
        Me.radAnlageOriginal.Checked = True
        Me.radAnlageOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageOriginal.Location = New System.Drawing.Point(253, 47)
        Me.radAnlageOriginal.Name = "radAnlageOriginal"
        Me.radAnlageOriginal.Size = New System.Drawing.Size(186, 21)
        Me.radAnlageOriginal.TabIndex = 17
        Me.radAnlageOriginal.TabStop = True
        Me.radAnlageOriginal.Text = " Wie &Original drucken"
        Me.radAnlageOriginal.UseVisualStyleBackColor = False
        '
        'lblPanAnlagen
        '
        Me.lblPanAnlagen.AutoSize = True
        Me.lblPanAnlagen.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanAnlagen.Location = New System.Drawing.Point(1, 6)
        Me.lblPanAnlagen.Name = "lblPanAnlagen"
        Me.lblPanAnlagen.Size = New System.Drawing.Size(59, 17)
        Me.lblPanAnlagen.TabIndex = 0
        Me.lblPanAnlagen.Text = "Anlagen"
        '
        'panOriginal
        '
        Me.panOriginal.Controls.Add(Me.chkBeA)
        Me.panOriginal.Controls.Add(Me.chkSignaturmappe)
        Me.panOriginal.Controls.Add(Me.chkEBrief)
        Me.panOriginal.Controls.Add(Me.lblPanOrig)
        Me.panOriginal.Location = New System.Drawing.Point(837, 8)
        Me.panOriginal.Name = "panOriginal"
        Me.panOriginal.Size = New System.Drawing.Size(235, 128)
        Me.panOriginal.TabIndex = 18
        Me.panOriginal.Visible = False
        '
        'chkBeA
        '
        Me.chkBeA.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkBeA.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBeA.Location = New System.Drawing.Point(47, 89)
        Me.chkBeA.Name = "chkBeA"
        Me.chkBeA.Size = New System.Drawing.Size(183, 25)
        Me.chkBeA.TabIndex = 28
        Me.chkBeA.Text = "beA - manueller Upload"
        Me.chkBeA.UseVisualStyleBackColor = True
        '
        'chkSignaturmappe
        '
        Me.chkSignaturmappe.BoxTextSpacing = 3
        Me.chkSignaturmappe.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkSignaturmappe.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSignaturmappe.Location = New System.Drawing.Point(47, 29)
        Me.chkSignaturmappe.Name = "chkSignaturmappe"
        Me.chkSignaturmappe.Size = New System.Drawing.Size(183, 23)
        Me.chkSignaturmappe.TabIndex = 26
        Me.chkSignaturmappe.Text = "Postausgang"
        Me.chkSignaturmappe.UseVisualStyleBackColor = True
        '
        'chkEBrief
        '
        Me.chkEBrief.BoxTextSpacing = 3
        Me.chkEBrief.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkEBrief.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEBrief.Location = New System.Drawing.Point(47, 59)
        Me.chkEBrief.Name = "chkEBrief"
        Me.chkEBrief.Size = New System.Drawing.Size(183, 23)
        Me.chkEBrief.TabIndex = 27
        Me.chkEBrief.Text = "E-Brief"
        Me.chkEBrief.UseVisualStyleBackColor = True
        '
        'lblPanOrig
        '
        Me.lblPanOrig.AutoSize = True
        Me.lblPanOrig.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanOrig.Location = New System.Drawing.Point(1, 1)
        Me.lblPanOrig.Name = "lblPanOrig"
        Me.lblPanOrig.Size = New System.Drawing.Size(185, 17)
        Me.lblPanOrig.TabIndex = 0
        Me.lblPanOrig.Text = "Elektronischer Rechtsverkehr"
        '
        'panLine
        '
        Me.panLine.BackColor = System.Drawing.Color.DimGray
        Me.panLine.Controls.Add(Me.panTitle)
        Me.panLine.Location = New System.Drawing.Point(1, 1)
        Me.panLine.Name = "panLine"
        Me.panLine.Size = New System.Drawing.Size(616, 33)
        Me.panLine.TabIndex = 19
        '
        'panTitle
        '
        Me.panTitle.BackColor = System.Drawing.Color.White
        Me.panTitle.Controls.Add(Me.picHilfe)
        Me.panTitle.Controls.Add(Me.picInfodesk)
        Me.panTitle.Controls.Add(Me.picCancel)
        Me.panTitle.Controls.Add(Me.lblTitle)
        Me.panTitle.Controls.Add(Me.picTitle)
        Me.panTitle.Location = New System.Drawing.Point(0, 0)
        Me.panTitle.Name = "panTitle"
        Me.panTitle.Size = New System.Drawing.Size(491, 32)
        Me.panTitle.TabIndex = 1
        '
        'picHilfe
        '
        Me.picHilfe.BackColor = System.Drawing.Color.Transparent
        Me.picHilfe.Image = CType(resources.GetObject("picHilfe.Image"), System.Drawing.Image)
        Me.picHilfe.Location = New System.Drawing.Point(359, 0)
        Me.picHilfe.Name = "picHilfe"
        Me.picHilfe.Size = New System.Drawing.Size(40, 32)
        Me.picHilfe.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHilfe.TabIndex = 4
        Me.picHilfe.TabStop = False
        '
        'picInfodesk
        '
        Me.picInfodesk.BackColor = System.Drawing.Color.Transparent
        Me.picInfodesk.Image = CType(resources.GetObject("picInfodesk.Image"), System.Drawing.Image)
        Me.picInfodesk.Location = New System.Drawing.Point(395, 0)
        Me.picInfodesk.Name = "picInfodesk"
        Me.picInfodesk.Size = New System.Drawing.Size(40, 32)
        Me.picInfodesk.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picInfodesk.TabIndex = 3
        Me.picInfodesk.TabStop = False
        '
        'picCancel
        '
        Me.picCancel.BackColor = System.Drawing.Color.Transparent
        Me.picCancel.Image = CType(resources.GetObject("picCancel.Image"), System.Drawing.Image)
        Me.picCancel.Location = New System.Drawing.Point(434, 0)
        Me.picCancel.Name = "picCancel"
        Me.picCancel.Size = New System.Drawing.Size(42, 32)
        Me.picCancel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picCancel.TabIndex = 2
        Me.picCancel.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(52, 7)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(55, 20)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Label1"
        '
        'picTitle
        '
        Me.picTitle.BackColor = System.Drawing.Color.Transparent
        Me.picTitle.Image = CType(resources.GetObject("picTitle.Image"), System.Drawing.Image)
        Me.picTitle.Location = New System.Drawing.Point(5, 1)
        Me.picTitle.Name = "picTitle"
        Me.picTitle.Size = New System.Drawing.Size(32, 32)
        Me.picTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picTitle.TabIndex = 0
        Me.picTitle.TabStop = False
        '
        'lblZoomA
        '
        Me.lblZoomA.AutoSize = True
        Me.lblZoomA.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZoomA.Location = New System.Drawing.Point(7, 36)
        Me.lblZoomA.Name = "lblZoomA"
        Me.lblZoomA.Size = New System.Drawing.Size(78, 19)
        Me.lblZoomA.TabIndex = 22
        Me.lblZoomA.Text = "Abschriften"
        Me.ToolTip1.SetToolTip(Me.lblZoomA, "Seiten pro Blatt (nur bei mehrseitigen Dokumenten wählbar)")
        '
        'lblZoomO
        '
        Me.lblZoomO.AutoSize = True
        Me.lblZoomO.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZoomO.Location = New System.Drawing.Point(7, 6)
        Me.lblZoomO.Name = "lblZoomO"
        Me.lblZoomO.Size = New System.Drawing.Size(57, 19)
        Me.lblZoomO.TabIndex = 21
        Me.lblZoomO.Text = "Original"
        Me.ToolTip1.SetToolTip(Me.lblZoomO, "Seiten pro Blatt (nur bei mehrseitigen Dokumenten änderbar)")
        '
        'btnRefreshPrinterList
        '
        Me.btnRefreshPrinterList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRefreshPrinterList.Image = CType(resources.GetObject("btnRefreshPrinterList.Image"), System.Drawing.Image)
        Me.btnRefreshPrinterList.Location = New System.Drawing.Point(549, 69)
        Me.btnRefreshPrinterList.Name = "btnRefreshPrinterList"
        Me.btnRefreshPrinterList.Size = New System.Drawing.Size(22, 23)
        Me.btnRefreshPrinterList.TabIndex = 78
        Me.ToolTip1.SetToolTip(Me.btnRefreshPrinterList, "Druckerliste aktualisieren")
        '
        'lblAnlagen
        '
        Me.lblAnlagen.AutoSize = True
        Me.lblAnlagen.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnlagen.Location = New System.Drawing.Point(16, 436)
        Me.lblAnlagen.Name = "lblAnlagen"
        Me.lblAnlagen.Size = New System.Drawing.Size(59, 19)
        Me.lblAnlagen.TabIndex = 82
        Me.lblAnlagen.Text = "Anlagen"
        Me.ToolTip1.SetToolTip(Me.lblAnlagen, "Anlagen hinzufügen/entfernen")
        '
        'chkBEANew
        '
        Me.chkBEANew.BoxTextSpacing = 3
        Me.chkBEANew.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBEANew.Location = New System.Drawing.Point(15, 7)
        Me.chkBEANew.Name = "chkBEANew"
        Me.chkBEANew.Size = New System.Drawing.Size(78, 25)
        Me.chkBEANew.TabIndex = 55
        Me.ToolTip1.SetToolTip(Me.chkBEANew, "Senden an beA")
        Me.chkBEANew.UseVisualStyleBackColor = True
        '
        'picLupe
        '
        Me.picLupe.Image = CType(resources.GetObject("picLupe.Image"), System.Drawing.Image)
        Me.picLupe.Location = New System.Drawing.Point(141, 7)
        Me.picLupe.Margin = New System.Windows.Forms.Padding(4)
        Me.picLupe.Name = "picLupe"
        Me.picLupe.Size = New System.Drawing.Size(21, 20)
        Me.picLupe.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picLupe.TabIndex = 103
        Me.picLupe.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picLupe, "Senden an beA")
        '
        'picBEA
        '
        Me.picBEA.Image = CType(resources.GetObject("picBEA.Image"), System.Drawing.Image)
        Me.picBEA.Location = New System.Drawing.Point(101, 7)
        Me.picBEA.Margin = New System.Windows.Forms.Padding(4)
        Me.picBEA.Name = "picBEA"
        Me.picBEA.Size = New System.Drawing.Size(37, 19)
        Me.picBEA.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBEA.TabIndex = 102
        Me.picBEA.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picBEA, "Senden an beA")
        '
        'cmbKurzbrief
        '
        Me.cmbKurzbrief.AfterEditFindOldEntryInColNr = 0
        Me.cmbKurzbrief.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbKurzbrief.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbKurzbrief.DropDownWidth = 300
        Me.cmbKurzbrief.ErsterEintragLeer = True
        Me.cmbKurzbrief.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbKurzbrief.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbKurzbrief.IntegralHeight = False
        Me.cmbKurzbrief.Location = New System.Drawing.Point(112, 465)
        Me.cmbKurzbrief.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbKurzbrief.Maske = galvolin.common.contracts.XPMasken.s014_KBrief
        Me.cmbKurzbrief.Name = "cmbKurzbrief"
        Me.cmbKurzbrief.Size = New System.Drawing.Size(205, 26)
        Me.cmbKurzbrief.TabIndex = 83
        Me.cmbKurzbrief.TabStopButton = False
        Me.ToolTip2.SetToolTip(Me.cmbKurzbrief, "Druck Kurzbrief an Mandant/Auftraggeber")
        Me.ToolTip1.SetToolTip(Me.cmbKurzbrief, "Druck Kurzbrief an Mandant/Auftraggeber")
        Me.cmbKurzbrief.Ziffernwahl = True
        '
        'cmbGrussformel
        '
        Me.cmbGrussformel.AfterEditFindOldEntryInColNr = 0
        Me.cmbGrussformel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbGrussformel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGrussformel.DropDownWidth = 300
        Me.cmbGrussformel.ErsterEintragLeer = True
        Me.cmbGrussformel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbGrussformel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbGrussformel.IntegralHeight = False
        Me.cmbGrussformel.Location = New System.Drawing.Point(112, 496)
        Me.cmbGrussformel.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbGrussformel.Maske = galvolin.common.contracts.XPMasken.s002_Grußformel
        Me.cmbGrussformel.Name = "cmbGrussformel"
        Me.cmbGrussformel.Size = New System.Drawing.Size(205, 26)
        Me.cmbGrussformel.TabIndex = 84
        Me.cmbGrussformel.TabStopButton = False
        Me.ToolTip2.SetToolTip(Me.cmbGrussformel, "Grußformel zum Kurzbrief an Mandant/Auftraggeber")
        Me.ToolTip1.SetToolTip(Me.cmbGrussformel, "Grußformel zum Kurzbrief an Mandant/Auftraggeber")
        Me.cmbGrussformel.Ziffernwahl = True
        '
        'lblKurzbrief
        '
        Me.lblKurzbrief.AutoSize = True
        Me.lblKurzbrief.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKurzbrief.Location = New System.Drawing.Point(15, 468)
        Me.lblKurzbrief.Name = "lblKurzbrief"
        Me.lblKurzbrief.Size = New System.Drawing.Size(96, 19)
        Me.lblKurzbrief.TabIndex = 85
        Me.lblKurzbrief.Text = "Kurzbrief Mdt."
        Me.ToolTip1.SetToolTip(Me.lblKurzbrief, "Druck Kurzbrief an Mandant/Auftraggeber")
        '
        'lblGrussformel
        '
        Me.lblGrussformel.AutoSize = True
        Me.lblGrussformel.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGrussformel.Location = New System.Drawing.Point(15, 499)
        Me.lblGrussformel.Name = "lblGrussformel"
        Me.lblGrussformel.Size = New System.Drawing.Size(79, 19)
        Me.lblGrussformel.TabIndex = 86
        Me.lblGrussformel.Text = "Grußformel"
        Me.ToolTip1.SetToolTip(Me.lblGrussformel, "Grußformel zum Kurzbrief an Mandant/Auftraggeber")
        '
        'picAddAttachment
        '
        Me.picAddAttachment.BackColor = System.Drawing.Color.Transparent
        Me.picAddAttachment.BackgroundImage = My.Resources.Resources.Anlagen
        Me.picAddAttachment.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.picAddAttachment.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picAddAttachment.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.picAddAttachment.FlatAppearance.BorderSize = 0
        Me.picAddAttachment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.picAddAttachment.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picAddAttachment.Location = New System.Drawing.Point(112, 434)
        Me.picAddAttachment.Margin = New System.Windows.Forms.Padding(0)
        Me.picAddAttachment.Name = "picAddAttachment"
        Me.picAddAttachment.Size = New System.Drawing.Size(26, 26)
        Me.picAddAttachment.TabIndex = 81
        Me.ToolTip1.SetToolTip(Me.picAddAttachment, "Anlagen hinzufügen/entfernen")
        Me.picAddAttachment.UseVisualStyleBackColor = False
        '
        'XpChkZoomA4
        '
        Me.XpChkZoomA4.Appearance = System.Windows.Forms.Appearance.Button
        Me.XpChkZoomA4.AutoCheck = False
        Me.XpChkZoomA4.BackColor = System.Drawing.Color.White
        Me.XpChkZoomA4.BackgroundImage = CType(resources.GetObject("XpChkZoomA4.BackgroundImage"), System.Drawing.Image)
        Me.XpChkZoomA4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.XpChkZoomA4.BoxTextSpacing = 3
        Me.XpChkZoomA4.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.XpChkZoomA4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.XpChkZoomA4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpChkZoomA4.Location = New System.Drawing.Point(89, 0)
        Me.XpChkZoomA4.Name = "XpChkZoomA4"
        Me.XpChkZoomA4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.XpChkZoomA4.Size = New System.Drawing.Size(27, 28)
        Me.XpChkZoomA4.TabIndex = 13
        Me.XpChkZoomA4.TabStop = False
        Me.XpChkZoomA4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.XpChkZoomA4, "Vier Seiten pro Blatt drucken")
        Me.XpChkZoomA4.UseCompatibleTextRendering = True
        Me.XpChkZoomA4.UseVisualStyleBackColor = False
        '
        'XpChkZoomA2
        '
        Me.XpChkZoomA2.Appearance = System.Windows.Forms.Appearance.Button
        Me.XpChkZoomA2.AutoCheck = False
        Me.XpChkZoomA2.BackColor = System.Drawing.Color.White
        Me.XpChkZoomA2.BackgroundImage = CType(resources.GetObject("XpChkZoomA2.BackgroundImage"), System.Drawing.Image)
        Me.XpChkZoomA2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.XpChkZoomA2.BoxTextSpacing = 3
        Me.XpChkZoomA2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.XpChkZoomA2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.XpChkZoomA2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpChkZoomA2.Location = New System.Drawing.Point(45, 0)
        Me.XpChkZoomA2.Name = "XpChkZoomA2"
        Me.XpChkZoomA2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.XpChkZoomA2.Size = New System.Drawing.Size(27, 28)
        Me.XpChkZoomA2.TabIndex = 12
        Me.XpChkZoomA2.TabStop = False
        Me.XpChkZoomA2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.XpChkZoomA2, "Zwei Seiten pro Blatt drucken")
        Me.XpChkZoomA2.UseCompatibleTextRendering = True
        Me.XpChkZoomA2.UseVisualStyleBackColor = False
        '
        'XpChkZoomA1
        '
        Me.XpChkZoomA1.Appearance = System.Windows.Forms.Appearance.Button
        Me.XpChkZoomA1.AutoCheck = False
        Me.XpChkZoomA1.BackColor = System.Drawing.Color.White
        Me.XpChkZoomA1.BackgroundImage = CType(resources.GetObject("XpChkZoomA1.BackgroundImage"), System.Drawing.Image)
        Me.XpChkZoomA1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.XpChkZoomA1.BoxTextSpacing = 3
        Me.XpChkZoomA1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.XpChkZoomA1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.XpChkZoomA1.FlatAppearanceBorderWidths = New System.Windows.Forms.Padding(0)
        Me.XpChkZoomA1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpChkZoomA1.Location = New System.Drawing.Point(0, 0)
        Me.XpChkZoomA1.Name = "XpChkZoomA1"
        Me.XpChkZoomA1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.XpChkZoomA1.Size = New System.Drawing.Size(27, 28)
        Me.XpChkZoomA1.TabIndex = 11
        Me.XpChkZoomA1.TabStop = False
        Me.XpChkZoomA1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.XpChkZoomA1, "Eine Seite pro Blatt drucken")
        Me.XpChkZoomA1.UseCompatibleTextRendering = True
        Me.XpChkZoomA1.UseVisualStyleBackColor = False
        '
        'XpChkZoomO4
        '
        Me.XpChkZoomO4.Appearance = System.Windows.Forms.Appearance.Button
        Me.XpChkZoomO4.AutoCheck = False
        Me.XpChkZoomO4.BackColor = System.Drawing.Color.White
        Me.XpChkZoomO4.BackgroundImage = CType(resources.GetObject("XpChkZoomO4.BackgroundImage"), System.Drawing.Image)
        Me.XpChkZoomO4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.XpChkZoomO4.BoxTextSpacing = 3
        Me.XpChkZoomO4.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.XpChkZoomO4.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.XpChkZoomO4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpChkZoomO4.Location = New System.Drawing.Point(89, 0)
        Me.XpChkZoomO4.Name = "XpChkZoomO4"
        Me.XpChkZoomO4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.XpChkZoomO4.Size = New System.Drawing.Size(27, 28)
        Me.XpChkZoomO4.TabIndex = 13
        Me.XpChkZoomO4.TabStop = False
        Me.XpChkZoomO4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.XpChkZoomO4, "Vier Seiten pro Blatt drucken")
        Me.XpChkZoomO4.UseCompatibleTextRendering = True
        Me.XpChkZoomO4.UseVisualStyleBackColor = False
        '
        'XpChkZoomO2
        '
        Me.XpChkZoomO2.Appearance = System.Windows.Forms.Appearance.Button
        Me.XpChkZoomO2.AutoCheck = False
        Me.XpChkZoomO2.BackColor = System.Drawing.Color.Transparent
        Me.XpChkZoomO2.BackgroundImage = CType(resources.GetObject("XpChkZoomO2.BackgroundImage"), System.Drawing.Image)
        Me.XpChkZoomO2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.XpChkZoomO2.BoxTextSpacing = 3
        Me.XpChkZoomO2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.XpChkZoomO2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.XpChkZoomO2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpChkZoomO2.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.XpChkZoomO2.Location = New System.Drawing.Point(45, 0)
        Me.XpChkZoomO2.Name = "XpChkZoomO2"
        Me.XpChkZoomO2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.XpChkZoomO2.Size = New System.Drawing.Size(27, 28)
        Me.XpChkZoomO2.TabIndex = 12
        Me.XpChkZoomO2.TabStop = False
        Me.XpChkZoomO2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.XpChkZoomO2, "Zwei Seiten pro Blatt drucken")
        Me.XpChkZoomO2.UseCompatibleTextRendering = True
        Me.XpChkZoomO2.UseVisualStyleBackColor = False
        '
        'XpChkZoomO1
        '
        Me.XpChkZoomO1.Appearance = System.Windows.Forms.Appearance.Button
        Me.XpChkZoomO1.AutoCheck = False
        Me.XpChkZoomO1.BackColor = System.Drawing.Color.White
        Me.XpChkZoomO1.BackgroundImage = CType(resources.GetObject("XpChkZoomO1.BackgroundImage"), System.Drawing.Image)
        Me.XpChkZoomO1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.XpChkZoomO1.BoxTextSpacing = 3
        Me.XpChkZoomO1.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.XpChkZoomO1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.XpChkZoomO1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpChkZoomO1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.XpChkZoomO1.Location = New System.Drawing.Point(0, 0)
        Me.XpChkZoomO1.Name = "XpChkZoomO1"
        Me.XpChkZoomO1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.XpChkZoomO1.Size = New System.Drawing.Size(27, 28)
        Me.XpChkZoomO1.TabIndex = 11
        Me.XpChkZoomO1.TabStop = False
        Me.XpChkZoomO1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.XpChkZoomO1, "Eine Seite pro Blatt drucken")
        Me.XpChkZoomO1.UseCompatibleTextRendering = True
        Me.XpChkZoomO1.UseVisualStyleBackColor = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'panSaveAll
        '
        Me.panSaveAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.panSaveAll.Controls.Add(Me.pbSofortnachricht)
        Me.panSaveAll.Controls.Add(Me.chkSofortnachricht)
        Me.panSaveAll.Controls.Add(Me.chkRASaveDD2)
        Me.panSaveAll.Controls.Add(Me.chkRASaveText2)
        Me.panSaveAll.Controls.Add(Me.cmdSaveOpen)
        Me.panSaveAll.Controls.Add(Me.picKalender)
        Me.panSaveAll.Controls.Add(Me.Label12)
        Me.panSaveAll.Controls.Add(Me.Label9)
        Me.panSaveAll.Controls.Add(Me.chkRASaveWeb2)
        Me.panSaveAll.Controls.Add(Me.chkRASavePK2)
        Me.panSaveAll.Controls.Add(Me.picSpeicherformat)
        Me.panSaveAll.Controls.Add(Me.cboPostkorb)
        Me.panSaveAll.Controls.Add(Me.lblFormat)
        Me.panSaveAll.Controls.Add(Me.lblSaveStat)
        Me.panSaveAll.Controls.Add(Me.cmbDokStatus)
        Me.panSaveAll.Controls.Add(Me.lblSaveSubf)
        Me.panSaveAll.Controls.Add(Me.lblSaveWeg)
        Me.panSaveAll.Controls.Add(Me.CmbDKSWeg1)
        Me.panSaveAll.Controls.Add(Me.lblSaveRubrik)
        Me.panSaveAll.Controls.Add(Me.cboRubrik)
        Me.panSaveAll.Controls.Add(Me.lblSaveSW)
        Me.panSaveAll.Controls.Add(Me.cboSchlagwort)
        Me.panSaveAll.Controls.Add(Me.lblSaveBemerk)
        Me.panSaveAll.Controls.Add(Me.cboBemerkung)
        Me.panSaveAll.Controls.Add(Me.lblSaveBet)
        Me.panSaveAll.Controls.Add(Me.cboAbsenderEmpfaenger)
        Me.panSaveAll.Controls.Add(Me.CtrlDKSVonAn1)
        Me.panSaveAll.Controls.Add(Me.lblSaveDK)
        Me.panSaveAll.Controls.Add(Me.lblAktenbezeichnung)
        Me.panSaveAll.Controls.Add(Me.XpDatumN1)
        Me.panSaveAll.Controls.Add(Me.lblSaveAkte)
        Me.panSaveAll.Controls.Add(Me.AktenNr)
        Me.panSaveAll.Controls.Add(Me.chkRASaveEAkte)
        Me.panSaveAll.Controls.Add(Me.DdNummerAuswahl1)
        Me.panSaveAll.Controls.Add(Me.cboUnterordner)
        Me.panSaveAll.Controls.Add(Me.txtSave)
        Me.panSaveAll.Controls.Add(Me.XpComfo1)
        Me.panSaveAll.Controls.Add(Me.chkRASaveELO)
        Me.panSaveAll.Location = New System.Drawing.Point(678, 88)
        Me.panSaveAll.Name = "panSaveAll"
        Me.panSaveAll.Size = New System.Drawing.Size(675, 433)
        Me.panSaveAll.TabIndex = 20
        '
        'pbSofortnachricht
        '
        Me.pbSofortnachricht.Image = CType(resources.GetObject("pbSofortnachricht.Image"), System.Drawing.Image)
        Me.pbSofortnachricht.Location = New System.Drawing.Point(32, 400)
        Me.pbSofortnachricht.Margin = New System.Windows.Forms.Padding(4)
        Me.pbSofortnachricht.Name = "pbSofortnachricht"
        Me.pbSofortnachricht.Size = New System.Drawing.Size(16, 16)
        Me.pbSofortnachricht.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbSofortnachricht.TabIndex = 107
        Me.pbSofortnachricht.TabStop = False
        '
        'chkSofortnachricht
        '
        Me.chkSofortnachricht.AutoSize = True
        Me.chkSofortnachricht.BoxTextSpacing = 3
        Me.chkSofortnachricht.Enabled = False
        Me.chkSofortnachricht.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSofortnachricht.Location = New System.Drawing.Point(10, 396)
        Me.chkSofortnachricht.Name = "chkSofortnachricht"
        Me.chkSofortnachricht.Size = New System.Drawing.Size(355, 25)
        Me.chkSofortnachricht.TabIndex = 106
        Me.chkSofortnachricht.Text = "                                  als Sofortnachricht anzeigen"
        Me.chkSofortnachricht.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSofortnachricht.UseVisualStyleBackColor = True
        '
        'chkRASaveDD2
        '
        Me.chkRASaveDD2.BoxTextSpacing = 3
        Me.chkRASaveDD2.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRASaveDD2.Location = New System.Drawing.Point(150, 4)
        Me.chkRASaveDD2.Name = "chkRASaveDD2"
        Me.chkRASaveDD2.Size = New System.Drawing.Size(150, 25)
        Me.chkRASaveDD2.TabIndex = 104
        Me.chkRASaveDD2.Text = "Druckdateinummer"
        Me.chkRASaveDD2.UseVisualStyleBackColor = True
        '
        'chkRASaveText2
        '
        Me.chkRASaveText2.BoxTextSpacing = 3
        Me.chkRASaveText2.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRASaveText2.Location = New System.Drawing.Point(150, 34)
        Me.chkRASaveText2.Name = "chkRASaveText2"
        Me.chkRASaveText2.Size = New System.Drawing.Size(151, 25)
        Me.chkRASaveText2.TabIndex = 103
        Me.chkRASaveText2.Text = "Ordner/Dateiname"
        Me.chkRASaveText2.UseVisualStyleBackColor = True
        '
        'cmdSaveOpen
        '
        Me.cmdSaveOpen.BackColor = System.Drawing.Color.Transparent
        Me.cmdSaveOpen.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSaveOpen.Location = New System.Drawing.Point(643, 35)
        Me.cmdSaveOpen.Name = "cmdSaveOpen"
        Me.cmdSaveOpen.Size = New System.Drawing.Size(24, 27)
        Me.cmdSaveOpen.TabIndex = 79
        Me.cmdSaveOpen.Text = "..."
        Me.cmdSaveOpen.UseVisualStyleBackColor = False
        '
        'picKalender
        '
        Me.picKalender.BackColor = System.Drawing.Color.White
        Me.picKalender.Image = CType(resources.GetObject("picKalender.Image"), System.Drawing.Image)
        Me.picKalender.Location = New System.Drawing.Point(632, 94)
        Me.picKalender.Name = "picKalender"
        Me.picKalender.Size = New System.Drawing.Size(33, 23)
        Me.picKalender.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picKalender.TabIndex = 102
        Me.picKalender.TabStop = False
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(426, 28)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(238, 2)
        Me.Label12.TabIndex = 29
        Me.Label12.Visible = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label9.Location = New System.Drawing.Point(598, 217)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(101, 19)
        Me.Label9.TabIndex = 101
        Me.Label9.Text = "Speicherformat"
        Me.Label9.Visible = False
        '
        'chkRASaveWeb2
        '
        Me.chkRASaveWeb2.AutoSize = True
        Me.chkRASaveWeb2.BoxTextSpacing = 3
        Me.chkRASaveWeb2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkRASaveWeb2.Location = New System.Drawing.Point(294, 396)
        Me.chkRASaveWeb2.Name = "chkRASaveWeb2"
        Me.chkRASaveWeb2.Size = New System.Drawing.Size(103, 25)
        Me.chkRASaveWeb2.TabIndex = 100
        Me.chkRASaveWeb2.Text = "WebAkte"
        Me.chkRASaveWeb2.UseVisualStyleBackColor = True
        '
        'chkRASavePK2
        '
        Me.chkRASavePK2.AutoSize = True
        Me.chkRASavePK2.BoxTextSpacing = 3
        Me.chkRASavePK2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkRASavePK2.Location = New System.Drawing.Point(10, 366)
        Me.chkRASavePK2.Name = "chkRASavePK2"
        Me.chkRASavePK2.Size = New System.Drawing.Size(102, 25)
        Me.chkRASavePK2.TabIndex = 99
        Me.chkRASavePK2.Text = "Postkorb"
        Me.chkRASavePK2.UseVisualStyleBackColor = True
        '
        'picSpeicherformat
        '
        Me.picSpeicherformat.Image = CType(resources.GetObject("picSpeicherformat.Image"), System.Drawing.Image)
        Me.picSpeicherformat.Location = New System.Drawing.Point(40, 36)
        Me.picSpeicherformat.Margin = New System.Windows.Forms.Padding(4)
        Me.picSpeicherformat.Name = "picSpeicherformat"
        Me.picSpeicherformat.Size = New System.Drawing.Size(22, 22)
        Me.picSpeicherformat.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picSpeicherformat.TabIndex = 97
        Me.picSpeicherformat.TabStop = False
        '
        'cboPostkorb
        '
        Me.cboPostkorb.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboPostkorb.BackColor = System.Drawing.SystemColors.Window
        Me.cboPostkorb.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.cboPostkorb.Enabled = False
        Me.cboPostkorb.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboPostkorb.Location = New System.Drawing.Point(152, 363)
        Me.cboPostkorb.Margin = New System.Windows.Forms.Padding(4)
        Me.cboPostkorb.Name = "cboPostkorb"
        Me.cboPostkorb.Size = New System.Drawing.Size(514, 26)
        Me.cboPostkorb.TabIndex = 95
        '
        'lblFormat
        '
        Me.lblFormat.AutoSize = True
        Me.lblFormat.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblFormat.Location = New System.Drawing.Point(68, 38)
        Me.lblFormat.Name = "lblFormat"
        Me.lblFormat.Size = New System.Drawing.Size(53, 19)
        Me.lblFormat.TabIndex = 93
        Me.lblFormat.Text = "Format"
        '
        'lblSaveStat
        '
        Me.lblSaveStat.AutoSize = True
        Me.lblSaveStat.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveStat.Location = New System.Drawing.Point(7, 336)
        Me.lblSaveStat.Name = "lblSaveStat"
        Me.lblSaveStat.Size = New System.Drawing.Size(47, 19)
        Me.lblSaveStat.TabIndex = 92
        Me.lblSaveStat.Text = "Status"
        '
        'cmbDokStatus
        '
        Me.cmbDokStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDokStatus.DokumentBearbeitungStatus = CType(0, Short)
        Me.cmbDokStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDokStatus.ItemHeight = 20
        Me.cmbDokStatus.Location = New System.Drawing.Point(152, 333)
        Me.cmbDokStatus.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.cmbDokStatus.Name = "cmbDokStatus"
        Me.cmbDokStatus.Size = New System.Drawing.Size(514, 27)
        Me.cmbDokStatus.TabIndex = 91
        '
        'lblSaveSubf
        '
        Me.lblSaveSubf.AutoSize = True
        Me.lblSaveSubf.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveSubf.Location = New System.Drawing.Point(7, 307)
        Me.lblSaveSubf.Name = "lblSaveSubf"
        Me.lblSaveSubf.Size = New System.Drawing.Size(85, 19)
        Me.lblSaveSubf.TabIndex = 90
        Me.lblSaveSubf.Text = "Unterordner"
        '
        'lblSaveWeg
        '
        Me.lblSaveWeg.AutoSize = True
        Me.lblSaveWeg.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveWeg.Location = New System.Drawing.Point(8, 276)
        Me.lblSaveWeg.Name = "lblSaveWeg"
        Me.lblSaveWeg.Size = New System.Drawing.Size(83, 19)
        Me.lblSaveWeg.TabIndex = 88
        Me.lblSaveWeg.Text = "Versandweg"
        '
        'CmbDKSWeg1
        '
        Me.CmbDKSWeg1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmbDKSWeg1.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmbDKSWeg1.Location = New System.Drawing.Point(152, 273)
        Me.CmbDKSWeg1.Name = "CmbDKSWeg1"
        Me.CmbDKSWeg1.Size = New System.Drawing.Size(514, 26)
        Me.CmbDKSWeg1.TabIndex = 87
        CDKSWeg1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg1.TheValue = galvolin.bu.dms.TEnumDKSWeg.NONE
        Me.CmbDKSWeg1.TheDKSValueObject = CDKSWeg1
        Me.CmbDKSWeg1.TheDKSWeg = galvolin.bu.dms.TEnumDKSWeg.NONE
        Me.CmbDKSWeg1.TheDKSWegAsString = "#"
        '
        'lblSaveRubrik
        '
        Me.lblSaveRubrik.AutoSize = True
        Me.lblSaveRubrik.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveRubrik.Location = New System.Drawing.Point(7, 247)
        Me.lblSaveRubrik.Name = "lblSaveRubrik"
        Me.lblSaveRubrik.Size = New System.Drawing.Size(48, 19)
        Me.lblSaveRubrik.TabIndex = 86
        Me.lblSaveRubrik.Text = "Rubrik"
        '
        'cboRubrik
        '
        Me.cboRubrik.AfterEditFindOldEntryInColNr = 0
        Me.cboRubrik.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboRubrik.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboRubrik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRubrik.DropDownWidth = 300
        Me.cboRubrik.ErsterEintragLeer = True
        Me.cboRubrik.FilterType = galvolin.ui.ComfoBoxFilterType.AnyColumnSubstring
        Me.cboRubrik.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboRubrik.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboRubrik.IntegralHeight = False
        Me.cboRubrik.Location = New System.Drawing.Point(152, 243)
        Me.cboRubrik.Margin = New System.Windows.Forms.Padding(0)
        Me.cboRubrik.Maske = galvolin.common.contracts.XPMasken.s012_SaveRubrik
        Me.cboRubrik.Name = "cboRubrik"
        Me.cboRubrik.Size = New System.Drawing.Size(514, 26)
        Me.cboRubrik.TabIndex = 85
        Me.cboRubrik.TabStopButton = False
        '
        'lblSaveSW
        '
        Me.lblSaveSW.AutoSize = True
        Me.lblSaveSW.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveSW.Location = New System.Drawing.Point(8, 216)
        Me.lblSaveSW.Name = "lblSaveSW"
        Me.lblSaveSW.Size = New System.Drawing.Size(76, 19)
        Me.lblSaveSW.TabIndex = 84
        Me.lblSaveSW.Text = "Schlagwort"
        '
        'cboSchlagwort
        '
        Me.cboSchlagwort.AfterEditFindOldEntryInColNr = 0
        Me.cboSchlagwort.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSchlagwort.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboSchlagwort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSchlagwort.DropDownWidth = 300
        Me.cboSchlagwort.ErsterEintragLeer = True
        Me.cboSchlagwort.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboSchlagwort.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboSchlagwort.IntegralHeight = False
        Me.cboSchlagwort.Location = New System.Drawing.Point(152, 213)
        Me.cboSchlagwort.Margin = New System.Windows.Forms.Padding(0)
        Me.cboSchlagwort.Maske = galvolin.common.contracts.XPMasken.s010_Schlagwort
        Me.cboSchlagwort.Name = "cboSchlagwort"
        Me.cboSchlagwort.Size = New System.Drawing.Size(514, 26)
        Me.cboSchlagwort.TabIndex = 83
        Me.cboSchlagwort.Ziffernwahl = True
        '
        'lblSaveBemerk
        '
        Me.lblSaveBemerk.AutoSize = True
        Me.lblSaveBemerk.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveBemerk.Location = New System.Drawing.Point(7, 186)
        Me.lblSaveBemerk.Name = "lblSaveBemerk"
        Me.lblSaveBemerk.Size = New System.Drawing.Size(79, 19)
        Me.lblSaveBemerk.TabIndex = 82
        Me.lblSaveBemerk.Text = "Bemerkung"
        '
        'cboBemerkung
        '
        Me.cboBemerkung.AfterEditFindOldEntryInColNr = 0
        Me.cboBemerkung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboBemerkung.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboBemerkung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBemerkung.DropDownWidth = 300
        Me.cboBemerkung.FilterType = galvolin.ui.ComfoBoxFilterType.AnyColumnSubstring
        Me.cboBemerkung.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboBemerkung.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboBemerkung.IntegralHeight = False
        Me.cboBemerkung.Location = New System.Drawing.Point(152, 183)
        Me.cboBemerkung.Margin = New System.Windows.Forms.Padding(0)
        Me.cboBemerkung.Maske = galvolin.common.contracts.XPMasken.s011_SaveBemerk
        Me.cboBemerkung.Name = "cboBemerkung"
        Me.cboBemerkung.Size = New System.Drawing.Size(514, 26)
        Me.cboBemerkung.TabIndex = 81
        Me.cboBemerkung.TabStopButton = False
        '
        'lblSaveBet
        '
        Me.lblSaveBet.AutoSize = True
        Me.lblSaveBet.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveBet.Location = New System.Drawing.Point(7, 156)
        Me.lblSaveBet.Name = "lblSaveBet"
        Me.lblSaveBet.Size = New System.Drawing.Size(70, 19)
        Me.lblSaveBet.TabIndex = 77
        Me.lblSaveBet.Text = "Beteiligter"
        '
        'cboAbsenderEmpfaenger
        '
        Me.cboAbsenderEmpfaenger.Akte = Nothing
        Me.cboAbsenderEmpfaenger.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAbsenderEmpfaenger.BackColor = System.Drawing.SystemColors.Control
        Me.cboAbsenderEmpfaenger.DefaultEingangAusgangMode = galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
        Me.cboAbsenderEmpfaenger.DefaultEmpfaengerArt = (CType(-1, galvolin.bu.dms.EmpfaengerArt))
        Me.cboAbsenderEmpfaenger.DoNotCallDoEvents = False
        Me.cboAbsenderEmpfaenger.EingangAusgangModi = galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang Or galvolin.bu.dms.ui.AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
        Me.cboAbsenderEmpfaenger.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboAbsenderEmpfaenger.ItemHeight = 20
        Me.cboAbsenderEmpfaenger.ListIndex = -1
        Me.cboAbsenderEmpfaenger.Location = New System.Drawing.Point(152, 153)
        Me.cboAbsenderEmpfaenger.Margin = New System.Windows.Forms.Padding(0)
        Me.cboAbsenderEmpfaenger.Name = "cboAbsenderEmpfaenger"
        Me.cboAbsenderEmpfaenger.NODKSSupport = True
        Me.cboAbsenderEmpfaenger.SelectedEmpfaengerArt = (CType(-1, galvolin.bu.dms.EmpfaengerArt))
        Me.cboAbsenderEmpfaenger.Size = New System.Drawing.Size(514, 26)
        Me.cboAbsenderEmpfaenger.Style = galvolin.ui.XPCombo.enumComboStyle.Dropdown_Kombinationsfeld
        Me.cboAbsenderEmpfaenger.TabIndex = 76
        Me.cboAbsenderEmpfaenger.TheDKSKeyEx = "#;$;@"
        '
        'CtrlDKSVonAn1
        '
        Me.CtrlDKSVonAn1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CtrlDKSVonAn1.BackColor = System.Drawing.Color.Transparent
        Me.CtrlDKSVonAn1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CtrlDKSVonAn1.DKSDirectionLock = False
        Me.CtrlDKSVonAn1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CtrlDKSVonAn1.ItemHeight = 20
        Me.CtrlDKSVonAn1.Location = New System.Drawing.Point(152, 123)
        Me.CtrlDKSVonAn1.Margin = New System.Windows.Forms.Padding(0)
        Me.CtrlDKSVonAn1.Name = "CtrlDKSVonAn1"
        Me.CtrlDKSVonAn1.NOWegSupport = True
        Me.CtrlDKSVonAn1.Size = New System.Drawing.Size(514, 26)
        Me.CtrlDKSVonAn1.TabIndex = 75
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaenger = Nothing
        Me.CtrlDKSVonAn1.TheAbsenderEmpfaengerV2 = Nothing
        Me.CtrlDKSVonAn1.TheDKSKeyEx = "#;$;@"
        CDKSVonAnValue1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSVonAnValue1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSKuerzel1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSKuerzel1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSKuerzel1.TheValue = ""
        CDKSVonAnValue1.TheKuerzel = CDKSKuerzel1
        CDKSRichtung1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSRichtung1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSRichtung1.TheValue = galvolin.bu.dms.EingangAusgangModi.Unspezifisch
        CDKSVonAnValue1.TheRichtung = CDKSRichtung1
        CDKSVonAnValue1.TheValue = "#;$;@"
        CDKSWeg2.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg2.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg2.TheValue = galvolin.bu.dms.TEnumDKSWeg.NONE
        CDKSVonAnValue1.TheWeg = CDKSWeg2
        Me.CtrlDKSVonAn1.TheDKSValueObject = CDKSVonAnValue1
        '
        'lblSaveDK
        '
        Me.lblSaveDK.AutoSize = True
        Me.lblSaveDK.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveDK.Location = New System.Drawing.Point(7, 128)
        Me.lblSaveDK.Name = "lblSaveDK"
        Me.lblSaveDK.Size = New System.Drawing.Size(85, 19)
        Me.lblSaveDK.TabIndex = 74
        Me.lblSaveDK.Text = "Kennzeichen"
        '
        'lblAktenbezeichnung
        '
        Me.lblAktenbezeichnung.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAktenbezeichnung.Location = New System.Drawing.Point(299, 97)
        Me.lblAktenbezeichnung.Name = "lblAktenbezeichnung"
        Me.lblAktenbezeichnung.Size = New System.Drawing.Size(258, 19)
        Me.lblAktenbezeichnung.TabIndex = 73
        Me.lblAktenbezeichnung.Text = "AKTENBEZEICHNUNG"
        '
        'XpDatumN1
        '
        Me.XpDatumN1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.XpDatumN1.CalendarFont = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpDatumN1.Checked = False
        Me.XpDatumN1.CustomFormat = Nothing
        Me.XpDatumN1.DropDownOnSpaceDown = True
        Me.XpDatumN1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpDatumN1.Location = New System.Drawing.Point(563, 93)
        Me.XpDatumN1.MinDate = New Date(1950, 1, 1, 0, 0, 0, 0)
        Me.XpDatumN1.Name = "XpDatumN1"
        Me.XpDatumN1.Size = New System.Drawing.Size(103, 25)
        Me.XpDatumN1.TabIndex = 71
        Me.XpDatumN1.Value = New Date(0)
        '
        'lblSaveAkte
        '
        Me.lblSaveAkte.AutoSize = True
        Me.lblSaveAkte.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblSaveAkte.Location = New System.Drawing.Point(8, 97)
        Me.lblSaveAkte.Name = "lblSaveAkte"
        Me.lblSaveAkte.Size = New System.Drawing.Size(37, 19)
        Me.lblSaveAkte.TabIndex = 68
        Me.lblSaveAkte.Text = "Akte"
        '
        'AktenNr
        '
        Me.AktenNr.AbgelegtZulaessig = True
        Me.AktenNr.AktenNrVorschlag = galvolin.stm.ui.AktenNrVorschlagEnum.ZuletztEingegebeneAktenNummer
        Me.AktenNr.AutomatischWeiter = True
        Me.AktenNr.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.AktenNr.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AktenNr.Location = New System.Drawing.Point(152, 93)
        Me.AktenNr.Margin = New System.Windows.Forms.Padding(4)
        Me.AktenNr.MinimumSize = New System.Drawing.Size(81, 20)
        Me.AktenNr.Name = "AktenNr"
        Me.AktenNr.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.AktenNr.Size = New System.Drawing.Size(147, 30)
        Me.AktenNr.TabIndex = 5
        '
        'chkRASaveEAkte
        '
        Me.chkRASaveEAkte.Checked = False
        Me.chkRASaveEAkte.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRASaveEAkte.KeineShortcuts = False
        Me.chkRASaveEAkte.Location = New System.Drawing.Point(10, 0)
        Me.chkRASaveEAkte.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.chkRASaveEAkte.MinimumSize = New System.Drawing.Size(80, 25)
        Me.chkRASaveEAkte.Name = "chkRASaveEAkte"
        Me.chkRASaveEAkte.SaveWhat = Global.galvolin.tvp.SaveControls.RASaveCheckBox.RASaveWhat.EAkte
        Me.chkRASaveEAkte.Size = New System.Drawing.Size(108, 33)
        Me.chkRASaveEAkte.TabIndex = 0
        '
        'DdNummerAuswahl1
        '
        Me.DdNummerAuswahl1.BackColor = System.Drawing.Color.White
        Me.DdNummerAuswahl1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DdNummerAuswahl1.Location = New System.Drawing.Point(430, 4)
        Me.DdNummerAuswahl1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.DdNummerAuswahl1.Name = "DdNummerAuswahl1"
        Me.DdNummerAuswahl1.Size = New System.Drawing.Size(236, 25)
        Me.DdNummerAuswahl1.TabIndex = 105
        '
        'cboUnterordner
        '
        Me.cboUnterordner.Akte = ""
        Me.cboUnterordner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboUnterordner.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboUnterordner.ItemHeight = 20
        Me.cboUnterordner.Location = New System.Drawing.Point(152, 303)
        Me.cboUnterordner.Margin = New System.Windows.Forms.Padding(4)
        Me.cboUnterordner.MinimumSize = New System.Drawing.Size(60, 21)
        Me.cboUnterordner.Name = "cboUnterordner"
        Me.cboUnterordner.SelectedID = ""
        Me.cboUnterordner.Size = New System.Drawing.Size(514, 26)
        Me.cboUnterordner.TabIndex = 89
        '
        'txtSave
        '
        Me.txtSave.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSave.Location = New System.Drawing.Point(430, 36)
        Me.txtSave.Name = "txtSave"
        Me.txtSave.Size = New System.Drawing.Size(212, 25)
        Me.txtSave.TabIndex = 79
        '
        'XpComfo1
        '
        Me.XpComfo1.AfterEditFindOldEntryInColNr = 0
        Me.XpComfo1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpComfo1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.XpComfo1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XpComfo1.DropDownWidth = 300
        Me.XpComfo1.FilterType = galvolin.ui.ComfoBoxFilterType.AnyColumnSubstring
        Me.XpComfo1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpComfo1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpComfo1.IntegralHeight = False
        Me.XpComfo1.Location = New System.Drawing.Point(429, 35)
        Me.XpComfo1.Margin = New System.Windows.Forms.Padding(0)
        Me.XpComfo1.Maske = galvolin.common.contracts.XPMasken.s011_SaveBemerk
        Me.XpComfo1.Name = "XpComfo1"
        Me.XpComfo1.Size = New System.Drawing.Size(237, 26)
        Me.XpComfo1.TabIndex = 98
        Me.XpComfo1.TabStopButton = False
        Me.XpComfo1.Visible = False
        '
        'chkRASaveELO
        '
        Me.chkRASaveELO.Checked = False
        Me.chkRASaveELO.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRASaveELO.KeineShortcuts = False
        Me.chkRASaveELO.Location = New System.Drawing.Point(10, 30)
        Me.chkRASaveELO.Margin = New System.Windows.Forms.Padding(7, 12, 7, 12)
        Me.chkRASaveELO.MinimumSize = New System.Drawing.Size(80, 25)
        Me.chkRASaveELO.Name = "chkRASaveELO"
        Me.chkRASaveELO.SaveWhat = Global.galvolin.tvp.SaveControls.RASaveCheckBox.RASaveWhat.ELO
        Me.chkRASaveELO.Size = New System.Drawing.Size(94, 33)
        Me.chkRASaveELO.TabIndex = 2
        '
        'panZoom
        '
        Me.panZoom.BackColor = System.Drawing.Color.White
        Me.panZoom.Controls.Add(Me.panZoomA)
        Me.panZoom.Controls.Add(Me.lblZoomA)
        Me.panZoom.Controls.Add(Me.lblZoomO)
        Me.panZoom.Controls.Add(Me.panZoomO)
        Me.panZoom.Location = New System.Drawing.Point(9, 369)
        Me.panZoom.Name = "panZoom"
        Me.panZoom.Size = New System.Drawing.Size(315, 62)
        Me.panZoom.TabIndex = 25
        '
        'panZoomA
        '
        Me.panZoomA.BackColor = System.Drawing.Color.White
        Me.panZoomA.Controls.Add(Me.XpChkZoomA4)
        Me.panZoomA.Controls.Add(Me.XpChkZoomA2)
        Me.panZoomA.Controls.Add(Me.XpChkZoomA1)
        Me.panZoomA.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.panZoomA.Location = New System.Drawing.Point(103, 33)
        Me.panZoomA.Name = "panZoomA"
        Me.panZoomA.Size = New System.Drawing.Size(121, 28)
        Me.panZoomA.TabIndex = 33
        '
        'panZoomO
        '
        Me.panZoomO.BackColor = System.Drawing.Color.White
        Me.panZoomO.Controls.Add(Me.XpChkZoomO4)
        Me.panZoomO.Controls.Add(Me.XpChkZoomO2)
        Me.panZoomO.Controls.Add(Me.XpChkZoomO1)
        Me.panZoomO.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.panZoomO.Location = New System.Drawing.Point(104, 0)
        Me.panZoomO.Name = "panZoomO"
        Me.panZoomO.Size = New System.Drawing.Size(121, 28)
        Me.panZoomO.TabIndex = 32
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label5.Location = New System.Drawing.Point(669, 75)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(1, 472)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "Label5"
        '
        'lblSpeichern
        '
        Me.lblSpeichern.BackColor = System.Drawing.Color.White
        Me.lblSpeichern.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpeichern.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblSpeichern.Location = New System.Drawing.Point(685, 70)
        Me.lblSpeichern.Name = "lblSpeichern"
        Me.lblSpeichern.Size = New System.Drawing.Size(661, 17)
        Me.lblSpeichern.TabIndex = 80
        Me.lblSpeichern.Text = "Speichern"
        Me.lblSpeichern.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'panbeA
        '
        Me.panbeA.Controls.Add(Me.picLupe)
        Me.panbeA.Controls.Add(Me.picBEA)
        Me.panbeA.Controls.Add(Me.lblBEAan)
        Me.panbeA.Controls.Add(Me.cmbBEAan)
        Me.panbeA.Controls.Add(Me.cmbBEAvon)
        Me.panbeA.Controls.Add(Me.chkBEANew)
        Me.panbeA.Controls.Add(Me.lblBEAvon)
        Me.panbeA.Location = New System.Drawing.Point(15, 532)
        Me.panbeA.Name = "panbeA"
        Me.panbeA.Size = New System.Drawing.Size(301, 10)
        Me.panbeA.TabIndex = 87
        Me.panbeA.Visible = False
        '
        'lblBEAan
        '
        Me.lblBEAan.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBEAan.ForeColor = System.Drawing.Color.Black
        Me.lblBEAan.Location = New System.Drawing.Point(168, 15)
        Me.lblBEAan.Name = "lblBEAan"
        Me.lblBEAan.Size = New System.Drawing.Size(32, 17)
        Me.lblBEAan.TabIndex = 101
        Me.lblBEAan.Text = "an"
        Me.lblBEAan.Visible = False
        '
        'cmbBEAan
        '
        Me.cmbBEAan.DropDownWidth = 48
        Me.cmbBEAan.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBEAan.FormattingEnabled = True
        Me.cmbBEAan.Location = New System.Drawing.Point(168, 7)
        Me.cmbBEAan.Name = "cmbBEAan"
        Me.cmbBEAan.Size = New System.Drawing.Size(118, 25)
        Me.cmbBEAan.TabIndex = 57
        Me.cmbBEAan.Visible = False
        '
        'cmbBEAvon
        '
        Me.cmbBEAvon.DropDownWidth = 48
        Me.cmbBEAvon.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbBEAvon.FormattingEnabled = True
        Me.cmbBEAvon.Location = New System.Drawing.Point(133, 6)
        Me.cmbBEAvon.Name = "cmbBEAvon"
        Me.cmbBEAvon.Size = New System.Drawing.Size(118, 25)
        Me.cmbBEAvon.TabIndex = 58
        Me.cmbBEAvon.Visible = False
        '
        'lblBEAvon
        '
        Me.lblBEAvon.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBEAvon.ForeColor = System.Drawing.Color.Black
        Me.lblBEAvon.Location = New System.Drawing.Point(99, 9)
        Me.lblBEAvon.Name = "lblBEAvon"
        Me.lblBEAvon.Size = New System.Drawing.Size(40, 20)
        Me.lblBEAvon.TabIndex = 56
        Me.lblBEAvon.Text = "von"
        Me.lblBEAvon.Visible = False
        '
        'chkEVersand
        '
        Me.chkEVersand.BackColor = System.Drawing.Color.White
        Me.chkEVersand.BoxTextSpacing = 3
        Me.chkEVersand.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEVersand.Location = New System.Drawing.Point(16, 525)
        Me.chkEVersand.Name = "chkEVersand"
        Me.chkEVersand.Size = New System.Drawing.Size(265, 25)
        Me.chkEVersand.TabIndex = 88
        Me.chkEVersand.Text = "Abschrift E-Versand"
        Me.chkEVersand.UseVisualStyleBackColor = False
        '
        'btnWiedervorlagen
        '
        Me.btnWiedervorlagen.BackColor = System.Drawing.Color.White
        Me.btnWiedervorlagen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnWiedervorlagen.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnWiedervorlagen.Image = CType(resources.GetObject("btnWiedervorlagen.Image"), System.Drawing.Image)
        Me.btnWiedervorlagen.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnWiedervorlagen.Location = New System.Drawing.Point(1125, 522)
        Me.btnWiedervorlagen.Name = "btnWiedervorlagen"
        Me.btnWiedervorlagen.Size = New System.Drawing.Size(220, 25)
        Me.btnWiedervorlagen.TabIndex = 91
        Me.btnWiedervorlagen.Text = "Wiedervorlage"
        Me.btnWiedervorlagen.UseVisualStyleBackColor = False
        '
        'btnVerfuegung
        '
        Me.btnVerfuegung.BackColor = System.Drawing.Color.White
        Me.btnVerfuegung.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnVerfuegung.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnVerfuegung.Image = My.Resources.Resources.Verfuegung
        Me.btnVerfuegung.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnVerfuegung.Location = New System.Drawing.Point(687, 522)
        Me.btnVerfuegung.Name = "btnVerfuegung"
        Me.btnVerfuegung.Size = New System.Drawing.Size(220, 25)
        Me.btnVerfuegung.TabIndex = 89
        Me.btnVerfuegung.Text = "Verfügung"
        Me.btnVerfuegung.UseVisualStyleBackColor = False
        '
        'btnNotiz
        '
        Me.btnNotiz.BackColor = System.Drawing.Color.White
        Me.btnNotiz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnNotiz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnNotiz.Image = CType(resources.GetObject("btnNotiz.Image"), System.Drawing.Image)
        Me.btnNotiz.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnNotiz.Location = New System.Drawing.Point(906, 522)
        Me.btnNotiz.Name = "btnNotiz"
        Me.btnNotiz.Size = New System.Drawing.Size(220, 25)
        Me.btnNotiz.TabIndex = 90
        Me.btnNotiz.Text = "Notiz"
        Me.btnNotiz.UseVisualStyleBackColor = False
        '
        'frmDrucken2017
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1356, 594)
        Me.Controls.Add(Me.btnWiedervorlagen)
        Me.Controls.Add(Me.btnVerfuegung)
        Me.Controls.Add(Me.btnNotiz)
        Me.Controls.Add(Me.panSaveAll)
        Me.Controls.Add(Me.lblGrussformel)
        Me.Controls.Add(Me.lblKurzbrief)
        Me.Controls.Add(Me.cmbGrussformel)
        Me.Controls.Add(Me.cmbKurzbrief)
        Me.Controls.Add(Me.lblAnlagen)
        Me.Controls.Add(Me.picAddAttachment)
        Me.Controls.Add(Me.lblSpeichern)
        Me.Controls.Add(Me.btnRefreshPrinterList)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.panDrucker)
        Me.Controls.Add(Me.panZoom)
        Me.Controls.Add(Me.panLine)
        Me.Controls.Add(Me.panBereich)
        Me.Controls.Add(Me.panZustell)
        Me.Controls.Add(Me.panExemplar)
        Me.Controls.Add(Me.panSchema)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.panOriginal)
        Me.Controls.Add(Me.chkEVersand)
        Me.Controls.Add(Me.panbeA)
        Me.Controls.Add(Me.panAnlagen)
        Me.Controls.Add(Me.panMandant)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmDrucken2017"
        Me.Text = "SelvoLio Drucken"
        Me.XpToolBar1.ResumeLayout(False)
        Me.XpToolBar1.PerformLayout()
        Me.XpsAbschluss1.ResumeLayout(False)
        Me.XpsAbschluss1.PerformLayout()
        Me.panSchema.ResumeLayout(False)
        Me.panSchema.PerformLayout()
        Me.panExemplar.ResumeLayout(False)
        Me.panExemplar.PerformLayout()
        Me.panDrucker.ResumeLayout(False)
        Me.panDrucker.PerformLayout()
        Me.panMandant.ResumeLayout(False)
        Me.panMandant.PerformLayout()
        CType(Me.picSignatur, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panZustell.ResumeLayout(False)
        Me.panZustell.PerformLayout()
        Me.panBereich.ResumeLayout(False)
        Me.panBereich.PerformLayout()
        Me.panAnlagen.ResumeLayout(False)
        Me.panAnlagen.PerformLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panOriginal.ResumeLayout(False)
        Me.panOriginal.PerformLayout()
        Me.panLine.ResumeLayout(False)
        Me.panTitle.ResumeLayout(False)
        Me.panTitle.PerformLayout()
        CType(Me.picHilfe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picInfodesk, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picLupe, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBEA, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panSaveAll.ResumeLayout(False)
        Me.panSaveAll.PerformLayout()
        CType(Me.pbSofortnachricht, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picKalender, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSpeicherformat, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panZoom.ResumeLayout(False)
        Me.panZoom.PerformLayout()
        Me.panZoomA.ResumeLayout(False)
        Me.panZoomO.ResumeLayout(False)
        Me.panbeA.ResumeLayout(False)
        Me.panbeA.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
