Imports System.ComponentModel

Partial Class frmDrucken5
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDrucken5))
        Dim CDKSWeg1 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim CDKSWeg2 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim CDKSWeg3 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim CDKSWeg4 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim CDKSWeg5 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Dim CDKSVonAnValue1 As galvolin.bu.dms.Data.CDKSVonAnValue = New galvolin.bu.dms.Data.CDKSVonAnValue()
        Dim CDKSKuerzel1 As galvolin.bu.dms.Data.CDKSKuerzel = New galvolin.bu.dms.Data.CDKSKuerzel()
        Dim CDKSRichtung1 As galvolin.bu.dms.Data.CDKSRichtung = New galvolin.bu.dms.Data.CDKSRichtung()
        Dim CDKSWeg6 As galvolin.bu.dms.Data.CDKSWeg = New galvolin.bu.dms.Data.CDKSWeg()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.ToolStripEinstellungen = New System.Windows.Forms.ToolStripDropDownButton()
        Me.WordSchnittstelleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton()
        Me.DruckschemaLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DruckschemaUmbenennenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.panSchema = New System.Windows.Forms.Panel()
        Me.btnDruckschemaSpeichern = New galvolin.ui.XPButton()
        Me.btnDruckschemaNeu = New galvolin.ui.XPButton()
        Me.cmbDruckschema = New System.Windows.Forms.ComboBox()
        Me.lblPanSchema = New System.Windows.Forms.Label()
        Me.panExemplar = New System.Windows.Forms.Panel()
        Me.cmbAufdruckLAbschrift = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtAnzahlLAbschrift = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtAnzahlEntwurf = New System.Windows.Forms.TextBox()
        Me.cmbAufdruckAbschrift = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtAnzahlAbschriftFrei = New System.Windows.Forms.TextBox()
        Me.chkAufdruckAbschrift = New galvolin.ui.XPCheckButton()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAnzahlAbschrift = New System.Windows.Forms.TextBox()
        Me.chkAufdruckBeglaubigteAbschrift = New galvolin.ui.XPCheckButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtAnzahlBeglaubigteAbschrift = New System.Windows.Forms.TextBox()
        Me.chkAufdruckOriginal = New galvolin.ui.XPCheckButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtAnzahlOriginal = New System.Windows.Forms.TextBox()
        Me.lblPanEx = New System.Windows.Forms.Label()
        Me.panDrucker = New System.Windows.Forms.Panel()
        Me.XpCheckButton6 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton7 = New galvolin.ui.XPCheckButton()
        Me.cmbDruckerOriginal = New System.Windows.Forms.ComboBox()
        Me.chkLAbschriftDuplex = New galvolin.ui.XPCheckButton()
        Me.chkLAbschriftDuplexF = New galvolin.ui.XPCheckButton()
        Me.chkLAbschriftDuplexS1 = New galvolin.ui.XPCheckButton()
        Me.cmbSchachtFolgeLAbschrift = New System.Windows.Forms.ComboBox()
        Me.cmbSchachtS1LAbschrift = New System.Windows.Forms.ComboBox()
        Me.lblLAbschriftSchachtF = New System.Windows.Forms.Label()
        Me.lblLAbschriftSchachtS1 = New System.Windows.Forms.Label()
        Me.cmbDruckerLAbschrift = New System.Windows.Forms.ComboBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.chkAbschriftDuplex = New galvolin.ui.XPCheckButton()
        Me.chkAbschriftDuplexF = New galvolin.ui.XPCheckButton()
        Me.chkAbschriftDuplexS1 = New galvolin.ui.XPCheckButton()
        Me.cmbSchachtFolgeAbschrift = New System.Windows.Forms.ComboBox()
        Me.cmbSchachtS1Abschrift = New System.Windows.Forms.ComboBox()
        Me.lblAbschriftSchachtF = New System.Windows.Forms.Label()
        Me.lblAbschriftSchachtS1 = New System.Windows.Forms.Label()
        Me.cmbDruckerAbschrift = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.chkOriginalDuplex = New galvolin.ui.XPCheckButton()
        Me.chkOriginalDuplexF = New galvolin.ui.XPCheckButton()
        Me.chkOriginalDuplexS1 = New galvolin.ui.XPCheckButton()
        Me.cmbSchachtFolgeOriginal = New System.Windows.Forms.ComboBox()
        Me.cmbSchachtS1Original = New System.Windows.Forms.ComboBox()
        Me.lblOriginalSchachtF = New System.Windows.Forms.Label()
        Me.lblOriginalSchachtS1 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblPanDrucker = New System.Windows.Forms.Label()
        Me.chkSignetOriginal = New galvolin.ui.XPCheckButton()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.chkSignetAbschrift = New galvolin.ui.XPCheckButton()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.chkMarkLAbschrift = New galvolin.ui.XPCheckButton()
        Me.chkSignetLAbschrift = New galvolin.ui.XPCheckButton()
        Me.panMandant = New System.Windows.Forms.Panel()
        Me.chkEMailPDF = New galvolin.ui.XPCheckButton()
        Me.chkEMailText = New galvolin.ui.XPCheckButton()
        Me.lblPanMandant = New System.Windows.Forms.Label()
        Me.chkEMailKB = New galvolin.ui.XPCheckButton()
        Me.chkKBdruck = New galvolin.ui.XPCheckButton()
        Me.panZustell = New System.Windows.Forms.Panel()
        Me.XPComboAZ = New galvolin.ui.XPCombo()
        Me.optZA2 = New galvolin.ui.XPRadioButton()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.optZA1 = New galvolin.ui.XPRadioButton()
        Me.chkAutoZustell = New galvolin.ui.XPCheckButton()
        Me.chkEB = New galvolin.ui.XPCheckButton()
        Me.lblPanZustell = New System.Windows.Forms.Label()
        Me.panSave = New System.Windows.Forms.Panel()
        Me.chkSaveOrdner = New galvolin.ui.XPCheckButton()
        Me.chkSaveDruckdatei = New galvolin.ui.XPCheckButton()
        Me.chkSaveEAkte = New galvolin.ui.XPCheckButton()
        Me.chkDokumentSpeichern = New galvolin.ui.XPCheckButton()
        Me.lblPanSave = New System.Windows.Forms.Label()
        Me.panBereich = New System.Windows.Forms.Panel()
        Me.lblVon = New System.Windows.Forms.Label()
        Me.lblBis = New System.Windows.Forms.Label()
        Me.txtDruckbereichBis = New System.Windows.Forms.TextBox()
        Me.txtDruckbereichVon = New System.Windows.Forms.TextBox()
        Me.lblPanBereich = New System.Windows.Forms.Label()
        Me.panAnlagen = New System.Windows.Forms.Panel()
        Me.picAnlage = New System.Windows.Forms.PictureBox()
        Me.chkAnlagestempelBemerkung = New galvolin.ui.XPCheckButton()
        Me.chkAnlageGesammelt = New galvolin.ui.XPCheckButton()
        Me.radAnlageAbschrift = New galvolin.ui.XPRadioButton()
        Me.radAnlageOriginal = New galvolin.ui.XPRadioButton()
        Me.lblPanAnlagen = New System.Windows.Forms.Label()
        Me.panOriginal = New System.Windows.Forms.Panel()
        Me.chkBeA = New galvolin.ui.XPCheckButton()
        Me.chkEBrief = New galvolin.ui.XPCheckButton()
        Me.chkSignaturmappe = New galvolin.ui.XPCheckButton()
        Me.chkOperFax = New galvolin.ui.XPCheckButton()
        Me.chkFaxZusaetzlich = New galvolin.ui.XPCheckButton()
        Me.lblPanOrig = New System.Windows.Forms.Label()
        Me.panLine = New System.Windows.Forms.Panel()
        Me.panTitle = New System.Windows.Forms.Panel()
        Me.picCancel = New System.Windows.Forms.PictureBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.picTitle = New System.Windows.Forms.PictureBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.CmbDKSWeg5 = New galvolin.bu.dms.ui.cmbDKSWeg()
        Me.CmbDKSWeg4 = New galvolin.bu.dms.ui.cmbDKSWeg()
        Me.CmbDKSWeg3 = New galvolin.bu.dms.ui.cmbDKSWeg()
        Me.lblWeb = New System.Windows.Forms.Label()
        Me.XPchkWebakte2 = New galvolin.ui.XPCheckButton()
        Me.lblPosteingang = New System.Windows.Forms.Label()
        Me.chkPosteingang = New galvolin.ui.XPCheckButton()
        Me.lblDatum = New System.Windows.Forms.Label()
        Me.lblOrderDateiname = New System.Windows.Forms.Label()
        Me.lblDruckdateinummer = New System.Windows.Forms.Label()
        Me.picEndfass = New System.Windows.Forms.PictureBox()
        Me.lblSpeicherformat = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.XPchkEakte = New galvolin.ui.XPCheckButton()
        Me.CmbDKSWeg2 = New galvolin.bu.dms.ui.cmbDKSWeg()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.XpComfo1 = New galvolin.ui.XPComfo()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.CmbDKSWeg1 = New galvolin.bu.dms.ui.cmbDKSWeg()
        Me.lblVersandweg = New System.Windows.Forms.Label()
        Me.lblUnterordner = New System.Windows.Forms.Label()
        Me.cboRubrik = New galvolin.ui.XPComfo()
        Me.cboSchlagwort = New galvolin.ui.XPComfo()
        Me.cboBemerkung = New galvolin.ui.XPComfo()
        Me.lblRubrik = New System.Windows.Forms.Label()
        Me.lblSchlagwort = New System.Windows.Forms.Label()
        Me.lblBemerkung = New System.Windows.Forms.Label()
        Me.lblEmpfänger = New System.Windows.Forms.Label()
        Me.CtrlDKSVonAn1 = New galvolin.bu.dms.ui.ctrlDKSVonAn()
        Me.lblDK = New System.Windows.Forms.Label()
        Me.lblAktennummer = New System.Windows.Forms.Label()
        Me.AktenNr = New galvolin.stm.ui.XPAktenNr()
        Me.XPchkDDspeichern = New galvolin.ui.XPCheckButton()
        Me.XPchkVerzeichnis = New galvolin.ui.XPCheckButton()
        Me.XpComfo2 = New galvolin.ui.XPComfo()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.XpCheckButton1 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton2 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton3 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton4 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton5 = New galvolin.ui.XPCheckButton()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpToolBar1.SuspendLayout()
        Me.panSchema.SuspendLayout()
        Me.panExemplar.SuspendLayout()
        Me.panDrucker.SuspendLayout()
        Me.panMandant.SuspendLayout()
        Me.panZustell.SuspendLayout()
        Me.panSave.SuspendLayout()
        Me.panBereich.SuspendLayout()
        Me.panAnlagen.SuspendLayout()
        CType(Me.picAnlage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panOriginal.SuspendLayout()
        Me.panLine.SuspendLayout()
        Me.panTitle.SuspendLayout()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picEndfass, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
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
        Me.XpToolBar1.ImageScalingSize = New System.Drawing.Size(26, 26)
        Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripEinstellungen, Me.ToolStripDropDownButton1})
        Me.XpToolBar1.Location = New System.Drawing.Point(1, 34)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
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
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DruckschemaLöschenToolStripMenuItem, Me.DruckschemaUmbenennenToolStripMenuItem})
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
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Location = New System.Drawing.Point(-293, 846)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(942, 35)
        Me.XpsAbschluss1.TabIndex = 6
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'panSchema
        '
        Me.panSchema.BackColor = System.Drawing.Color.White
        Me.panSchema.Controls.Add(Me.btnDruckschemaSpeichern)
        Me.panSchema.Controls.Add(Me.btnDruckschemaNeu)
        Me.panSchema.Controls.Add(Me.cmbDruckschema)
        Me.panSchema.Controls.Add(Me.lblPanSchema)
        Me.panSchema.Location = New System.Drawing.Point(5, 61)
        Me.panSchema.Name = "panSchema"
        Me.panSchema.Size = New System.Drawing.Size(333, 46)
        Me.panSchema.TabIndex = 9
        '
        'btnDruckschemaSpeichern
        '
        Me.btnDruckschemaSpeichern.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDruckschemaSpeichern.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnDruckschemaSpeichern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDruckschemaSpeichern.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnDruckschemaSpeichern.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnDruckschemaSpeichern.Location = New System.Drawing.Point(283, 19)
        Me.btnDruckschemaSpeichern.Name = "btnDruckschemaSpeichern"
        Me.btnDruckschemaSpeichern.Size = New System.Drawing.Size(25, 25)
        Me.btnDruckschemaSpeichern.StandardButtonMitText = False
        Me.btnDruckschemaSpeichern.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Diskette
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
        Me.btnDruckschemaNeu.Location = New System.Drawing.Point(228, 19)
        Me.btnDruckschemaNeu.Name = "btnDruckschemaNeu"
        Me.btnDruckschemaNeu.Size = New System.Drawing.Size(56, 25)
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
        Me.cmbDruckschema.Location = New System.Drawing.Point(7, 19)
        Me.cmbDruckschema.Name = "cmbDruckschema"
        Me.cmbDruckschema.Size = New System.Drawing.Size(222, 25)
        Me.cmbDruckschema.TabIndex = 3
        '
        'lblPanSchema
        '
        Me.lblPanSchema.AutoSize = True
        Me.lblPanSchema.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanSchema.Location = New System.Drawing.Point(5, 0)
        Me.lblPanSchema.Name = "lblPanSchema"
        Me.lblPanSchema.Size = New System.Drawing.Size(90, 17)
        Me.lblPanSchema.TabIndex = 0
        Me.lblPanSchema.Text = "Druckschema"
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
        Me.panExemplar.Location = New System.Drawing.Point(5, 112)
        Me.panExemplar.Name = "panExemplar"
        Me.panExemplar.Size = New System.Drawing.Size(333, 201)
        Me.panExemplar.TabIndex = 10
        '
        'cmbAufdruckLAbschrift
        '
        Me.cmbAufdruckLAbschrift.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAufdruckLAbschrift.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAufdruckLAbschrift.DropDownWidth = 47
        Me.cmbAufdruckLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbAufdruckLAbschrift.FormattingEnabled = True
        Me.cmbAufdruckLAbschrift.Location = New System.Drawing.Point(80, 171)
        Me.cmbAufdruckLAbschrift.Name = "cmbAufdruckLAbschrift"
        Me.cmbAufdruckLAbschrift.Size = New System.Drawing.Size(228, 25)
        Me.cmbAufdruckLAbschrift.TabIndex = 23
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(50, 175)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(26, 19)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "LA"
        '
        'txtAnzahlLAbschrift
        '
        Me.txtAnzahlLAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlLAbschrift.Location = New System.Drawing.Point(7, 171)
        Me.txtAnzahlLAbschrift.Name = "txtAnzahlLAbschrift"
        Me.txtAnzahlLAbschrift.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlLAbschrift.TabIndex = 21
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(80, 145)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 19)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Entwurf"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(50, 145)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 19)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "E"
        '
        'txtAnzahlEntwurf
        '
        Me.txtAnzahlEntwurf.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlEntwurf.Location = New System.Drawing.Point(7, 141)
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
        Me.chkAufdruckAbschrift.Size = New System.Drawing.Size(116, 25)
        Me.chkAufdruckAbschrift.TabIndex = 11
        Me.chkAufdruckAbschrift.Text = " ""Abs&chrift"""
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
        Me.chkAufdruckBeglaubigteAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAufdruckBeglaubigteAbschrift.Location = New System.Drawing.Point(80, 52)
        Me.chkAufdruckBeglaubigteAbschrift.Name = "chkAufdruckBeglaubigteAbschrift"
        Me.chkAufdruckBeglaubigteAbschrift.Size = New System.Drawing.Size(185, 23)
        Me.chkAufdruckBeglaubigteAbschrift.TabIndex = 8
        Me.chkAufdruckBeglaubigteAbschrift.Text = " ""&Beglaubigte Abschrift"""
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
        Me.chkAufdruckOriginal.AutoSize = True
        Me.chkAufdruckOriginal.BoxTextSpacing = 3
        Me.chkAufdruckOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAufdruckOriginal.Location = New System.Drawing.Point(80, 22)
        Me.chkAufdruckOriginal.Name = "chkAufdruckOriginal"
        Me.chkAufdruckOriginal.Size = New System.Drawing.Size(110, 25)
        Me.chkAufdruckOriginal.TabIndex = 5
        Me.chkAufdruckOriginal.Text = " ""&Original"""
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
        Me.lblPanEx.Size = New System.Drawing.Size(178, 17)
        Me.lblPanEx.TabIndex = 0
        Me.lblPanEx.Text = "Druckexemplare / Aufdruck"
        '
        'panDrucker
        '
        Me.panDrucker.BackColor = System.Drawing.Color.White
        Me.panDrucker.Controls.Add(Me.XpCheckButton6)
        Me.panDrucker.Controls.Add(Me.XpCheckButton7)
        Me.panDrucker.Controls.Add(Me.cmbDruckerOriginal)
        Me.panDrucker.Controls.Add(Me.chkLAbschriftDuplex)
        Me.panDrucker.Controls.Add(Me.chkLAbschriftDuplexF)
        Me.panDrucker.Controls.Add(Me.chkLAbschriftDuplexS1)
        Me.panDrucker.Controls.Add(Me.cmbSchachtFolgeLAbschrift)
        Me.panDrucker.Controls.Add(Me.cmbSchachtS1LAbschrift)
        Me.panDrucker.Controls.Add(Me.lblLAbschriftSchachtF)
        Me.panDrucker.Controls.Add(Me.lblLAbschriftSchachtS1)
        Me.panDrucker.Controls.Add(Me.cmbDruckerLAbschrift)
        Me.panDrucker.Controls.Add(Me.Label26)
        Me.panDrucker.Controls.Add(Me.chkAbschriftDuplex)
        Me.panDrucker.Controls.Add(Me.chkAbschriftDuplexF)
        Me.panDrucker.Controls.Add(Me.chkAbschriftDuplexS1)
        Me.panDrucker.Controls.Add(Me.cmbSchachtFolgeAbschrift)
        Me.panDrucker.Controls.Add(Me.cmbSchachtS1Abschrift)
        Me.panDrucker.Controls.Add(Me.lblAbschriftSchachtF)
        Me.panDrucker.Controls.Add(Me.lblAbschriftSchachtS1)
        Me.panDrucker.Controls.Add(Me.cmbDruckerAbschrift)
        Me.panDrucker.Controls.Add(Me.Label17)
        Me.panDrucker.Controls.Add(Me.Label18)
        Me.panDrucker.Controls.Add(Me.chkOriginalDuplex)
        Me.panDrucker.Controls.Add(Me.chkOriginalDuplexF)
        Me.panDrucker.Controls.Add(Me.chkOriginalDuplexS1)
        Me.panDrucker.Controls.Add(Me.cmbSchachtFolgeOriginal)
        Me.panDrucker.Controls.Add(Me.cmbSchachtS1Original)
        Me.panDrucker.Controls.Add(Me.lblOriginalSchachtF)
        Me.panDrucker.Controls.Add(Me.lblOriginalSchachtS1)
        Me.panDrucker.Controls.Add(Me.Label11)
        Me.panDrucker.Controls.Add(Me.Label10)
        Me.panDrucker.Controls.Add(Me.lblPanDrucker)
        Me.panDrucker.Controls.Add(Me.chkSignetOriginal)
        Me.panDrucker.Controls.Add(Me.Label14)
        Me.panDrucker.Controls.Add(Me.chkSignetAbschrift)
        Me.panDrucker.Controls.Add(Me.Label15)
        Me.panDrucker.Controls.Add(Me.Label16)
        Me.panDrucker.Controls.Add(Me.Label25)
        Me.panDrucker.Controls.Add(Me.chkMarkLAbschrift)
        Me.panDrucker.Controls.Add(Me.chkSignetLAbschrift)
        Me.panDrucker.Location = New System.Drawing.Point(344, 60)
        Me.panDrucker.Name = "panDrucker"
        Me.panDrucker.Size = New System.Drawing.Size(328, 351)
        Me.panDrucker.TabIndex = 11
        '
        'XpCheckButton6
        '
        Me.XpCheckButton6.BoxTextSpacing = 3
        Me.XpCheckButton6.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.XpCheckButton6.Location = New System.Drawing.Point(9, 41)
        Me.XpCheckButton6.Name = "XpCheckButton6"
        Me.XpCheckButton6.Size = New System.Drawing.Size(117, 16)
        Me.XpCheckButton6.TabIndex = 70
        Me.XpCheckButton6.Text = " Fax statt Druck"
        Me.XpCheckButton6.UseVisualStyleBackColor = True
        '
        'XpCheckButton7
        '
        Me.XpCheckButton7.BoxTextSpacing = 3
        Me.XpCheckButton7.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.XpCheckButton7.Location = New System.Drawing.Point(127, 41)
        Me.XpCheckButton7.Name = "XpCheckButton7"
        Me.XpCheckButton7.Size = New System.Drawing.Size(115, 16)
        Me.XpCheckButton7.TabIndex = 71
        Me.XpCheckButton7.Text = "Fax zusätzlich"
        Me.XpCheckButton7.UseVisualStyleBackColor = True
        '
        'cmbDruckerOriginal
        '
        Me.cmbDruckerOriginal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerOriginal.DropDownWidth = 45
        Me.cmbDruckerOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckerOriginal.FormattingEnabled = True
        Me.cmbDruckerOriginal.Location = New System.Drawing.Point(9, 59)
        Me.cmbDruckerOriginal.Name = "cmbDruckerOriginal"
        Me.cmbDruckerOriginal.Size = New System.Drawing.Size(255, 26)
        Me.cmbDruckerOriginal.TabIndex = 43
        '
        'chkLAbschriftDuplex
        '
        Me.chkLAbschriftDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplex.Location = New System.Drawing.Point(286, 268)
        Me.chkLAbschriftDuplex.Name = "chkLAbschriftDuplex"
        Me.chkLAbschriftDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkLAbschriftDuplex.TabIndex = 63
        Me.chkLAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplexF
        '
        Me.chkLAbschriftDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplexF.Location = New System.Drawing.Point(286, 323)
        Me.chkLAbschriftDuplexF.Name = "chkLAbschriftDuplexF"
        Me.chkLAbschriftDuplexF.Size = New System.Drawing.Size(17, 25)
        Me.chkLAbschriftDuplexF.TabIndex = 69
        Me.chkLAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplexS1
        '
        Me.chkLAbschriftDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplexS1.Location = New System.Drawing.Point(286, 296)
        Me.chkLAbschriftDuplexS1.Name = "chkLAbschriftDuplexS1"
        Me.chkLAbschriftDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkLAbschriftDuplexS1.TabIndex = 66
        Me.chkLAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeLAbschrift
        '
        Me.cmbSchachtFolgeLAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtFolgeLAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeLAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtFolgeLAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeLAbschrift.Location = New System.Drawing.Point(89, 323)
        Me.cmbSchachtFolgeLAbschrift.Name = "cmbSchachtFolgeLAbschrift"
        Me.cmbSchachtFolgeLAbschrift.Size = New System.Drawing.Size(175, 26)
        Me.cmbSchachtFolgeLAbschrift.TabIndex = 68
        '
        'cmbSchachtS1LAbschrift
        '
        Me.cmbSchachtS1LAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtS1LAbschrift.DropDownWidth = 48
        Me.cmbSchachtS1LAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtS1LAbschrift.FormattingEnabled = True
        Me.cmbSchachtS1LAbschrift.Location = New System.Drawing.Point(89, 295)
        Me.cmbSchachtS1LAbschrift.Name = "cmbSchachtS1LAbschrift"
        Me.cmbSchachtS1LAbschrift.Size = New System.Drawing.Size(175, 26)
        Me.cmbSchachtS1LAbschrift.TabIndex = 65
        '
        'lblLAbschriftSchachtF
        '
        Me.lblLAbschriftSchachtF.AutoSize = True
        Me.lblLAbschriftSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblLAbschriftSchachtF.Location = New System.Drawing.Point(5, 326)
        Me.lblLAbschriftSchachtF.Name = "lblLAbschriftSchachtF"
        Me.lblLAbschriftSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblLAbschriftSchachtF.TabIndex = 67
        Me.lblLAbschriftSchachtF.Text = "Fo&lgeseiten"
        '
        'lblLAbschriftSchachtS1
        '
        Me.lblLAbschriftSchachtS1.AutoSize = True
        Me.lblLAbschriftSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblLAbschriftSchachtS1.Location = New System.Drawing.Point(5, 298)
        Me.lblLAbschriftSchachtS1.Name = "lblLAbschriftSchachtS1"
        Me.lblLAbschriftSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblLAbschriftSchachtS1.TabIndex = 64
        Me.lblLAbschriftSchachtS1.Text = "1. Sei&te"
        '
        'cmbDruckerLAbschrift
        '
        Me.cmbDruckerLAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerLAbschrift.DropDownWidth = 48
        Me.cmbDruckerLAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckerLAbschrift.FormattingEnabled = True
        Me.cmbDruckerLAbschrift.Location = New System.Drawing.Point(9, 267)
        Me.cmbDruckerLAbschrift.Name = "cmbDruckerLAbschrift"
        Me.cmbDruckerLAbschrift.Size = New System.Drawing.Size(255, 26)
        Me.cmbDruckerLAbschrift.TabIndex = 62
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(5, 246)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(26, 19)
        Me.Label26.TabIndex = 67
        Me.Label26.Text = "LA"
        '
        'chkAbschriftDuplex
        '
        Me.chkAbschriftDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplex.Location = New System.Drawing.Point(286, 164)
        Me.chkAbschriftDuplex.Name = "chkAbschriftDuplex"
        Me.chkAbschriftDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplex.TabIndex = 53
        Me.chkAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkAbschriftDuplexF
        '
        Me.chkAbschriftDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplexF.Location = New System.Drawing.Point(286, 220)
        Me.chkAbschriftDuplexF.Name = "chkAbschriftDuplexF"
        Me.chkAbschriftDuplexF.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplexF.TabIndex = 59
        Me.chkAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkAbschriftDuplexS1
        '
        Me.chkAbschriftDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplexS1.Location = New System.Drawing.Point(286, 192)
        Me.chkAbschriftDuplexS1.Name = "chkAbschriftDuplexS1"
        Me.chkAbschriftDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplexS1.TabIndex = 56
        Me.chkAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeAbschrift
        '
        Me.cmbSchachtFolgeAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtFolgeAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtFolgeAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeAbschrift.Location = New System.Drawing.Point(89, 219)
        Me.cmbSchachtFolgeAbschrift.Name = "cmbSchachtFolgeAbschrift"
        Me.cmbSchachtFolgeAbschrift.Size = New System.Drawing.Size(175, 26)
        Me.cmbSchachtFolgeAbschrift.TabIndex = 58
        '
        'cmbSchachtS1Abschrift
        '
        Me.cmbSchachtS1Abschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtS1Abschrift.DropDownWidth = 48
        Me.cmbSchachtS1Abschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtS1Abschrift.FormattingEnabled = True
        Me.cmbSchachtS1Abschrift.Location = New System.Drawing.Point(89, 191)
        Me.cmbSchachtS1Abschrift.Name = "cmbSchachtS1Abschrift"
        Me.cmbSchachtS1Abschrift.Size = New System.Drawing.Size(175, 26)
        Me.cmbSchachtS1Abschrift.TabIndex = 55
        '
        'lblAbschriftSchachtF
        '
        Me.lblAbschriftSchachtF.AutoSize = True
        Me.lblAbschriftSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAbschriftSchachtF.Location = New System.Drawing.Point(5, 222)
        Me.lblAbschriftSchachtF.Name = "lblAbschriftSchachtF"
        Me.lblAbschriftSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblAbschriftSchachtF.TabIndex = 57
        Me.lblAbschriftSchachtF.Text = "F&olgeseiten"
        '
        'lblAbschriftSchachtS1
        '
        Me.lblAbschriftSchachtS1.AutoSize = True
        Me.lblAbschriftSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAbschriftSchachtS1.Location = New System.Drawing.Point(5, 194)
        Me.lblAbschriftSchachtS1.Name = "lblAbschriftSchachtS1"
        Me.lblAbschriftSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblAbschriftSchachtS1.TabIndex = 54
        Me.lblAbschriftSchachtS1.Text = "1. S&eite"
        '
        'cmbDruckerAbschrift
        '
        Me.cmbDruckerAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerAbschrift.DropDownWidth = 48
        Me.cmbDruckerAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckerAbschrift.FormattingEnabled = True
        Me.cmbDruckerAbschrift.Location = New System.Drawing.Point(9, 163)
        Me.cmbDruckerAbschrift.Name = "cmbDruckerAbschrift"
        Me.cmbDruckerAbschrift.Size = New System.Drawing.Size(255, 26)
        Me.cmbDruckerAbschrift.TabIndex = 52
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label17.Location = New System.Drawing.Point(104, 143)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(56, 19)
        Me.Label17.TabIndex = 57
        Me.Label17.Text = "Entwurf"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(91, 143)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(16, 19)
        Me.Label18.TabIndex = 56
        Me.Label18.Text = "E"
        '
        'chkOriginalDuplex
        '
        Me.chkOriginalDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplex.Location = New System.Drawing.Point(286, 60)
        Me.chkOriginalDuplex.Name = "chkOriginalDuplex"
        Me.chkOriginalDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplex.TabIndex = 44
        Me.chkOriginalDuplex.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplexF
        '
        Me.chkOriginalDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplexF.Location = New System.Drawing.Point(286, 116)
        Me.chkOriginalDuplexF.Name = "chkOriginalDuplexF"
        Me.chkOriginalDuplexF.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplexF.TabIndex = 50
        Me.chkOriginalDuplexF.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplexS1
        '
        Me.chkOriginalDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplexS1.Location = New System.Drawing.Point(286, 88)
        Me.chkOriginalDuplexS1.Name = "chkOriginalDuplexS1"
        Me.chkOriginalDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplexS1.TabIndex = 47
        Me.chkOriginalDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeOriginal
        '
        Me.cmbSchachtFolgeOriginal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtFolgeOriginal.DropDownWidth = 45
        Me.cmbSchachtFolgeOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtFolgeOriginal.FormattingEnabled = True
        Me.cmbSchachtFolgeOriginal.Location = New System.Drawing.Point(89, 115)
        Me.cmbSchachtFolgeOriginal.Name = "cmbSchachtFolgeOriginal"
        Me.cmbSchachtFolgeOriginal.Size = New System.Drawing.Size(175, 26)
        Me.cmbSchachtFolgeOriginal.TabIndex = 49
        '
        'cmbSchachtS1Original
        '
        Me.cmbSchachtS1Original.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbSchachtS1Original.DropDownWidth = 45
        Me.cmbSchachtS1Original.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbSchachtS1Original.FormattingEnabled = True
        Me.cmbSchachtS1Original.Location = New System.Drawing.Point(89, 87)
        Me.cmbSchachtS1Original.Name = "cmbSchachtS1Original"
        Me.cmbSchachtS1Original.Size = New System.Drawing.Size(175, 26)
        Me.cmbSchachtS1Original.TabIndex = 46
        '
        'lblOriginalSchachtF
        '
        Me.lblOriginalSchachtF.AutoSize = True
        Me.lblOriginalSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblOriginalSchachtF.Location = New System.Drawing.Point(5, 119)
        Me.lblOriginalSchachtF.Name = "lblOriginalSchachtF"
        Me.lblOriginalSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblOriginalSchachtF.TabIndex = 48
        Me.lblOriginalSchachtF.Text = "&Folgeseiten"
        '
        'lblOriginalSchachtS1
        '
        Me.lblOriginalSchachtS1.AutoSize = True
        Me.lblOriginalSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblOriginalSchachtS1.Location = New System.Drawing.Point(5, 91)
        Me.lblOriginalSchachtS1.Name = "lblOriginalSchachtS1"
        Me.lblOriginalSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblOriginalSchachtS1.TabIndex = 45
        Me.lblOriginalSchachtS1.Text = "&1. Seite"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label11.Location = New System.Drawing.Point(23, 21)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(57, 19)
        Me.Label11.TabIndex = 41
        Me.Label11.Text = "Original"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(4, 21)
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
        Me.lblPanDrucker.Size = New System.Drawing.Size(218, 17)
        Me.lblPanDrucker.TabIndex = 0
        Me.lblPanDrucker.Text = "Drucker und Druckkombinationen"
        '
        'chkSignetOriginal
        '
        Me.chkSignetOriginal.BoxTextSpacing = 3
        Me.chkSignetOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetOriginal.Location = New System.Drawing.Point(160, 19)
        Me.chkSignetOriginal.Name = "chkSignetOriginal"
        Me.chkSignetOriginal.Size = New System.Drawing.Size(73, 25)
        Me.chkSignetOriginal.TabIndex = 42
        Me.chkSignetOriginal.Text = " &Signet"
        Me.chkSignetOriginal.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label14.Location = New System.Drawing.Point(267, 21)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(51, 19)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "Duplex"
        '
        'chkSignetAbschrift
        '
        Me.chkSignetAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetAbschrift.Location = New System.Drawing.Point(160, 145)
        Me.chkSignetAbschrift.Name = "chkSignetAbschrift"
        Me.chkSignetAbschrift.Size = New System.Drawing.Size(80, 16)
        Me.chkSignetAbschrift.TabIndex = 51
        Me.chkSignetAbschrift.Text = " Si&gnet"
        Me.chkSignetAbschrift.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label15.Location = New System.Drawing.Point(19, 143)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(80, 19)
        Me.Label15.TabIndex = 55
        Me.Label15.Text = "Abschriften /"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(5, 143)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(19, 19)
        Me.Label16.TabIndex = 54
        Me.Label16.Text = "A"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.BackColor = System.Drawing.Color.Transparent
        Me.Label25.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label25.Location = New System.Drawing.Point(27, 246)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(104, 19)
        Me.Label25.TabIndex = 68
        Me.Label25.Text = "Letzte Abschrift"
        '
        'chkMarkLAbschrift
        '
        Me.chkMarkLAbschrift.BackColor = System.Drawing.Color.Transparent
        Me.chkMarkLAbschrift.BoxTextSpacing = 3
        Me.chkMarkLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkMarkLAbschrift.Location = New System.Drawing.Point(227, 245)
        Me.chkMarkLAbschrift.Name = "chkMarkLAbschrift"
        Me.chkMarkLAbschrift.Size = New System.Drawing.Size(99, 25)
        Me.chkMarkLAbschrift.TabIndex = 61
        Me.chkMarkLAbschrift.Text = " &Markierung"
        Me.chkMarkLAbschrift.UseVisualStyleBackColor = False
        '
        'chkSignetLAbschrift
        '
        Me.chkSignetLAbschrift.BackColor = System.Drawing.Color.Transparent
        Me.chkSignetLAbschrift.BoxTextSpacing = 3
        Me.chkSignetLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetLAbschrift.Location = New System.Drawing.Point(160, 245)
        Me.chkSignetLAbschrift.Name = "chkSignetLAbschrift"
        Me.chkSignetLAbschrift.Size = New System.Drawing.Size(71, 25)
        Me.chkSignetLAbschrift.TabIndex = 60
        Me.chkSignetLAbschrift.Text = " Sig&net"
        Me.chkSignetLAbschrift.UseVisualStyleBackColor = False
        '
        'panMandant
        '
        Me.panMandant.Controls.Add(Me.chkEMailPDF)
        Me.panMandant.Controls.Add(Me.chkEMailText)
        Me.panMandant.Controls.Add(Me.lblPanMandant)
        Me.panMandant.Controls.Add(Me.chkEMailKB)
        Me.panMandant.Controls.Add(Me.chkKBdruck)
        Me.panMandant.Location = New System.Drawing.Point(5, 394)
        Me.panMandant.Name = "panMandant"
        Me.panMandant.Size = New System.Drawing.Size(333, 78)
        Me.panMandant.TabIndex = 12
        '
        'chkEMailPDF
        '
        Me.chkEMailPDF.AutoSize = True
        Me.chkEMailPDF.BackColor = System.Drawing.Color.Transparent
        Me.chkEMailPDF.BoxTextSpacing = 3
        Me.chkEMailPDF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEMailPDF.Location = New System.Drawing.Point(163, 22)
        Me.chkEMailPDF.Name = "chkEMailPDF"
        Me.chkEMailPDF.Size = New System.Drawing.Size(116, 25)
        Me.chkEMailPDF.TabIndex = 30
        Me.chkEMailPDF.Text = "E-Mail PDF"
        Me.chkEMailPDF.UseVisualStyleBackColor = False
        '
        'chkEMailText
        '
        Me.chkEMailText.AutoSize = True
        Me.chkEMailText.BackColor = System.Drawing.Color.Transparent
        Me.chkEMailText.BoxTextSpacing = 3
        Me.chkEMailText.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEMailText.Location = New System.Drawing.Point(7, 22)
        Me.chkEMailText.Name = "chkEMailText"
        Me.chkEMailText.Size = New System.Drawing.Size(115, 25)
        Me.chkEMailText.TabIndex = 29
        Me.chkEMailText.Text = "E-Mail Text"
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
        'chkEMailKB
        '
        Me.chkEMailKB.BackColor = System.Drawing.Color.Transparent
        Me.chkEMailKB.BoxTextSpacing = 3
        Me.chkEMailKB.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkEMailKB.Location = New System.Drawing.Point(7, 43)
        Me.chkEMailKB.Name = "chkEMailKB"
        Me.chkEMailKB.Size = New System.Drawing.Size(145, 28)
        Me.chkEMailKB.TabIndex = 31
        Me.chkEMailKB.Text = "E-Mail Kurzbrief"
        Me.chkEMailKB.UseVisualStyleBackColor = False
        '
        'chkKBdruck
        '
        Me.chkKBdruck.BackColor = System.Drawing.Color.Transparent
        Me.chkKBdruck.BoxTextSpacing = 3
        Me.chkKBdruck.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkKBdruck.Location = New System.Drawing.Point(163, 43)
        Me.chkKBdruck.Name = "chkKBdruck"
        Me.chkKBdruck.Size = New System.Drawing.Size(142, 28)
        Me.chkKBdruck.TabIndex = 32
        Me.chkKBdruck.Text = "Druck Kurzbrief"
        Me.chkKBdruck.UseVisualStyleBackColor = False
        '
        'panZustell
        '
        Me.panZustell.Controls.Add(Me.XPComboAZ)
        Me.panZustell.Controls.Add(Me.optZA2)
        Me.panZustell.Controls.Add(Me.TextBox1)
        Me.panZustell.Controls.Add(Me.optZA1)
        Me.panZustell.Controls.Add(Me.chkAutoZustell)
        Me.panZustell.Controls.Add(Me.chkEB)
        Me.panZustell.Controls.Add(Me.lblPanZustell)
        Me.panZustell.Location = New System.Drawing.Point(344, 412)
        Me.panZustell.Name = "panZustell"
        Me.panZustell.Size = New System.Drawing.Size(327, 67)
        Me.panZustell.TabIndex = 13
        '
        'XPComboAZ
        '
        Me.XPComboAZ.Appearance = galvolin.ui.XPCombo.enumComboAppearance.Appearance_2D
        Me.XPComboAZ.BackColor = System.Drawing.Color.White
        Me.XPComboAZ.Location = New System.Drawing.Point(7, 39)
        Me.XPComboAZ.MultiSelect = True
        Me.XPComboAZ.Name = "XPComboAZ"
        Me.XPComboAZ.SelectedIndex = -1
        Me.XPComboAZ.Size = New System.Drawing.Size(134, 22)
        Me.XPComboAZ.Style = galvolin.ui.XPCombo.enumComboStyle.Dropdown_Kombinationsfeld
        Me.XPComboAZ.TabIndex = 35
        Me.XPComboAZ.Ziffernwahl = False
        Me.XPComboAZ.ZInit = True
        '
        'optZA2
        '
        Me.optZA2.AutoSize = True
        Me.optZA2.Checked = True
        Me.optZA2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.optZA2.Location = New System.Drawing.Point(214, 38)
        Me.optZA2.Name = "optZA2"
        Me.optZA2.Size = New System.Drawing.Size(76, 25)
        Me.optZA2.TabIndex = 37
        Me.optZA2.TabStop = True
        Me.optZA2.Text = " &2-fach"
        Me.optZA2.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Enabled = False
        Me.TextBox1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(255, 15)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(65, 25)
        Me.TextBox1.TabIndex = 38
        Me.TextBox1.Visible = False
        '
        'optZA1
        '
        Me.optZA1.AutoSize = True
        Me.optZA1.Checked = True
        Me.optZA1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.optZA1.Location = New System.Drawing.Point(147, 38)
        Me.optZA1.Name = "optZA1"
        Me.optZA1.Size = New System.Drawing.Size(76, 25)
        Me.optZA1.TabIndex = 36
        Me.optZA1.TabStop = True
        Me.optZA1.Text = " &1-fach"
        Me.optZA1.UseVisualStyleBackColor = True
        '
        'chkAutoZustell
        '
        Me.chkAutoZustell.BoxTextSpacing = 3
        Me.chkAutoZustell.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoZustell.Location = New System.Drawing.Point(7, 17)
        Me.chkAutoZustell.Name = "chkAutoZustell"
        Me.chkAutoZustell.Size = New System.Drawing.Size(143, 25)
        Me.chkAutoZustell.TabIndex = 33
        Me.chkAutoZustell.Text = " &Zustellanschreiben"
        Me.chkAutoZustell.UseVisualStyleBackColor = True
        '
        'chkEB
        '
        Me.chkEB.BoxTextSpacing = 3
        Me.chkEB.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEB.Location = New System.Drawing.Point(163, 17)
        Me.chkEB.Name = "chkEB"
        Me.chkEB.Size = New System.Drawing.Size(70, 25)
        Me.chkEB.TabIndex = 34
        Me.chkEB.Text = " Mi&t EB"
        Me.chkEB.UseVisualStyleBackColor = True
        '
        'lblPanZustell
        '
        Me.lblPanZustell.AutoSize = True
        Me.lblPanZustell.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanZustell.Location = New System.Drawing.Point(5, 0)
        Me.lblPanZustell.Name = "lblPanZustell"
        Me.lblPanZustell.Size = New System.Drawing.Size(236, 17)
        Me.lblPanZustell.TabIndex = 0
        Me.lblPanZustell.Text = "Zustellanschreiben Anwalt zu Anwalt"
        '
        'panSave
        '
        Me.panSave.BackColor = System.Drawing.Color.White
        Me.panSave.Controls.Add(Me.chkSaveOrdner)
        Me.panSave.Controls.Add(Me.chkSaveDruckdatei)
        Me.panSave.Controls.Add(Me.chkSaveEAkte)
        Me.panSave.Controls.Add(Me.chkDokumentSpeichern)
        Me.panSave.Controls.Add(Me.lblPanSave)
        Me.panSave.Location = New System.Drawing.Point(744, 24)
        Me.panSave.Name = "panSave"
        Me.panSave.Size = New System.Drawing.Size(333, 83)
        Me.panSave.TabIndex = 14
        '
        'chkSaveOrdner
        '
        Me.chkSaveOrdner.BoxTextSpacing = 3
        Me.chkSaveOrdner.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSaveOrdner.Location = New System.Drawing.Point(163, 52)
        Me.chkSaveOrdner.Name = "chkSaveOrdner"
        Me.chkSaveOrdner.Size = New System.Drawing.Size(160, 25)
        Me.chkSaveOrdner.TabIndex = 40
        Me.chkSaveOrdner.Text = " Ordner/Dateiname"
        Me.chkSaveOrdner.UseVisualStyleBackColor = True
        '
        'chkSaveDruckdatei
        '
        Me.chkSaveDruckdatei.AutoSize = True
        Me.chkSaveDruckdatei.BoxTextSpacing = 3
        Me.chkSaveDruckdatei.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSaveDruckdatei.Location = New System.Drawing.Point(163, 22)
        Me.chkSaveDruckdatei.Name = "chkSaveDruckdatei"
        Me.chkSaveDruckdatei.Size = New System.Drawing.Size(118, 25)
        Me.chkSaveDruckdatei.TabIndex = 39
        Me.chkSaveDruckdatei.Text = " Druckdatei"
        Me.chkSaveDruckdatei.UseVisualStyleBackColor = True
        '
        'chkSaveEAkte
        '
        Me.chkSaveEAkte.AutoSize = True
        Me.chkSaveEAkte.BoxTextSpacing = 3
        Me.chkSaveEAkte.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSaveEAkte.Location = New System.Drawing.Point(7, 22)
        Me.chkSaveEAkte.Name = "chkSaveEAkte"
        Me.chkSaveEAkte.Size = New System.Drawing.Size(93, 25)
        Me.chkSaveEAkte.TabIndex = 38
        Me.chkSaveEAkte.Text = " E-Akte"
        Me.chkSaveEAkte.UseVisualStyleBackColor = True
        '
        'chkDokumentSpeichern
        '
        Me.chkDokumentSpeichern.BoxTextSpacing = 3
        Me.chkDokumentSpeichern.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkDokumentSpeichern.Location = New System.Drawing.Point(5, 50)
        Me.chkDokumentSpeichern.Name = "chkDokumentSpeichern"
        Me.chkDokumentSpeichern.Size = New System.Drawing.Size(143, 25)
        Me.chkDokumentSpeichern.TabIndex = 41
        Me.chkDokumentSpeichern.Text = " &Dokument speichern"
        Me.chkDokumentSpeichern.UseVisualStyleBackColor = True
        Me.chkDokumentSpeichern.Visible = False
        '
        'lblPanSave
        '
        Me.lblPanSave.AutoSize = True
        Me.lblPanSave.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanSave.Location = New System.Drawing.Point(5, 0)
        Me.lblPanSave.Name = "lblPanSave"
        Me.lblPanSave.Size = New System.Drawing.Size(136, 17)
        Me.lblPanSave.TabIndex = 0
        Me.lblPanSave.Text = "Dokument speichern"
        '
        'panBereich
        '
        Me.panBereich.BackColor = System.Drawing.Color.White
        Me.panBereich.Controls.Add(Me.lblVon)
        Me.panBereich.Controls.Add(Me.lblBis)
        Me.panBereich.Controls.Add(Me.txtDruckbereichBis)
        Me.panBereich.Controls.Add(Me.txtDruckbereichVon)
        Me.panBereich.Controls.Add(Me.lblPanBereich)
        Me.panBereich.Location = New System.Drawing.Point(142, 849)
        Me.panBereich.Name = "panBereich"
        Me.panBereich.Size = New System.Drawing.Size(257, 30)
        Me.panBereich.TabIndex = 15
        '
        'lblVon
        '
        Me.lblVon.AutoSize = True
        Me.lblVon.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblVon.Location = New System.Drawing.Point(92, 6)
        Me.lblVon.Name = "lblVon"
        Me.lblVon.Size = New System.Drawing.Size(49, 19)
        Me.lblVon.TabIndex = 70
        Me.lblVon.Text = "Seiten:"
        '
        'lblBis
        '
        Me.lblBis.AutoSize = True
        Me.lblBis.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblBis.Location = New System.Drawing.Point(184, 6)
        Me.lblBis.Name = "lblBis"
        Me.lblBis.Size = New System.Drawing.Size(26, 19)
        Me.lblBis.TabIndex = 72
        Me.lblBis.Text = "b&is"
        '
        'txtDruckbereichBis
        '
        Me.txtDruckbereichBis.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtDruckbereichBis.Location = New System.Drawing.Point(220, 4)
        Me.txtDruckbereichBis.MaxLength = 3
        Me.txtDruckbereichBis.Name = "txtDruckbereichBis"
        Me.txtDruckbereichBis.Size = New System.Drawing.Size(33, 25)
        Me.txtDruckbereichBis.TabIndex = 73
        Me.txtDruckbereichBis.Text = "1"
        '
        'txtDruckbereichVon
        '
        Me.txtDruckbereichVon.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtDruckbereichVon.Location = New System.Drawing.Point(144, 4)
        Me.txtDruckbereichVon.MaxLength = 3
        Me.txtDruckbereichVon.Name = "txtDruckbereichVon"
        Me.txtDruckbereichVon.Size = New System.Drawing.Size(32, 25)
        Me.txtDruckbereichVon.TabIndex = 71
        Me.txtDruckbereichVon.Text = "1"
        '
        'lblPanBereich
        '
        Me.lblPanBereich.AutoSize = True
        Me.lblPanBereich.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanBereich.Location = New System.Drawing.Point(3, 7)
        Me.lblPanBereich.Name = "lblPanBereich"
        Me.lblPanBereich.Size = New System.Drawing.Size(89, 17)
        Me.lblPanBereich.TabIndex = 0
        Me.lblPanBereich.Text = "Druckbereich"
        '
        'panAnlagen
        '
        Me.panAnlagen.Controls.Add(Me.picAnlage)
        Me.panAnlagen.Controls.Add(Me.chkAnlagestempelBemerkung)
        Me.panAnlagen.Controls.Add(Me.chkAnlageGesammelt)
        Me.panAnlagen.Controls.Add(Me.radAnlageAbschrift)
        Me.panAnlagen.Controls.Add(Me.radAnlageOriginal)
        Me.panAnlagen.Controls.Add(Me.lblPanAnlagen)
        Me.panAnlagen.Location = New System.Drawing.Point(744, 118)
        Me.panAnlagen.Name = "panAnlagen"
        Me.panAnlagen.Size = New System.Drawing.Size(280, 83)
        Me.panAnlagen.TabIndex = 16
        '
        'picAnlage
        '
        Me.picAnlage.Image = My.Resources.Resources.anlagedruck
        Me.picAnlage.Location = New System.Drawing.Point(7, 23)
        Me.picAnlage.Name = "picAnlage"
        Me.picAnlage.Size = New System.Drawing.Size(32, 32)
        Me.picAnlage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picAnlage.TabIndex = 22
        Me.picAnlage.TabStop = False
        '
        'chkAnlagestempelBemerkung
        '
        Me.chkAnlagestempelBemerkung.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlagestempelBemerkung.Location = New System.Drawing.Point(71, 3)
        Me.chkAnlagestempelBemerkung.Name = "chkAnlagestempelBemerkung"
        Me.chkAnlagestempelBemerkung.Size = New System.Drawing.Size(95, 25)
        Me.chkAnlagestempelBemerkung.TabIndex = 20
        Me.chkAnlagestempelBemerkung.Text = " &Bemerkung als Anlagestempel"
        Me.chkAnlagestempelBemerkung.UseVisualStyleBackColor = True
        Me.chkAnlagestempelBemerkung.Visible = False
        '
        'chkAnlageGesammelt
        '
        Me.chkAnlageGesammelt.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlageGesammelt.Location = New System.Drawing.Point(168, 0)
        Me.chkAnlageGesammelt.Name = "chkAnlageGesammelt"
        Me.chkAnlageGesammelt.Size = New System.Drawing.Size(115, 25)
        Me.chkAnlageGesammelt.TabIndex = 19
        Me.chkAnlageGesammelt.Text = " &Gesammelt"
        Me.chkAnlageGesammelt.UseVisualStyleBackColor = True
        Me.chkAnlageGesammelt.Visible = False
        '
        'radAnlageAbschrift
        '
        Me.radAnlageAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageAbschrift.Location = New System.Drawing.Point(58, 31)
        Me.radAnlageAbschrift.Name = "radAnlageAbschrift"
        Me.radAnlageAbschrift.Size = New System.Drawing.Size(108, 25)
        Me.radAnlageAbschrift.TabIndex = 18
        Me.radAnlageAbschrift.Text = " wie &Abschrift"
        Me.radAnlageAbschrift.UseVisualStyleBackColor = True
        Me.radAnlageAbschrift.Visible = False
        '
        'radAnlageOriginal
        '
        Me.radAnlageOriginal.Checked = True
        Me.radAnlageOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageOriginal.Location = New System.Drawing.Point(146, 31)
        Me.radAnlageOriginal.Name = "radAnlageOriginal"
        Me.radAnlageOriginal.Size = New System.Drawing.Size(121, 25)
        Me.radAnlageOriginal.TabIndex = 17
        Me.radAnlageOriginal.TabStop = True
        Me.radAnlageOriginal.Text = " wie &Original"
        Me.radAnlageOriginal.UseVisualStyleBackColor = True
        Me.radAnlageOriginal.Visible = False
        '
        'lblPanAnlagen
        '
        Me.lblPanAnlagen.AutoSize = True
        Me.lblPanAnlagen.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanAnlagen.Location = New System.Drawing.Point(5, 0)
        Me.lblPanAnlagen.Name = "lblPanAnlagen"
        Me.lblPanAnlagen.Size = New System.Drawing.Size(59, 17)
        Me.lblPanAnlagen.TabIndex = 0
        Me.lblPanAnlagen.Text = "Anlagen"
        '
        'panOriginal
        '
        Me.panOriginal.Controls.Add(Me.chkBeA)
        Me.panOriginal.Controls.Add(Me.chkEBrief)
        Me.panOriginal.Controls.Add(Me.chkSignaturmappe)
        Me.panOriginal.Controls.Add(Me.chkOperFax)
        Me.panOriginal.Controls.Add(Me.chkFaxZusaetzlich)
        Me.panOriginal.Controls.Add(Me.lblPanOrig)
        Me.panOriginal.Location = New System.Drawing.Point(744, 222)
        Me.panOriginal.Name = "panOriginal"
        Me.panOriginal.Size = New System.Drawing.Size(333, 51)
        Me.panOriginal.TabIndex = 18
        '
        'chkBeA
        '
        Me.chkBeA.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBeA.Location = New System.Drawing.Point(7, 83)
        Me.chkBeA.Name = "chkBeA"
        Me.chkBeA.Size = New System.Drawing.Size(115, 25)
        Me.chkBeA.TabIndex = 28
        Me.chkBeA.Text = " beA Ordner"
        Me.chkBeA.UseVisualStyleBackColor = True
        '
        'chkEBrief
        '
        Me.chkEBrief.AutoSize = True
        Me.chkEBrief.BoxTextSpacing = 3
        Me.chkEBrief.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEBrief.Location = New System.Drawing.Point(163, 52)
        Me.chkEBrief.Name = "chkEBrief"
        Me.chkEBrief.Size = New System.Drawing.Size(89, 23)
        Me.chkEBrief.TabIndex = 27
        Me.chkEBrief.Text = " E-Brief"
        Me.chkEBrief.UseVisualStyleBackColor = True
        '
        'chkSignaturmappe
        '
        Me.chkSignaturmappe.AutoSize = True
        Me.chkSignaturmappe.BoxTextSpacing = 3
        Me.chkSignaturmappe.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSignaturmappe.Location = New System.Drawing.Point(7, 52)
        Me.chkSignaturmappe.Name = "chkSignaturmappe"
        Me.chkSignaturmappe.Size = New System.Drawing.Size(139, 23)
        Me.chkSignaturmappe.TabIndex = 26
        Me.chkSignaturmappe.Text = " Signaturordner"
        Me.chkSignaturmappe.UseVisualStyleBackColor = True
        '
        'chkOperFax
        '
        Me.chkOperFax.AutoSize = True
        Me.chkOperFax.BoxTextSpacing = 3
        Me.chkOperFax.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOperFax.Location = New System.Drawing.Point(7, 22)
        Me.chkOperFax.Name = "chkOperFax"
        Me.chkOperFax.Size = New System.Drawing.Size(144, 25)
        Me.chkOperFax.TabIndex = 24
        Me.chkOperFax.Text = " Fax statt Druck"
        Me.chkOperFax.UseVisualStyleBackColor = True
        '
        'chkFaxZusaetzlich
        '
        Me.chkFaxZusaetzlich.AutoSize = True
        Me.chkFaxZusaetzlich.BoxTextSpacing = 3
        Me.chkFaxZusaetzlich.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkFaxZusaetzlich.Location = New System.Drawing.Point(163, 22)
        Me.chkFaxZusaetzlich.Name = "chkFaxZusaetzlich"
        Me.chkFaxZusaetzlich.Size = New System.Drawing.Size(130, 25)
        Me.chkFaxZusaetzlich.TabIndex = 25
        Me.chkFaxZusaetzlich.Text = "Fax zusätzlich"
        Me.chkFaxZusaetzlich.UseVisualStyleBackColor = True
        '
        'lblPanOrig
        '
        Me.lblPanOrig.AutoSize = True
        Me.lblPanOrig.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanOrig.Location = New System.Drawing.Point(5, 0)
        Me.lblPanOrig.Name = "lblPanOrig"
        Me.lblPanOrig.Size = New System.Drawing.Size(58, 17)
        Me.lblPanOrig.TabIndex = 0
        Me.lblPanOrig.Text = "Original"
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
        Me.panTitle.Controls.Add(Me.picCancel)
        Me.panTitle.Controls.Add(Me.lblTitle)
        Me.panTitle.Controls.Add(Me.picTitle)
        Me.panTitle.Location = New System.Drawing.Point(0, 0)
        Me.panTitle.Name = "panTitle"
        Me.panTitle.Size = New System.Drawing.Size(491, 32)
        Me.panTitle.TabIndex = 1
        '
        'picCancel
        '
        Me.picCancel.Image = My.Resources.Resources.Abbruch_2_32x32
        Me.picCancel.Location = New System.Drawing.Point(434, 0)
        Me.picCancel.Name = "picCancel"
        Me.picCancel.Size = New System.Drawing.Size(40, 32)
        Me.picCancel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picCancel.TabIndex = 2
        Me.picCancel.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(52, 7)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(55, 20)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Label1"
        '
        'picTitle
        '
        Me.picTitle.BackColor = System.Drawing.Color.White
        Me.picTitle.Image = My.Resources.Resources.Druck_32x32
        Me.picTitle.Location = New System.Drawing.Point(5, 1)
        Me.picTitle.Name = "picTitle"
        Me.picTitle.Size = New System.Drawing.Size(32, 32)
        Me.picTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picTitle.TabIndex = 0
        Me.picTitle.TabStop = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Location = New System.Drawing.Point(5, 476)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(665, 375)
        Me.Panel1.TabIndex = 21
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(0, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(667, 365)
        Me.TabControl1.TabIndex = 21
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.PictureBox1)
        Me.TabPage1.Controls.Add(Me.DateTimePicker1)
        Me.TabPage1.Controls.Add(Me.TextBox2)
        Me.TabPage1.Controls.Add(Me.CmbDKSWeg5)
        Me.TabPage1.Controls.Add(Me.CmbDKSWeg4)
        Me.TabPage1.Controls.Add(Me.CmbDKSWeg3)
        Me.TabPage1.Controls.Add(Me.lblWeb)
        Me.TabPage1.Controls.Add(Me.XPchkWebakte2)
        Me.TabPage1.Controls.Add(Me.lblPosteingang)
        Me.TabPage1.Controls.Add(Me.chkPosteingang)
        Me.TabPage1.Controls.Add(Me.lblDatum)
        Me.TabPage1.Controls.Add(Me.lblOrderDateiname)
        Me.TabPage1.Controls.Add(Me.lblDruckdateinummer)
        Me.TabPage1.Controls.Add(Me.picEndfass)
        Me.TabPage1.Controls.Add(Me.lblSpeicherformat)
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.XPchkEakte)
        Me.TabPage1.Controls.Add(Me.CmbDKSWeg2)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.XpComfo1)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.ComboBox1)
        Me.TabPage1.Controls.Add(Me.CmbDKSWeg1)
        Me.TabPage1.Controls.Add(Me.lblVersandweg)
        Me.TabPage1.Controls.Add(Me.lblUnterordner)
        Me.TabPage1.Controls.Add(Me.cboRubrik)
        Me.TabPage1.Controls.Add(Me.cboSchlagwort)
        Me.TabPage1.Controls.Add(Me.cboBemerkung)
        Me.TabPage1.Controls.Add(Me.lblRubrik)
        Me.TabPage1.Controls.Add(Me.lblSchlagwort)
        Me.TabPage1.Controls.Add(Me.lblBemerkung)
        Me.TabPage1.Controls.Add(Me.lblEmpfänger)
        Me.TabPage1.Controls.Add(Me.CtrlDKSVonAn1)
        Me.TabPage1.Controls.Add(Me.lblDK)
        Me.TabPage1.Controls.Add(Me.lblAktennummer)
        Me.TabPage1.Controls.Add(Me.AktenNr)
        Me.TabPage1.Controls.Add(Me.XPchkDDspeichern)
        Me.TabPage1.Controls.Add(Me.XPchkVerzeichnis)
        Me.TabPage1.Controls.Add(Me.XpComfo2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 26)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(659, 335)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Dokument speichern"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(620, 144)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(25, 23)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 95
        Me.PictureBox1.TabStop = False
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker1.Location = New System.Drawing.Point(531, 59)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(122, 25)
        Me.DateTimePicker1.TabIndex = 94
        '
        'TextBox2
        '
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(592, 35)
        Me.TextBox2.MaxLength = 3
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(33, 18)
        Me.TextBox2.TabIndex = 92
        '
        'CmbDKSWeg5
        '
        Me.CmbDKSWeg5.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg5.Location = New System.Drawing.Point(562, 3)
        Me.CmbDKSWeg5.Name = "CmbDKSWeg5"
        Me.CmbDKSWeg5.Size = New System.Drawing.Size(91, 26)
        Me.CmbDKSWeg5.TabIndex = 91
        CDKSWeg1.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg1.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg1.TheValue = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg5.TheDKSValueObject = CDKSWeg1
        Me.CmbDKSWeg5.TheDKSWeg = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg5.TheDKSWegAsString = "#"
        '
        'CmbDKSWeg4
        '
        Me.CmbDKSWeg4.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg4.Location = New System.Drawing.Point(418, 3)
        Me.CmbDKSWeg4.Name = "CmbDKSWeg4"
        Me.CmbDKSWeg4.Size = New System.Drawing.Size(138, 26)
        Me.CmbDKSWeg4.TabIndex = 90
        CDKSWeg2.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg2.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg2.TheValue = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg4.TheDKSValueObject = CDKSWeg2
        Me.CmbDKSWeg4.TheDKSWeg = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg4.TheDKSWegAsString = "#"
        '
        'CmbDKSWeg3
        '
        Me.CmbDKSWeg3.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg3.Location = New System.Drawing.Point(158, 309)
        Me.CmbDKSWeg3.Name = "CmbDKSWeg3"
        Me.CmbDKSWeg3.Size = New System.Drawing.Size(331, 26)
        Me.CmbDKSWeg3.TabIndex = 89
        CDKSWeg3.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg3.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg3.TheValue = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg3.TheDKSValueObject = CDKSWeg3
        Me.CmbDKSWeg3.TheDKSWeg = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg3.TheDKSWegAsString = "#"
        '
        'lblWeb
        '
        Me.lblWeb.AutoSize = True
        Me.lblWeb.Enabled = False
        Me.lblWeb.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWeb.Location = New System.Drawing.Point(509, 314)
        Me.lblWeb.Name = "lblWeb"
        Me.lblWeb.Size = New System.Drawing.Size(59, 17)
        Me.lblWeb.TabIndex = 88
        Me.lblWeb.Text = "&WebAkte"
        '
        'XPchkWebakte2
        '
        Me.XPchkWebakte2.AutoSize = True
        Me.XPchkWebakte2.BoxTextSpacing = 3
        Me.XPchkWebakte2.Enabled = False
        Me.XPchkWebakte2.Location = New System.Drawing.Point(491, 315)
        Me.XPchkWebakte2.Name = "XPchkWebakte2"
        Me.XPchkWebakte2.Size = New System.Drawing.Size(35, 16)
        Me.XPchkWebakte2.TabIndex = 86
        Me.XPchkWebakte2.UseVisualStyleBackColor = True
        '
        'lblPosteingang
        '
        Me.lblPosteingang.AutoSize = True
        Me.lblPosteingang.Enabled = False
        Me.lblPosteingang.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPosteingang.Location = New System.Drawing.Point(24, 313)
        Me.lblPosteingang.Name = "lblPosteingang"
        Me.lblPosteingang.Size = New System.Drawing.Size(60, 17)
        Me.lblPosteingang.TabIndex = 85
        Me.lblPosteingang.Text = "Postkorb"
        '
        'chkPosteingang
        '
        Me.chkPosteingang.AutoSize = True
        Me.chkPosteingang.BoxTextSpacing = 3
        Me.chkPosteingang.Enabled = False
        Me.chkPosteingang.Location = New System.Drawing.Point(6, 314)
        Me.chkPosteingang.Name = "chkPosteingang"
        Me.chkPosteingang.Size = New System.Drawing.Size(35, 16)
        Me.chkPosteingang.TabIndex = 83
        Me.chkPosteingang.UseVisualStyleBackColor = True
        '
        'lblDatum
        '
        Me.lblDatum.AutoSize = True
        Me.lblDatum.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDatum.Location = New System.Drawing.Point(476, 63)
        Me.lblDatum.Name = "lblDatum"
        Me.lblDatum.Size = New System.Drawing.Size(49, 17)
        Me.lblDatum.TabIndex = 78
        Me.lblDatum.Text = "Datu&m:"
        '
        'lblOrderDateiname
        '
        Me.lblOrderDateiname.AutoSize = True
        Me.lblOrderDateiname.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOrderDateiname.Location = New System.Drawing.Point(300, 32)
        Me.lblOrderDateiname.Name = "lblOrderDateiname"
        Me.lblOrderDateiname.Size = New System.Drawing.Size(117, 17)
        Me.lblOrderDateiname.TabIndex = 76
        Me.lblOrderDateiname.Text = "Ordner/Da&teiname"
        '
        'lblDruckdateinummer
        '
        Me.lblDruckdateinummer.AutoSize = True
        Me.lblDruckdateinummer.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDruckdateinummer.Location = New System.Drawing.Point(299, 7)
        Me.lblDruckdateinummer.Name = "lblDruckdateinummer"
        Me.lblDruckdateinummer.Size = New System.Drawing.Size(118, 17)
        Me.lblDruckdateinummer.TabIndex = 72
        Me.lblDruckdateinummer.Text = "Druck&dateinummer"
        '
        'picEndfass
        '
        Me.picEndfass.Image = CType(resources.GetObject("picEndfass.Image"), System.Drawing.Image)
        Me.picEndfass.InitialImage = CType(resources.GetObject("picEndfass.InitialImage"), System.Drawing.Image)
        Me.picEndfass.Location = New System.Drawing.Point(201, 25)
        Me.picEndfass.Name = "picEndfass"
        Me.picEndfass.Size = New System.Drawing.Size(22, 20)
        Me.picEndfass.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picEndfass.TabIndex = 71
        Me.picEndfass.TabStop = False
        '
        'lblSpeicherformat
        '
        Me.lblSpeicherformat.AutoSize = True
        Me.lblSpeicherformat.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSpeicherformat.Location = New System.Drawing.Point(172, 6)
        Me.lblSpeicherformat.Name = "lblSpeicherformat"
        Me.lblSpeicherformat.Size = New System.Drawing.Size(97, 17)
        Me.lblSpeicherformat.TabIndex = 70
        Me.lblSpeicherformat.Text = "Speicherformat"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label31.Location = New System.Drawing.Point(26, 7)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(45, 17)
        Me.Label31.TabIndex = 69
        Me.Label31.Text = "&E-Akte"
        '
        'XPchkEakte
        '
        Me.XPchkEakte.AutoSize = True
        Me.XPchkEakte.BoxTextSpacing = 3
        Me.XPchkEakte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XPchkEakte.ImageIndex = 0
        Me.XPchkEakte.Location = New System.Drawing.Point(6, 9)
        Me.XPchkEakte.Name = "XPchkEakte"
        Me.XPchkEakte.Size = New System.Drawing.Size(35, 16)
        Me.XPchkEakte.TabIndex = 68
        Me.XPchkEakte.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XPchkEakte.UseVisualStyleBackColor = True
        '
        'CmbDKSWeg2
        '
        Me.CmbDKSWeg2.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg2.Location = New System.Drawing.Point(158, 113)
        Me.CmbDKSWeg2.Name = "CmbDKSWeg2"
        Me.CmbDKSWeg2.Size = New System.Drawing.Size(495, 26)
        Me.CmbDKSWeg2.TabIndex = 67
        CDKSWeg4.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg4.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg4.TheValue = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg2.TheDKSValueObject = CDKSWeg4
        Me.CmbDKSWeg2.TheDKSWeg = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg2.TheDKSWegAsString = "#"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(1, 286)
        Me.Label9.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(118, 17)
        Me.Label9.TabIndex = 66
        Me.Label9.Text = "Dokumentenstatus:"
        '
        'XpComfo1
        '
        Me.XpComfo1.AfterEditFindOldEntryInColNr = 0
        Me.XpComfo1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.XpComfo1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XpComfo1.DropDownWidth = 300
        Me.XpComfo1.ErsterEintragLeer = True
        Me.XpComfo1.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumnSubstring
        Me.XpComfo1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpComfo1.IntegralHeight = False
        Me.XpComfo1.Location = New System.Drawing.Point(158, 281)
        Me.XpComfo1.Margin = New System.Windows.Forms.Padding(0)
        Me.XpComfo1.Maske = galvolin.common.contracts.XPMasken.kmFinanzamt
        Me.XpComfo1.Name = "XpComfo1"
        Me.XpComfo1.Size = New System.Drawing.Size(332, 26)
        Me.XpComfo1.TabIndex = 65
        Me.XpComfo1.TabStopButton = False
        Me.XpComfo1.Ziffernwahl = True
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(1, 201)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 17)
        Me.Label5.TabIndex = 64
        Me.Label5.Text = "Rubrik:"
        '
        'ComboBox1
        '
        Me.ComboBox1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ComboBox1.DropDownWidth = 48
        Me.ComboBox1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(158, 253)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(331, 26)
        Me.ComboBox1.TabIndex = 63
        '
        'CmbDKSWeg1
        '
        Me.CmbDKSWeg1.BackColor = System.Drawing.Color.Transparent
        Me.CmbDKSWeg1.Location = New System.Drawing.Point(158, 225)
        Me.CmbDKSWeg1.Name = "CmbDKSWeg1"
        Me.CmbDKSWeg1.Size = New System.Drawing.Size(331, 26)
        Me.CmbDKSWeg1.TabIndex = 31
        CDKSWeg5.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg5.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg5.TheValue = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg1.TheDKSValueObject = CDKSWeg5
        Me.CmbDKSWeg1.TheDKSWeg = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        Me.CmbDKSWeg1.TheDKSWegAsString = "#"
        '
        'lblVersandweg
        '
        Me.lblVersandweg.Location = New System.Drawing.Point(1, 229)
        Me.lblVersandweg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblVersandweg.Name = "lblVersandweg"
        Me.lblVersandweg.Size = New System.Drawing.Size(91, 22)
        Me.lblVersandweg.TabIndex = 30
        Me.lblVersandweg.Text = "Versandweg:"
        '
        'lblUnterordner
        '
        Me.lblUnterordner.AutoSize = True
        Me.lblUnterordner.Location = New System.Drawing.Point(1, 256)
        Me.lblUnterordner.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblUnterordner.Name = "lblUnterordner"
        Me.lblUnterordner.Size = New System.Drawing.Size(83, 17)
        Me.lblUnterordner.TabIndex = 32
        Me.lblUnterordner.Text = "&Unterordner:"
        '
        'cboRubrik
        '
        Me.cboRubrik.AfterEditFindOldEntryInColNr = 0
        Me.cboRubrik.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboRubrik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRubrik.DropDownWidth = 300
        Me.cboRubrik.ErsterEintragLeer = True
        Me.cboRubrik.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumnSubstring
        Me.cboRubrik.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboRubrik.IntegralHeight = False
        Me.cboRubrik.Location = New System.Drawing.Point(158, 197)
        Me.cboRubrik.Margin = New System.Windows.Forms.Padding(0)
        Me.cboRubrik.Maske = galvolin.common.contracts.XPMasken.kmFinanzamt
        Me.cboRubrik.Name = "cboRubrik"
        Me.cboRubrik.Size = New System.Drawing.Size(445, 26)
        Me.cboRubrik.TabIndex = 29
        Me.cboRubrik.TabStopButton = False
        Me.cboRubrik.Ziffernwahl = True
        '
        'cboSchlagwort
        '
        Me.cboSchlagwort.AfterEditFindOldEntryInColNr = 0
        Me.cboSchlagwort.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboSchlagwort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSchlagwort.DropDownWidth = 300
        Me.cboSchlagwort.ErsterEintragLeer = True
        Me.cboSchlagwort.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumnSubstring
        Me.cboSchlagwort.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboSchlagwort.IntegralHeight = False
        Me.cboSchlagwort.Location = New System.Drawing.Point(158, 169)
        Me.cboSchlagwort.Margin = New System.Windows.Forms.Padding(0)
        Me.cboSchlagwort.Maske = galvolin.common.contracts.XPMasken.Personen
        Me.cboSchlagwort.Name = "cboSchlagwort"
        Me.cboSchlagwort.Size = New System.Drawing.Size(445, 26)
        Me.cboSchlagwort.TabIndex = 27
        Me.cboSchlagwort.TabStopButton = False
        Me.cboSchlagwort.Ziffernwahl = True
        '
        'cboBemerkung
        '
        Me.cboBemerkung.AfterEditFindOldEntryInColNr = 0
        Me.cboBemerkung.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboBemerkung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboBemerkung.DropDownWidth = 300
        Me.cboBemerkung.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumnSubstring
        Me.cboBemerkung.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboBemerkung.IntegralHeight = False
        Me.cboBemerkung.Location = New System.Drawing.Point(158, 141)
        Me.cboBemerkung.Margin = New System.Windows.Forms.Padding(0)
        Me.cboBemerkung.Maske = galvolin.common.contracts.XPMasken.Kalenderkorrekturen
        Me.cboBemerkung.Name = "cboBemerkung"
        Me.cboBemerkung.Size = New System.Drawing.Size(445, 26)
        Me.cboBemerkung.TabIndex = 25
        Me.cboBemerkung.TabStopButton = False
        '
        'lblRubrik
        '
        Me.lblRubrik.AutoSize = True
        Me.lblRubrik.Location = New System.Drawing.Point(-44, 139)
        Me.lblRubrik.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblRubrik.Name = "lblRubrik"
        Me.lblRubrik.Size = New System.Drawing.Size(48, 17)
        Me.lblRubrik.TabIndex = 28
        Me.lblRubrik.Text = "&Rubrik:"
        '
        'lblSchlagwort
        '
        Me.lblSchlagwort.AutoSize = True
        Me.lblSchlagwort.Location = New System.Drawing.Point(1, 173)
        Me.lblSchlagwort.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSchlagwort.Name = "lblSchlagwort"
        Me.lblSchlagwort.Size = New System.Drawing.Size(75, 17)
        Me.lblSchlagwort.TabIndex = 26
        Me.lblSchlagwort.Text = "Schlag&wort:"
        '
        'lblBemerkung
        '
        Me.lblBemerkung.AutoSize = True
        Me.lblBemerkung.Location = New System.Drawing.Point(1, 144)
        Me.lblBemerkung.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblBemerkung.Name = "lblBemerkung"
        Me.lblBemerkung.Size = New System.Drawing.Size(76, 17)
        Me.lblBemerkung.TabIndex = 24
        Me.lblBemerkung.Text = "&Bemerkung:"
        '
        'lblEmpfänger
        '
        Me.lblEmpfänger.AutoSize = True
        Me.lblEmpfänger.Location = New System.Drawing.Point(1, 119)
        Me.lblEmpfänger.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEmpfänger.Name = "lblEmpfänger"
        Me.lblEmpfänger.Size = New System.Drawing.Size(69, 17)
        Me.lblEmpfänger.TabIndex = 22
        Me.lblEmpfänger.Text = "Be&teiligter:"
        '
        'CtrlDKSVonAn1
        '
        Me.CtrlDKSVonAn1.BackColor = System.Drawing.Color.Transparent
        Me.CtrlDKSVonAn1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CtrlDKSVonAn1.DKSDirectionLock = False
        Me.CtrlDKSVonAn1.ItemHeight = 20
        Me.CtrlDKSVonAn1.Location = New System.Drawing.Point(158, 85)
        Me.CtrlDKSVonAn1.Margin = New System.Windows.Forms.Padding(0)
        Me.CtrlDKSVonAn1.Name = "CtrlDKSVonAn1"
        Me.CtrlDKSVonAn1.NOWegSupport = True
        Me.CtrlDKSVonAn1.Size = New System.Drawing.Size(495, 26)
        Me.CtrlDKSVonAn1.TabIndex = 21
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
        CDKSRichtung1.TheValue = CType(3, galvolin.bu.dms.EingangAusgangModi)
        CDKSVonAnValue1.TheRichtung = CDKSRichtung1
        CDKSVonAnValue1.TheValue = "#;$;@"
        CDKSWeg6.TheDisplayBackColor = System.Drawing.Color.White
        CDKSWeg6.TheDisplayForeColor = System.Drawing.Color.Black
        CDKSWeg6.TheValue = CType(0, galvolin.bu.dms.TEnumDKSWeg)
        CDKSVonAnValue1.TheWeg = CDKSWeg6
        Me.CtrlDKSVonAn1.TheDKSValueObject = CDKSVonAnValue1
        '
        'lblDK
        '
        Me.lblDK.AutoSize = True
        Me.lblDK.Location = New System.Drawing.Point(1, 89)
        Me.lblDK.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDK.Name = "lblDK"
        Me.lblDK.Size = New System.Drawing.Size(154, 17)
        Me.lblDK.TabIndex = 20
        Me.lblDK.Text = "Do&kumentenkennzeichen:"
        '
        'lblAktennummer
        '
        Me.lblAktennummer.AutoSize = True
        Me.lblAktennummer.Location = New System.Drawing.Point(1, 62)
        Me.lblAktennummer.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblAktennummer.Name = "lblAktennummer"
        Me.lblAktennummer.Size = New System.Drawing.Size(36, 17)
        Me.lblAktennummer.TabIndex = 4
        Me.lblAktennummer.Text = "&Akte:"
        '
        'AktenNr
        '
        Me.AktenNr.AbgelegtZulaessig = True
        Me.AktenNr.AktenNrVorschlag = galvolin.stm.ui.AktenNrVorschlagEnum.KeinVorschlag
        Me.AktenNr.AutomatischWeiter = True
        Me.AktenNr.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.AktenNr.Location = New System.Drawing.Point(158, 58)
        Me.AktenNr.Margin = New System.Windows.Forms.Padding(4)
        Me.AktenNr.MinimumSize = New System.Drawing.Size(81, 20)
        Me.AktenNr.Name = "AktenNr"
        Me.AktenNr.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.AktenNr.Size = New System.Drawing.Size(141, 25)
        Me.AktenNr.TabIndex = 5
        '
        'XPchkDDspeichern
        '
        Me.XPchkDDspeichern.AutoSize = True
        Me.XPchkDDspeichern.BoxTextSpacing = 3
        Me.XPchkDDspeichern.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XPchkDDspeichern.Location = New System.Drawing.Point(280, 8)
        Me.XPchkDDspeichern.Name = "XPchkDDspeichern"
        Me.XPchkDDspeichern.Size = New System.Drawing.Size(35, 16)
        Me.XPchkDDspeichern.TabIndex = 80
        Me.XPchkDDspeichern.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XPchkDDspeichern.UseVisualStyleBackColor = True
        '
        'XPchkVerzeichnis
        '
        Me.XPchkVerzeichnis.AutoSize = True
        Me.XPchkVerzeichnis.BoxTextSpacing = 3
        Me.XPchkVerzeichnis.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XPchkVerzeichnis.Location = New System.Drawing.Point(280, 33)
        Me.XPchkVerzeichnis.Name = "XPchkVerzeichnis"
        Me.XPchkVerzeichnis.Size = New System.Drawing.Size(35, 16)
        Me.XPchkVerzeichnis.TabIndex = 75
        Me.XPchkVerzeichnis.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XPchkVerzeichnis.UseVisualStyleBackColor = True
        '
        'XpComfo2
        '
        Me.XpComfo2.AfterEditFindOldEntryInColNr = 0
        Me.XpComfo2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.XpComfo2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XpComfo2.DropDownWidth = 300
        Me.XpComfo2.ErsterEintragLeer = True
        Me.XpComfo2.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumnSubstring
        Me.XpComfo2.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpComfo2.IntegralHeight = False
        Me.XpComfo2.Location = New System.Drawing.Point(418, 30)
        Me.XpComfo2.Margin = New System.Windows.Forms.Padding(0)
        Me.XpComfo2.Maske = galvolin.common.contracts.XPMasken.kmFinanzamt
        Me.XpComfo2.Name = "XpComfo2"
        Me.XpComfo2.Size = New System.Drawing.Size(235, 26)
        Me.XpComfo2.TabIndex = 93
        Me.XpComfo2.TabStopButton = False
        Me.XpComfo2.Ziffernwahl = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 26)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(659, 335)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Anlagen"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Location = New System.Drawing.Point(4, 26)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(659, 335)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "E-Versand"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label19)
        Me.Panel2.Controls.Add(Me.Label13)
        Me.Panel2.Controls.Add(Me.XpCheckButton1)
        Me.Panel2.Controls.Add(Me.XpCheckButton2)
        Me.Panel2.Controls.Add(Me.XpCheckButton3)
        Me.Panel2.Controls.Add(Me.XpCheckButton4)
        Me.Panel2.Controls.Add(Me.XpCheckButton5)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Location = New System.Drawing.Point(5, 322)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(333, 64)
        Me.Panel2.TabIndex = 22
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label19.Location = New System.Drawing.Point(6, 40)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(78, 19)
        Me.Label19.TabIndex = 50
        Me.Label19.Text = "Abschriften"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label13.Location = New System.Drawing.Point(6, 18)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(57, 19)
        Me.Label13.TabIndex = 49
        Me.Label13.Text = "Original"
        '
        'XpCheckButton1
        '
        Me.XpCheckButton1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpCheckButton1.Location = New System.Drawing.Point(7, 83)
        Me.XpCheckButton1.Name = "XpCheckButton1"
        Me.XpCheckButton1.Size = New System.Drawing.Size(115, 25)
        Me.XpCheckButton1.TabIndex = 28
        Me.XpCheckButton1.Text = " beA Ordner"
        Me.XpCheckButton1.UseVisualStyleBackColor = True
        '
        'XpCheckButton2
        '
        Me.XpCheckButton2.AutoSize = True
        Me.XpCheckButton2.BoxTextSpacing = 3
        Me.XpCheckButton2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpCheckButton2.Location = New System.Drawing.Point(201, 39)
        Me.XpCheckButton2.Name = "XpCheckButton2"
        Me.XpCheckButton2.Size = New System.Drawing.Size(66, 23)
        Me.XpCheckButton2.TabIndex = 27
        Me.XpCheckButton2.Text = "1/4"
        Me.XpCheckButton2.UseVisualStyleBackColor = True
        '
        'XpCheckButton3
        '
        Me.XpCheckButton3.AutoSize = True
        Me.XpCheckButton3.BoxTextSpacing = 3
        Me.XpCheckButton3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpCheckButton3.Location = New System.Drawing.Point(122, 39)
        Me.XpCheckButton3.Name = "XpCheckButton3"
        Me.XpCheckButton3.Size = New System.Drawing.Size(66, 23)
        Me.XpCheckButton3.TabIndex = 26
        Me.XpCheckButton3.Text = "1/2"
        Me.XpCheckButton3.UseVisualStyleBackColor = True
        '
        'XpCheckButton4
        '
        Me.XpCheckButton4.AutoSize = True
        Me.XpCheckButton4.BoxTextSpacing = 3
        Me.XpCheckButton4.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.XpCheckButton4.Location = New System.Drawing.Point(122, 17)
        Me.XpCheckButton4.Name = "XpCheckButton4"
        Me.XpCheckButton4.Size = New System.Drawing.Size(69, 25)
        Me.XpCheckButton4.TabIndex = 24
        Me.XpCheckButton4.Text = "1/2"
        Me.XpCheckButton4.UseVisualStyleBackColor = True
        '
        'XpCheckButton5
        '
        Me.XpCheckButton5.AutoSize = True
        Me.XpCheckButton5.BoxTextSpacing = 3
        Me.XpCheckButton5.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.XpCheckButton5.Location = New System.Drawing.Point(201, 17)
        Me.XpCheckButton5.Name = "XpCheckButton5"
        Me.XpCheckButton5.Size = New System.Drawing.Size(69, 25)
        Me.XpCheckButton5.TabIndex = 25
        Me.XpCheckButton5.Text = "1/4"
        Me.XpCheckButton5.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(5, 0)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(78, 17)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Zoomdruck"
        '
        'frmDrucken5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(673, 882)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.panLine)
        Me.Controls.Add(Me.panOriginal)
        Me.Controls.Add(Me.panAnlagen)
        Me.Controls.Add(Me.panBereich)
        Me.Controls.Add(Me.panSave)
        Me.Controls.Add(Me.panZustell)
        Me.Controls.Add(Me.panMandant)
        Me.Controls.Add(Me.panDrucker)
        Me.Controls.Add(Me.panExemplar)
        Me.Controls.Add(Me.panSchema)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Segoe UI", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmDrucken5"
        Me.Text = "SelvoLio Drucken"
        Me.XpToolBar1.ResumeLayout(False)
        Me.XpToolBar1.PerformLayout()
        Me.panSchema.ResumeLayout(False)
        Me.panSchema.PerformLayout()
        Me.panExemplar.ResumeLayout(False)
        Me.panExemplar.PerformLayout()
        Me.panDrucker.ResumeLayout(False)
        Me.panDrucker.PerformLayout()
        Me.panMandant.ResumeLayout(False)
        Me.panMandant.PerformLayout()
        Me.panZustell.ResumeLayout(False)
        Me.panZustell.PerformLayout()
        Me.panSave.ResumeLayout(False)
        Me.panSave.PerformLayout()
        Me.panBereich.ResumeLayout(False)
        Me.panBereich.PerformLayout()
        Me.panAnlagen.ResumeLayout(False)
        Me.panAnlagen.PerformLayout()
        CType(Me.picAnlage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panOriginal.ResumeLayout(False)
        Me.panOriginal.PerformLayout()
        Me.panLine.ResumeLayout(False)
        Me.panTitle.ResumeLayout(False)
        Me.panTitle.PerformLayout()
        CType(Me.picCancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picEndfass, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
