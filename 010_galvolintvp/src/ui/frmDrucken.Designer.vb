Namespace ui
Partial Class frmDrucken
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDrucken))
        Me.XpToolBar1 = New galvolin.ui.XPToolBar
        Me.ToolStripEinstellungen = New System.Windows.Forms.ToolStripDropDownButton
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WordSchnittstelleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.DruckschemaLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DruckschemaUmbenennenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DruckerlisteaktualisierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabDrucken = New System.Windows.Forms.TabPage
        Me.btnRefreshPrinterList = New System.Windows.Forms.LinkLabel
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.chkSaveDruckdatei = New galvolin.ui.XPCheckButton
        Me.chkSaveEAkte = New galvolin.ui.XPCheckButton
        Me.radDruckenSeitenbereich = New galvolin.ui.XPRadioButton
        Me.radDruckenAlleSeiten = New galvolin.ui.XPRadioButton
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtDruckbereichBis = New System.Windows.Forms.TextBox
        Me.txtDruckbereichVon = New System.Windows.Forms.TextBox
        Me.chkDokumentSpeichern = New galvolin.ui.XPCheckButton
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chkLAbschriftDuplex = New galvolin.ui.XPCheckButton
        Me.chkAbschriftDuplex = New galvolin.ui.XPCheckButton
        Me.chkOriginalDuplex = New galvolin.ui.XPCheckButton
        Me.chkSignetAbschrift = New galvolin.ui.XPCheckButton
        Me.chkSignetOriginal = New galvolin.ui.XPCheckButton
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
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmbAufdruckLAbschrift = New System.Windows.Forms.ComboBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtAnzahlLAbschrift = New System.Windows.Forms.TextBox
        Me.mnuDummy = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DummyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.btnDruckschemaNeu = New System.Windows.Forms.Button
        Me.btnDruckschemaSpeichern = New galvolin.ui.XPButton
        Me.cmbDruckschema = New System.Windows.Forms.ComboBox
        Me.TabAnlagen = New System.Windows.Forms.TabPage
        Me.chkAnlageGesammelt = New galvolin.ui.XPCheckButton
        Me.radAnlageAbschrift = New galvolin.ui.XPRadioButton
        Me.radAnlageOriginal = New galvolin.ui.XPRadioButton
        Me.chkAnlagestempelBemerkung = New galvolin.ui.XPCheckButton
        Me.Egvp1 = New EGVP
        Me.TabEVersand = New System.Windows.Forms.TabPage
        Me.GrpDateibehandlung = New System.Windows.Forms.GroupBox
        Me.chkChngAttachToPDF = New galvolin.ui.XPCheckButton
        Me.chkEinePDF = New galvolin.ui.XPCheckButton
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.chkFaxZusätzlich = New galvolin.ui.XPCheckButton
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.chkVersandPDF = New galvolin.ui.XPCheckButton
        Me.chkVersandText = New galvolin.ui.XPCheckButton
        Me.GrpERV = New System.Windows.Forms.GroupBox
        Me.chkBEA = New galvolin.ui.XPCheckButton
        Me.chkSignaturmappe = New galvolin.ui.XPCheckButton
        Me.picEBrief = New System.Windows.Forms.PictureBox
        Me.chkRAepost = New galvolin.ui.XPCheckButton
        Me.TabAblage = New System.Windows.Forms.TabPage
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.chkAnlageDuplex = New galvolin.ui.XPCheckButton
        Me.Label23 = New System.Windows.Forms.Label
        Me.grpSpeichern = New System.Windows.Forms.GroupBox
        Me.chkSendMandKB = New galvolin.ui.XPCheckButton
        Me.lblMandantSend = New System.Windows.Forms.Label
        Me.chkSendDD = New galvolin.ui.XPCheckButton
        Me.chkSendEAkte = New galvolin.ui.XPCheckButton
        Me.lblKanzlei = New System.Windows.Forms.Label
        Me.grpAbschrift2 = New System.Windows.Forms.GroupBox
        Me.lblVersandweg = New System.Windows.Forms.Label
        Me.optEBrief3 = New galvolin.ui.XPRadioButton
        Me.optEBrief2 = New galvolin.ui.XPRadioButton
        Me.optEBrief1 = New galvolin.ui.XPRadioButton
        Me.cboGrussformel = New galvolin.ui.XPComfo
        Me.cboTextbaustein = New galvolin.ui.XPComfo
        Me.cmbMandanten = New galvolin.ui.XPComfo
        Me.lblPost = New System.Windows.Forms.Label
        Me.lblGF = New System.Windows.Forms.Label
        Me.lblTBS = New System.Windows.Forms.Label
        Me.lblMandant = New System.Windows.Forms.Label
        Me.chkVersandPDF2 = New galvolin.ui.XPCheckButton
        Me.chkVersandText2 = New galvolin.ui.XPCheckButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider
        Me.lblStatus1 = New System.Windows.Forms.Label
        Me.lblStatus2 = New System.Windows.Forms.Label
        Me.XpToolBar1.SuspendLayout()
        Me.XpsAbschluss1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabDrucken.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.mnuDummy.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabAnlagen.SuspendLayout()
        Me.TabEVersand.SuspendLayout()
        Me.GrpDateibehandlung.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GrpERV.SuspendLayout()
        CType(Me.picEBrief, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabAblage.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.grpSpeichern.SuspendLayout()
        Me.grpAbschrift2.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripEinstellungen, Me.ToolStripDropDownButton1})
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.ShowItemToolTips = False
        Me.XpToolBar1.Size = New System.Drawing.Size(553, 26)
        Me.XpToolBar1.TabIndex = 0
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'ToolStripEinstellungen
        '
        Me.ToolStripEinstellungen.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem, Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem, Me.WordSchnittstelleToolStripMenuItem})
        Me.ToolStripEinstellungen.Image = CType(resources.GetObject("ToolStripEinstellungen.Image"), System.Drawing.Image)
        Me.ToolStripEinstellungen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEinstellungen.Name = "ToolStripEinstellungen"
        Me.ToolStripEinstellungen.Size = New System.Drawing.Size(111, 23)
        Me.ToolStripEinstellungen.Text = "Einstellungen"
        '
        'ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem
        '
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Name = "ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem"
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Size = New System.Drawing.Size(372, 22)
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Text = "&Zeichnungen und Textfelder beim Original ausblenden"
        '
        'ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem
        '
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Name = "ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem"
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Size = New System.Drawing.Size(372, 22)
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Text = "Ausblender2"
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Visible = False
        '
        'WordSchnittstelleToolStripMenuItem
        '
        Me.WordSchnittstelleToolStripMenuItem.Name = "WordSchnittstelleToolStripMenuItem"
        Me.WordSchnittstelleToolStripMenuItem.Size = New System.Drawing.Size(372, 22)
        Me.WordSchnittstelleToolStripMenuItem.Text = "Word-Schnittstelle"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DruckschemaLöschenToolStripMenuItem, Me.DruckschemaUmbenennenToolStripMenuItem, Me.DruckerlisteaktualisierenToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(70, 23)
        Me.ToolStripDropDownButton1.Text = "Extras"
        '
        'DruckschemaLöschenToolStripMenuItem
        '
        Me.DruckschemaLöschenToolStripMenuItem.Name = "DruckschemaLöschenToolStripMenuItem"
        Me.DruckschemaLöschenToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.DruckschemaLöschenToolStripMenuItem.Text = "&Druckschema löschen"
        '
        'DruckschemaUmbenennenToolStripMenuItem
        '
        Me.DruckschemaUmbenennenToolStripMenuItem.Name = "DruckschemaUmbenennenToolStripMenuItem"
        Me.DruckschemaUmbenennenToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.DruckschemaUmbenennenToolStripMenuItem.Text = "Druckschema &umbenennen"
        '
        'DruckerlisteaktualisierenToolStripMenuItem
        '
        Me.DruckerlisteaktualisierenToolStripMenuItem.Name = "DruckerlisteaktualisierenToolStripMenuItem"
        Me.DruckerlisteaktualisierenToolStripMenuItem.Size = New System.Drawing.Size(227, 22)
        Me.DruckerlisteaktualisierenToolStripMenuItem.Text = "Druckerliste &aktualisieren"
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Controls.Add(Me.lblStatus2)
        Me.XpsAbschluss1.Controls.Add(Me.lblStatus1)
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 435)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(553, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabDrucken)
        Me.TabControl1.Controls.Add(Me.TabAnlagen)
        Me.TabControl1.Controls.Add(Me.TabEVersand)
        Me.TabControl1.Controls.Add(Me.TabAblage)
        Me.TabControl1.Location = New System.Drawing.Point(0, 31)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(553, 400)
        Me.TabControl1.TabIndex = 3
        '
        'TabDrucken
        '
        Me.TabDrucken.Controls.Add(Me.btnRefreshPrinterList)
        Me.TabDrucken.Controls.Add(Me.GroupBox4)
        Me.TabDrucken.Controls.Add(Me.GroupBox3)
        Me.TabDrucken.Controls.Add(Me.GroupBox2)
        Me.TabDrucken.Controls.Add(Me.GroupBox1)
        Me.TabDrucken.Location = New System.Drawing.Point(4, 22)
        Me.TabDrucken.Name = "TabDrucken"
        Me.TabDrucken.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDrucken.Size = New System.Drawing.Size(545, 374)
        Me.TabDrucken.TabIndex = 0
        Me.TabDrucken.Text = "Drucken"
        Me.TabDrucken.UseVisualStyleBackColor = True
        '
        'btnRefreshPrinterList
        '
        Me.btnRefreshPrinterList.BackColor = System.Drawing.Color.White
        Me.btnRefreshPrinterList.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnRefreshPrinterList.Image = My.Resources.Resources.refresh
        Me.btnRefreshPrinterList.Location = New System.Drawing.Point(476, 2)
        Me.btnRefreshPrinterList.Name = "btnRefreshPrinterList"
        Me.btnRefreshPrinterList.Size = New System.Drawing.Size(20, 22)
        Me.btnRefreshPrinterList.TabIndex = 80
        Me.ToolTip1.SetToolTip(Me.btnRefreshPrinterList, "Druckerliste aktualisieren")
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.chkSaveDruckdatei)
        Me.GroupBox4.Controls.Add(Me.chkSaveEAkte)
        Me.GroupBox4.Controls.Add(Me.radDruckenSeitenbereich)
        Me.GroupBox4.Controls.Add(Me.radDruckenAlleSeiten)
        Me.GroupBox4.Controls.Add(Me.Label27)
        Me.GroupBox4.Controls.Add(Me.txtDruckbereichBis)
        Me.GroupBox4.Controls.Add(Me.txtDruckbereichVon)
        Me.GroupBox4.Controls.Add(Me.chkDokumentSpeichern)
        Me.GroupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 255)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(262, 114)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Optionen"
        '
        'chkSaveDruckdatei
        '
        Me.chkSaveDruckdatei.AutoSize = True
        Me.chkSaveDruckdatei.BoxTextSpacing = 3
        Me.chkSaveDruckdatei.Checked = True
        Me.chkSaveDruckdatei.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSaveDruckdatei.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSaveDruckdatei.Location = New System.Drawing.Point(104, 42)
        Me.chkSaveDruckdatei.Name = "chkSaveDruckdatei"
        Me.chkSaveDruckdatei.Size = New System.Drawing.Size(98, 19)
        Me.chkSaveDruckdatei.TabIndex = 23
        Me.chkSaveDruckdatei.Text = "Druckdatei"
        Me.ToolTip1.SetToolTip(Me.chkSaveDruckdatei, "Diese Einstellung wirkt nur auf das Druckschema und dient als Standardwert für de" & _
                "n nachfolgenden Speicher-Dialog")
        Me.chkSaveDruckdatei.UseVisualStyleBackColor = True
        Me.chkSaveDruckdatei.Visible = False
        '
        'chkSaveEAkte
        '
        Me.chkSaveEAkte.AutoSize = True
        Me.chkSaveEAkte.BoxTextSpacing = 3
        Me.chkSaveEAkte.Checked = True
        Me.chkSaveEAkte.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSaveEAkte.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSaveEAkte.Location = New System.Drawing.Point(24, 42)
        Me.chkSaveEAkte.Name = "chkSaveEAkte"
        Me.chkSaveEAkte.Size = New System.Drawing.Size(78, 19)
        Me.chkSaveEAkte.TabIndex = 22
        Me.chkSaveEAkte.Text = "E-Akte"
        Me.ToolTip1.SetToolTip(Me.chkSaveEAkte, "Diese Einstellung wirkt nur auf das Druckschema und dient als Standardwert für de" & _
                "n nachfolgenden Speicher-Dialog")
        Me.chkSaveEAkte.UseVisualStyleBackColor = True
        Me.chkSaveEAkte.Visible = False
        '
        'radDruckenSeitenbereich
        '
        Me.radDruckenSeitenbereich.AutoSize = True
        Me.radDruckenSeitenbereich.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.radDruckenSeitenbereich.Location = New System.Drawing.Point(6, 87)
        Me.radDruckenSeitenbereich.Name = "radDruckenSeitenbereich"
        Me.radDruckenSeitenbereich.Size = New System.Drawing.Size(117, 19)
        Me.radDruckenSeitenbereich.TabIndex = 3
        Me.radDruckenSeitenbereich.Text = "Seitenbe&reich von"
        Me.radDruckenSeitenbereich.UseVisualStyleBackColor = True
        '
        'radDruckenAlleSeiten
        '
        Me.radDruckenAlleSeiten.AutoSize = True
        Me.radDruckenAlleSeiten.Checked = True
        Me.radDruckenAlleSeiten.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.radDruckenAlleSeiten.Location = New System.Drawing.Point(6, 65)
        Me.radDruckenAlleSeiten.Name = "radDruckenAlleSeiten"
        Me.radDruckenAlleSeiten.Size = New System.Drawing.Size(123, 19)
        Me.radDruckenAlleSeiten.TabIndex = 2
        Me.radDruckenAlleSeiten.TabStop = True
        Me.radDruckenAlleSeiten.Text = "&Alle Seiten drucken"
        Me.radDruckenAlleSeiten.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label27.Location = New System.Drawing.Point(166, 89)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(20, 13)
        Me.Label27.TabIndex = 21
        Me.Label27.Text = "b&is"
        '
        'txtDruckbereichBis
        '
        Me.txtDruckbereichBis.Enabled = False
        Me.txtDruckbereichBis.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtDruckbereichBis.Location = New System.Drawing.Point(192, 86)
        Me.txtDruckbereichBis.Name = "txtDruckbereichBis"
        Me.txtDruckbereichBis.Size = New System.Drawing.Size(33, 20)
        Me.txtDruckbereichBis.TabIndex = 5
        '
        'txtDruckbereichVon
        '
        Me.txtDruckbereichVon.Enabled = False
        Me.txtDruckbereichVon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtDruckbereichVon.Location = New System.Drawing.Point(127, 86)
        Me.txtDruckbereichVon.Name = "txtDruckbereichVon"
        Me.txtDruckbereichVon.Size = New System.Drawing.Size(33, 20)
        Me.txtDruckbereichVon.TabIndex = 4
        '
        'chkDokumentSpeichern
        '
        Me.chkDokumentSpeichern.AutoSize = True
        Me.chkDokumentSpeichern.BoxTextSpacing = 3
        Me.chkDokumentSpeichern.Checked = True
        Me.chkDokumentSpeichern.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkDokumentSpeichern.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkDokumentSpeichern.Location = New System.Drawing.Point(6, 19)
        Me.chkDokumentSpeichern.Name = "chkDokumentSpeichern"
        Me.chkDokumentSpeichern.Size = New System.Drawing.Size(144, 19)
        Me.chkDokumentSpeichern.TabIndex = 1
        Me.chkDokumentSpeichern.Text = "&Dokument speichern"
        Me.chkDokumentSpeichern.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.chkLAbschriftDuplex)
        Me.GroupBox3.Controls.Add(Me.chkAbschriftDuplex)
        Me.GroupBox3.Controls.Add(Me.chkOriginalDuplex)
        Me.GroupBox3.Controls.Add(Me.chkSignetAbschrift)
        Me.GroupBox3.Controls.Add(Me.chkSignetOriginal)
        Me.GroupBox3.Controls.Add(Me.chkMarkLAbschrift)
        Me.GroupBox3.Controls.Add(Me.chkSignetLAbschrift)
        Me.GroupBox3.Controls.Add(Me.chkLAbschriftDuplexF)
        Me.GroupBox3.Controls.Add(Me.chkLAbschriftDuplexS1)
        Me.GroupBox3.Controls.Add(Me.cmbSchachtFolgeLAbschrift)
        Me.GroupBox3.Controls.Add(Me.cmbSchachtS1LAbschrift)
        Me.GroupBox3.Controls.Add(Me.lblLAbschriftSchachtF)
        Me.GroupBox3.Controls.Add(Me.lblLAbschriftSchachtS1)
        Me.GroupBox3.Controls.Add(Me.cmbDruckerLAbschrift)
        Me.GroupBox3.Controls.Add(Me.Label25)
        Me.GroupBox3.Controls.Add(Me.Label26)
        Me.GroupBox3.Controls.Add(Me.chkAbschriftDuplexF)
        Me.GroupBox3.Controls.Add(Me.chkAbschriftDuplexS1)
        Me.GroupBox3.Controls.Add(Me.cmbSchachtFolgeAbschrift)
        Me.GroupBox3.Controls.Add(Me.cmbSchachtS1Abschrift)
        Me.GroupBox3.Controls.Add(Me.lblAbschriftSchachtF)
        Me.GroupBox3.Controls.Add(Me.lblAbschriftSchachtS1)
        Me.GroupBox3.Controls.Add(Me.cmbDruckerAbschrift)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.chkOriginalDuplexF)
        Me.GroupBox3.Controls.Add(Me.chkOriginalDuplexS1)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.cmbSchachtFolgeOriginal)
        Me.GroupBox3.Controls.Add(Me.cmbSchachtS1Original)
        Me.GroupBox3.Controls.Add(Me.lblOriginalSchachtF)
        Me.GroupBox3.Controls.Add(Me.lblOriginalSchachtS1)
        Me.GroupBox3.Controls.Add(Me.cmbDruckerOriginal)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Label10)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(274, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(262, 363)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Drucker und Druckkombinationen"
        '
        'chkLAbschriftDuplex
        '
        Me.chkLAbschriftDuplex.BoxTextSpacing = 3
        Me.chkLAbschriftDuplex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkLAbschriftDuplex.Location = New System.Drawing.Point(229, 272)
        Me.chkLAbschriftDuplex.Name = "chkLAbschriftDuplex"
        Me.chkLAbschriftDuplex.Size = New System.Drawing.Size(16, 16)
        Me.chkLAbschriftDuplex.TabIndex = 35
        Me.chkLAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkAbschriftDuplex
        '
        Me.chkAbschriftDuplex.BoxTextSpacing = 3
        Me.chkAbschriftDuplex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAbschriftDuplex.Location = New System.Drawing.Point(229, 157)
        Me.chkAbschriftDuplex.Name = "chkAbschriftDuplex"
        Me.chkAbschriftDuplex.Size = New System.Drawing.Size(17, 16)
        Me.chkAbschriftDuplex.TabIndex = 23
        Me.chkAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplex
        '
        Me.chkOriginalDuplex.BoxTextSpacing = 3
        Me.chkOriginalDuplex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkOriginalDuplex.Location = New System.Drawing.Point(229, 39)
        Me.chkOriginalDuplex.Name = "chkOriginalDuplex"
        Me.chkOriginalDuplex.Size = New System.Drawing.Size(35, 16)
        Me.chkOriginalDuplex.TabIndex = 10
        Me.chkOriginalDuplex.UseVisualStyleBackColor = True
        '
        'chkSignetAbschrift
        '
        Me.chkSignetAbschrift.AutoSize = True
        Me.chkSignetAbschrift.BoxTextSpacing = 3
        Me.chkSignetAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSignetAbschrift.Location = New System.Drawing.Point(153, 131)
        Me.chkSignetAbschrift.Name = "chkSignetAbschrift"
        Me.chkSignetAbschrift.Size = New System.Drawing.Size(79, 19)
        Me.chkSignetAbschrift.TabIndex = 17
        Me.chkSignetAbschrift.Text = " Si&gnet"
        Me.chkSignetAbschrift.UseVisualStyleBackColor = True
        '
        'chkSignetOriginal
        '
        Me.chkSignetOriginal.AutoSize = True
        Me.chkSignetOriginal.BoxTextSpacing = 3
        Me.chkSignetOriginal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSignetOriginal.Location = New System.Drawing.Point(70, 15)
        Me.chkSignetOriginal.Name = "chkSignetOriginal"
        Me.chkSignetOriginal.Size = New System.Drawing.Size(79, 19)
        Me.chkSignetOriginal.TabIndex = 3
        Me.chkSignetOriginal.Text = " &Signet"
        Me.chkSignetOriginal.UseVisualStyleBackColor = True
        '
        'chkMarkLAbschrift
        '
        Me.chkMarkLAbschrift.AutoSize = True
        Me.chkMarkLAbschrift.BoxTextSpacing = 3
        Me.chkMarkLAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkMarkLAbschrift.Location = New System.Drawing.Point(177, 247)
        Me.chkMarkLAbschrift.Name = "chkMarkLAbschrift"
        Me.chkMarkLAbschrift.Size = New System.Drawing.Size(99, 19)
        Me.chkMarkLAbschrift.TabIndex = 29
        Me.chkMarkLAbschrift.Text = "&Markierung"
        Me.chkMarkLAbschrift.UseVisualStyleBackColor = True
        '
        'chkSignetLAbschrift
        '
        Me.chkSignetLAbschrift.AutoSize = True
        Me.chkSignetLAbschrift.BoxTextSpacing = 3
        Me.chkSignetLAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSignetLAbschrift.Location = New System.Drawing.Point(114, 247)
        Me.chkSignetLAbschrift.Name = "chkSignetLAbschrift"
        Me.chkSignetLAbschrift.Size = New System.Drawing.Size(79, 19)
        Me.chkSignetLAbschrift.TabIndex = 28
        Me.chkSignetLAbschrift.Text = " Sig&net"
        Me.chkSignetLAbschrift.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplexF
        '
        Me.chkLAbschriftDuplexF.BoxTextSpacing = 3
        Me.chkLAbschriftDuplexF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkLAbschriftDuplexF.Location = New System.Drawing.Point(229, 326)
        Me.chkLAbschriftDuplexF.Name = "chkLAbschriftDuplexF"
        Me.chkLAbschriftDuplexF.Size = New System.Drawing.Size(17, 16)
        Me.chkLAbschriftDuplexF.TabIndex = 37
        Me.chkLAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplexS1
        '
        Me.chkLAbschriftDuplexS1.BoxTextSpacing = 3
        Me.chkLAbschriftDuplexS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkLAbschriftDuplexS1.Location = New System.Drawing.Point(229, 299)
        Me.chkLAbschriftDuplexS1.Name = "chkLAbschriftDuplexS1"
        Me.chkLAbschriftDuplexS1.Size = New System.Drawing.Size(16, 16)
        Me.chkLAbschriftDuplexS1.TabIndex = 36
        Me.chkLAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeLAbschrift
        '
        Me.cmbSchachtFolgeLAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeLAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbSchachtFolgeLAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeLAbschrift.Location = New System.Drawing.Point(78, 323)
        Me.cmbSchachtFolgeLAbschrift.Name = "cmbSchachtFolgeLAbschrift"
        Me.cmbSchachtFolgeLAbschrift.Size = New System.Drawing.Size(131, 21)
        Me.cmbSchachtFolgeLAbschrift.TabIndex = 34
        Me.cmbSchachtFolgeLAbschrift.Tag = "OnlyPrinterSettings"
        '
        'cmbSchachtS1LAbschrift
        '
        Me.cmbSchachtS1LAbschrift.DropDownWidth = 48
        Me.cmbSchachtS1LAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbSchachtS1LAbschrift.FormattingEnabled = True
        Me.cmbSchachtS1LAbschrift.Location = New System.Drawing.Point(78, 296)
        Me.cmbSchachtS1LAbschrift.Name = "cmbSchachtS1LAbschrift"
        Me.cmbSchachtS1LAbschrift.Size = New System.Drawing.Size(131, 21)
        Me.cmbSchachtS1LAbschrift.TabIndex = 32
        Me.cmbSchachtS1LAbschrift.Tag = "OnlyPrinterSettings"
        '
        'lblLAbschriftSchachtF
        '
        Me.lblLAbschriftSchachtF.AutoSize = True
        Me.lblLAbschriftSchachtF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblLAbschriftSchachtF.Location = New System.Drawing.Point(6, 326)
        Me.lblLAbschriftSchachtF.Name = "lblLAbschriftSchachtF"
        Me.lblLAbschriftSchachtF.Size = New System.Drawing.Size(61, 13)
        Me.lblLAbschriftSchachtF.TabIndex = 33
        Me.lblLAbschriftSchachtF.Text = "Fo&lgeseiten"
        '
        'lblLAbschriftSchachtS1
        '
        Me.lblLAbschriftSchachtS1.AutoSize = True
        Me.lblLAbschriftSchachtS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblLAbschriftSchachtS1.Location = New System.Drawing.Point(6, 299)
        Me.lblLAbschriftSchachtS1.Name = "lblLAbschriftSchachtS1"
        Me.lblLAbschriftSchachtS1.Size = New System.Drawing.Size(43, 13)
        Me.lblLAbschriftSchachtS1.TabIndex = 31
        Me.lblLAbschriftSchachtS1.Text = "1. Sei&te"
        '
        'cmbDruckerLAbschrift
        '
        Me.cmbDruckerLAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerLAbschrift.DropDownWidth = 48
        Me.cmbDruckerLAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbDruckerLAbschrift.FormattingEnabled = True
        Me.cmbDruckerLAbschrift.Location = New System.Drawing.Point(9, 269)
        Me.cmbDruckerLAbschrift.Name = "cmbDruckerLAbschrift"
        Me.cmbDruckerLAbschrift.Size = New System.Drawing.Size(200, 21)
        Me.cmbDruckerLAbschrift.TabIndex = 30
        Me.cmbDruckerLAbschrift.Tag = "OnlyPrinterSettings"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label25.Location = New System.Drawing.Point(28, 247)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(80, 13)
        Me.Label25.TabIndex = 27
        Me.Label25.Text = "Letzte Abschrift"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(6, 247)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(22, 13)
        Me.Label26.TabIndex = 26
        Me.Label26.Text = "LA"
        '
        'chkAbschriftDuplexF
        '
        Me.chkAbschriftDuplexF.BoxTextSpacing = 3
        Me.chkAbschriftDuplexF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAbschriftDuplexF.Location = New System.Drawing.Point(229, 211)
        Me.chkAbschriftDuplexF.Name = "chkAbschriftDuplexF"
        Me.chkAbschriftDuplexF.Size = New System.Drawing.Size(17, 16)
        Me.chkAbschriftDuplexF.TabIndex = 25
        Me.chkAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkAbschriftDuplexS1
        '
        Me.chkAbschriftDuplexS1.BoxTextSpacing = 3
        Me.chkAbschriftDuplexS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAbschriftDuplexS1.Location = New System.Drawing.Point(229, 184)
        Me.chkAbschriftDuplexS1.Name = "chkAbschriftDuplexS1"
        Me.chkAbschriftDuplexS1.Size = New System.Drawing.Size(17, 16)
        Me.chkAbschriftDuplexS1.TabIndex = 24
        Me.chkAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeAbschrift
        '
        Me.cmbSchachtFolgeAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbSchachtFolgeAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeAbschrift.Location = New System.Drawing.Point(78, 208)
        Me.cmbSchachtFolgeAbschrift.Name = "cmbSchachtFolgeAbschrift"
        Me.cmbSchachtFolgeAbschrift.Size = New System.Drawing.Size(131, 21)
        Me.cmbSchachtFolgeAbschrift.TabIndex = 22
        Me.cmbSchachtFolgeAbschrift.Tag = "OnlyPrinterSettings"
        '
        'cmbSchachtS1Abschrift
        '
        Me.cmbSchachtS1Abschrift.DropDownWidth = 48
        Me.cmbSchachtS1Abschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbSchachtS1Abschrift.FormattingEnabled = True
        Me.cmbSchachtS1Abschrift.Location = New System.Drawing.Point(78, 181)
        Me.cmbSchachtS1Abschrift.Name = "cmbSchachtS1Abschrift"
        Me.cmbSchachtS1Abschrift.Size = New System.Drawing.Size(131, 21)
        Me.cmbSchachtS1Abschrift.TabIndex = 20
        Me.cmbSchachtS1Abschrift.Tag = "OnlyPrinterSettings"
        '
        'lblAbschriftSchachtF
        '
        Me.lblAbschriftSchachtF.AutoSize = True
        Me.lblAbschriftSchachtF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblAbschriftSchachtF.Location = New System.Drawing.Point(6, 211)
        Me.lblAbschriftSchachtF.Name = "lblAbschriftSchachtF"
        Me.lblAbschriftSchachtF.Size = New System.Drawing.Size(61, 13)
        Me.lblAbschriftSchachtF.TabIndex = 21
        Me.lblAbschriftSchachtF.Text = "F&olgeseiten"
        '
        'lblAbschriftSchachtS1
        '
        Me.lblAbschriftSchachtS1.AutoSize = True
        Me.lblAbschriftSchachtS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblAbschriftSchachtS1.Location = New System.Drawing.Point(6, 184)
        Me.lblAbschriftSchachtS1.Name = "lblAbschriftSchachtS1"
        Me.lblAbschriftSchachtS1.Size = New System.Drawing.Size(43, 13)
        Me.lblAbschriftSchachtS1.TabIndex = 19
        Me.lblAbschriftSchachtS1.Text = "1. S&eite"
        '
        'cmbDruckerAbschrift
        '
        Me.cmbDruckerAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerAbschrift.DropDownWidth = 48
        Me.cmbDruckerAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbDruckerAbschrift.FormattingEnabled = True
        Me.cmbDruckerAbschrift.Location = New System.Drawing.Point(9, 154)
        Me.cmbDruckerAbschrift.Name = "cmbDruckerAbschrift"
        Me.cmbDruckerAbschrift.Size = New System.Drawing.Size(200, 21)
        Me.cmbDruckerAbschrift.TabIndex = 18
        Me.cmbDruckerAbschrift.Tag = "OnlyPrinterSettings"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label17.Location = New System.Drawing.Point(104, 132)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(43, 13)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "Entwurf"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(89, 132)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(15, 13)
        Me.Label18.TabIndex = 15
        Me.Label18.Text = "E"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label15.Location = New System.Drawing.Point(21, 132)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(68, 13)
        Me.Label15.TabIndex = 14
        Me.Label15.Text = "Abschriften /"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(6, 132)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(15, 13)
        Me.Label16.TabIndex = 13
        Me.Label16.Text = "A"
        '
        'chkOriginalDuplexF
        '
        Me.chkOriginalDuplexF.BoxTextSpacing = 3
        Me.chkOriginalDuplexF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkOriginalDuplexF.Location = New System.Drawing.Point(229, 93)
        Me.chkOriginalDuplexF.Name = "chkOriginalDuplexF"
        Me.chkOriginalDuplexF.Size = New System.Drawing.Size(16, 16)
        Me.chkOriginalDuplexF.TabIndex = 12
        Me.chkOriginalDuplexF.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplexS1
        '
        Me.chkOriginalDuplexS1.BoxTextSpacing = 3
        Me.chkOriginalDuplexS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkOriginalDuplexS1.Location = New System.Drawing.Point(229, 66)
        Me.chkOriginalDuplexS1.Name = "chkOriginalDuplexS1"
        Me.chkOriginalDuplexS1.Size = New System.Drawing.Size(16, 16)
        Me.chkOriginalDuplexS1.TabIndex = 11
        Me.chkOriginalDuplexS1.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label14.Location = New System.Drawing.Point(217, 17)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(40, 13)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "Duplex"
        '
        'cmbSchachtFolgeOriginal
        '
        Me.cmbSchachtFolgeOriginal.DropDownWidth = 45
        Me.cmbSchachtFolgeOriginal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbSchachtFolgeOriginal.FormattingEnabled = True
        Me.cmbSchachtFolgeOriginal.Location = New System.Drawing.Point(78, 90)
        Me.cmbSchachtFolgeOriginal.Name = "cmbSchachtFolgeOriginal"
        Me.cmbSchachtFolgeOriginal.Size = New System.Drawing.Size(131, 21)
        Me.cmbSchachtFolgeOriginal.TabIndex = 9
        Me.cmbSchachtFolgeOriginal.Tag = "OnlyPrinterSettings"
        '
        'cmbSchachtS1Original
        '
        Me.cmbSchachtS1Original.DropDownWidth = 45
        Me.cmbSchachtS1Original.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbSchachtS1Original.FormattingEnabled = True
        Me.cmbSchachtS1Original.Location = New System.Drawing.Point(78, 63)
        Me.cmbSchachtS1Original.Name = "cmbSchachtS1Original"
        Me.cmbSchachtS1Original.Size = New System.Drawing.Size(131, 21)
        Me.cmbSchachtS1Original.TabIndex = 7
        Me.cmbSchachtS1Original.Tag = "OnlyPrinterSettings"
        '
        'lblOriginalSchachtF
        '
        Me.lblOriginalSchachtF.AutoSize = True
        Me.lblOriginalSchachtF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblOriginalSchachtF.Location = New System.Drawing.Point(6, 93)
        Me.lblOriginalSchachtF.Name = "lblOriginalSchachtF"
        Me.lblOriginalSchachtF.Size = New System.Drawing.Size(61, 13)
        Me.lblOriginalSchachtF.TabIndex = 8
        Me.lblOriginalSchachtF.Text = "&Folgeseiten"
        '
        'lblOriginalSchachtS1
        '
        Me.lblOriginalSchachtS1.AutoSize = True
        Me.lblOriginalSchachtS1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.lblOriginalSchachtS1.Location = New System.Drawing.Point(6, 66)
        Me.lblOriginalSchachtS1.Name = "lblOriginalSchachtS1"
        Me.lblOriginalSchachtS1.Size = New System.Drawing.Size(43, 13)
        Me.lblOriginalSchachtS1.TabIndex = 6
        Me.lblOriginalSchachtS1.Text = "&1. Seite"
        '
        'cmbDruckerOriginal
        '
        Me.cmbDruckerOriginal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerOriginal.DropDownWidth = 45
        Me.cmbDruckerOriginal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbDruckerOriginal.FormattingEnabled = True
        Me.cmbDruckerOriginal.Location = New System.Drawing.Point(9, 36)
        Me.cmbDruckerOriginal.Name = "cmbDruckerOriginal"
        Me.cmbDruckerOriginal.Size = New System.Drawing.Size(200, 21)
        Me.cmbDruckerOriginal.TabIndex = 5
        Me.cmbDruckerOriginal.Tag = "OnlyPrinterSettings"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label11.Location = New System.Drawing.Point(22, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(42, 13)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "Original"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(6, 16)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(16, 13)
        Me.Label10.TabIndex = 1
        Me.Label10.Text = "O"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmbAufdruckLAbschrift)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.txtAnzahlLAbschrift)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.txtAnzahlEntwurf)
        Me.GroupBox2.Controls.Add(Me.cmbAufdruckAbschrift)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.txtAnzahlAbschriftFrei)
        Me.GroupBox2.Controls.Add(Me.chkAufdruckAbschrift)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.txtAnzahlAbschrift)
        Me.GroupBox2.Controls.Add(Me.chkAufdruckBeglaubigteAbschrift)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.txtAnzahlBeglaubigteAbschrift)
        Me.GroupBox2.Controls.Add(Me.chkAufdruckOriginal)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.txtAnzahlOriginal)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.Location = New System.Drawing.Point(6, 67)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(262, 182)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Druckexemplare / Aufdruck"
        '
        'cmbAufdruckLAbschrift
        '
        Me.cmbAufdruckLAbschrift.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAufdruckLAbschrift.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAufdruckLAbschrift.DropDownWidth = 47
        Me.cmbAufdruckLAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbAufdruckLAbschrift.FormattingEnabled = True
        Me.cmbAufdruckLAbschrift.Location = New System.Drawing.Point(82, 149)
        Me.cmbAufdruckLAbschrift.Name = "cmbAufdruckLAbschrift"
        Me.cmbAufdruckLAbschrift.Size = New System.Drawing.Size(162, 21)
        Me.cmbAufdruckLAbschrift.TabIndex = 20
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(45, 153)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(22, 13)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "LA"
        '
        'txtAnzahlLAbschrift
        '
        Me.txtAnzahlLAbschrift.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlLAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtAnzahlLAbschrift.Location = New System.Drawing.Point(6, 150)
        Me.txtAnzahlLAbschrift.Name = "txtAnzahlLAbschrift"
        Me.txtAnzahlLAbschrift.Size = New System.Drawing.Size(33, 20)
        Me.txtAnzahlLAbschrift.TabIndex = 18
        '
        'mnuDummy
        '
        Me.mnuDummy.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DummyToolStripMenuItem})
        Me.mnuDummy.Name = "mnuDummy"
        Me.mnuDummy.Size = New System.Drawing.Size(118, 26)
        '
        'DummyToolStripMenuItem
        '
        Me.DummyToolStripMenuItem.Name = "DummyToolStripMenuItem"
        Me.DummyToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.DummyToolStripMenuItem.Text = "Dummy"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label7.Location = New System.Drawing.Point(79, 125)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(43, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Entwurf"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(45, 125)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(15, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "E"
        '
        'txtAnzahlEntwurf
        '
        Me.txtAnzahlEntwurf.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlEntwurf.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtAnzahlEntwurf.Location = New System.Drawing.Point(6, 122)
        Me.txtAnzahlEntwurf.Name = "txtAnzahlEntwurf"
        Me.txtAnzahlEntwurf.Size = New System.Drawing.Size(33, 20)
        Me.txtAnzahlEntwurf.TabIndex = 15
        '
        'cmbAufdruckAbschrift
        '
        Me.cmbAufdruckAbschrift.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAufdruckAbschrift.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAufdruckAbschrift.DropDownWidth = 47
        Me.cmbAufdruckAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cmbAufdruckAbschrift.FormattingEnabled = True
        Me.cmbAufdruckAbschrift.Location = New System.Drawing.Point(82, 96)
        Me.cmbAufdruckAbschrift.Name = "cmbAufdruckAbschrift"
        Me.cmbAufdruckAbschrift.Size = New System.Drawing.Size(162, 21)
        Me.cmbAufdruckAbschrift.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(45, 100)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "A"
        '
        'txtAnzahlAbschriftFrei
        '
        Me.txtAnzahlAbschriftFrei.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlAbschriftFrei.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtAnzahlAbschriftFrei.Location = New System.Drawing.Point(6, 96)
        Me.txtAnzahlAbschriftFrei.Name = "txtAnzahlAbschriftFrei"
        Me.txtAnzahlAbschriftFrei.Size = New System.Drawing.Size(33, 20)
        Me.txtAnzahlAbschriftFrei.TabIndex = 9
        '
        'chkAufdruckAbschrift
        '
        Me.chkAufdruckAbschrift.AutoSize = True
        Me.chkAufdruckAbschrift.BoxTextSpacing = 3
        Me.chkAufdruckAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAufdruckAbschrift.Location = New System.Drawing.Point(82, 72)
        Me.chkAufdruckAbschrift.Name = "chkAufdruckAbschrift"
        Me.chkAufdruckAbschrift.Size = New System.Drawing.Size(97, 19)
        Me.chkAufdruckAbschrift.TabIndex = 8
        Me.chkAufdruckAbschrift.Text = """Abs&chrift"""
        Me.chkAufdruckAbschrift.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(45, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "A"
        '
        'txtAnzahlAbschrift
        '
        Me.txtAnzahlAbschrift.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtAnzahlAbschrift.Location = New System.Drawing.Point(6, 70)
        Me.txtAnzahlAbschrift.Name = "txtAnzahlAbschrift"
        Me.txtAnzahlAbschrift.Size = New System.Drawing.Size(33, 20)
        Me.txtAnzahlAbschrift.TabIndex = 6
        '
        'chkAufdruckBeglaubigteAbschrift
        '
        Me.chkAufdruckBeglaubigteAbschrift.AutoSize = True
        Me.chkAufdruckBeglaubigteAbschrift.BoxTextSpacing = 3
        Me.chkAufdruckBeglaubigteAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAufdruckBeglaubigteAbschrift.Location = New System.Drawing.Point(82, 46)
        Me.chkAufdruckBeglaubigteAbschrift.Name = "chkAufdruckBeglaubigteAbschrift"
        Me.chkAufdruckBeglaubigteAbschrift.Size = New System.Drawing.Size(156, 19)
        Me.chkAufdruckBeglaubigteAbschrift.TabIndex = 5
        Me.chkAufdruckBeglaubigteAbschrift.Text = """&Beglaubigte Abschrift"""
        Me.chkAufdruckBeglaubigteAbschrift.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(46, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(15, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "A"
        '
        'txtAnzahlBeglaubigteAbschrift
        '
        Me.txtAnzahlBeglaubigteAbschrift.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlBeglaubigteAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtAnzahlBeglaubigteAbschrift.Location = New System.Drawing.Point(6, 44)
        Me.txtAnzahlBeglaubigteAbschrift.Name = "txtAnzahlBeglaubigteAbschrift"
        Me.txtAnzahlBeglaubigteAbschrift.Size = New System.Drawing.Size(33, 20)
        Me.txtAnzahlBeglaubigteAbschrift.TabIndex = 3
        '
        'chkAufdruckOriginal
        '
        Me.chkAufdruckOriginal.AutoSize = True
        Me.chkAufdruckOriginal.BoxTextSpacing = 3
        Me.chkAufdruckOriginal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAufdruckOriginal.Location = New System.Drawing.Point(82, 21)
        Me.chkAufdruckOriginal.Name = "chkAufdruckOriginal"
        Me.chkAufdruckOriginal.Size = New System.Drawing.Size(91, 19)
        Me.chkAufdruckOriginal.TabIndex = 2
        Me.chkAufdruckOriginal.Text = """&Original"""
        Me.chkAufdruckOriginal.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(45, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "O"
        '
        'txtAnzahlOriginal
        '
        Me.txtAnzahlOriginal.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlOriginal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.txtAnzahlOriginal.Location = New System.Drawing.Point(6, 19)
        Me.txtAnzahlOriginal.Name = "txtAnzahlOriginal"
        Me.txtAnzahlOriginal.Size = New System.Drawing.Size(33, 20)
        Me.txtAnzahlOriginal.TabIndex = 0
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnDruckschemaNeu)
        Me.GroupBox1.Controls.Add(Me.btnDruckschemaSpeichern)
        Me.GroupBox1.Controls.Add(Me.cmbDruckschema)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(262, 55)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Druckschema"
        '
        'btnDruckschemaNeu
        '
        Me.btnDruckschemaNeu.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDruckschemaNeu.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDruckschemaNeu.Location = New System.Drawing.Point(184, 19)
        Me.btnDruckschemaNeu.Name = "btnDruckschemaNeu"
        Me.btnDruckschemaNeu.Size = New System.Drawing.Size(41, 25)
        Me.btnDruckschemaNeu.TabIndex = 21
        Me.btnDruckschemaNeu.Text = "&Neu"
        Me.btnDruckschemaNeu.UseVisualStyleBackColor = True
        '
        'btnDruckschemaSpeichern
        '
        Me.btnDruckschemaSpeichern.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDruckschemaSpeichern.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnDruckschemaSpeichern.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnDruckschemaSpeichern.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnDruckschemaSpeichern.Location = New System.Drawing.Point(231, 19)
        Me.btnDruckschemaSpeichern.Name = "btnDruckschemaSpeichern"
        Me.btnDruckschemaSpeichern.Size = New System.Drawing.Size(25, 25)
        Me.btnDruckschemaSpeichern.StandardButtonMitText = False
        Me.btnDruckschemaSpeichern.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Diskette
        Me.btnDruckschemaSpeichern.TabIndex = 2
        Me.btnDruckschemaSpeichern.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnDruckschemaSpeichern.UseMnemonic = False
        Me.btnDruckschemaSpeichern.UseVisualStyleBackColor = True
        '
        'cmbDruckschema
        '
        Me.cmbDruckschema.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbDruckschema.DropDownWidth = 47
        Me.cmbDruckschema.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDruckschema.FormattingEnabled = True
        Me.cmbDruckschema.Location = New System.Drawing.Point(6, 19)
        Me.cmbDruckschema.Name = "cmbDruckschema"
        Me.cmbDruckschema.Size = New System.Drawing.Size(172, 21)
        Me.cmbDruckschema.TabIndex = 0
        '
        'TabAnlagen
        '
        Me.TabAnlagen.Controls.Add(Me.chkAnlageGesammelt)
        Me.TabAnlagen.Controls.Add(Me.radAnlageAbschrift)
        Me.TabAnlagen.Controls.Add(Me.radAnlageOriginal)
        Me.TabAnlagen.Controls.Add(Me.chkAnlagestempelBemerkung)
        Me.TabAnlagen.Controls.Add(Me.Egvp1)
        Me.TabAnlagen.Location = New System.Drawing.Point(4, 22)
        Me.TabAnlagen.Name = "TabAnlagen"
        Me.TabAnlagen.Padding = New System.Windows.Forms.Padding(3)
        Me.TabAnlagen.Size = New System.Drawing.Size(545, 374)
        Me.TabAnlagen.TabIndex = 1
        Me.TabAnlagen.Text = "Anlage-Dateien"
        Me.TabAnlagen.UseVisualStyleBackColor = True
        '
        'chkAnlageGesammelt
        '
        Me.chkAnlageGesammelt.AutoSize = True
        Me.chkAnlageGesammelt.BoxTextSpacing = 3
        Me.chkAnlageGesammelt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAnlageGesammelt.Location = New System.Drawing.Point(260, 351)
        Me.chkAnlageGesammelt.Name = "chkAnlageGesammelt"
        Me.chkAnlageGesammelt.Size = New System.Drawing.Size(98, 19)
        Me.chkAnlageGesammelt.TabIndex = 11
        Me.chkAnlageGesammelt.Text = "&Gesammelt"
        Me.chkAnlageGesammelt.UseVisualStyleBackColor = True
        '
        'radAnlageAbschrift
        '
        Me.radAnlageAbschrift.AutoSize = True
        Me.radAnlageAbschrift.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.radAnlageAbschrift.Location = New System.Drawing.Point(446, 350)
        Me.radAnlageAbschrift.Name = "radAnlageAbschrift"
        Me.radAnlageAbschrift.Size = New System.Drawing.Size(91, 19)
        Me.radAnlageAbschrift.TabIndex = 9
        Me.radAnlageAbschrift.Text = "wie &Abschrift"
        Me.radAnlageAbschrift.UseVisualStyleBackColor = True
        '
        'radAnlageOriginal
        '
        Me.radAnlageOriginal.AutoSize = True
        Me.radAnlageOriginal.Checked = True
        Me.radAnlageOriginal.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.radAnlageOriginal.Location = New System.Drawing.Point(361, 350)
        Me.radAnlageOriginal.Name = "radAnlageOriginal"
        Me.radAnlageOriginal.Size = New System.Drawing.Size(85, 19)
        Me.radAnlageOriginal.TabIndex = 8
        Me.radAnlageOriginal.TabStop = True
        Me.radAnlageOriginal.Text = "wie &Original"
        Me.radAnlageOriginal.UseVisualStyleBackColor = True
        '
        'chkAnlagestempelBemerkung
        '
        Me.chkAnlagestempelBemerkung.AutoSize = True
        Me.chkAnlagestempelBemerkung.BoxTextSpacing = 3
        Me.chkAnlagestempelBemerkung.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAnlagestempelBemerkung.Location = New System.Drawing.Point(17, 351)
        Me.chkAnlagestempelBemerkung.Name = "chkAnlagestempelBemerkung"
        Me.chkAnlagestempelBemerkung.Size = New System.Drawing.Size(244, 19)
        Me.chkAnlagestempelBemerkung.TabIndex = 12
        Me.chkAnlagestempelBemerkung.Text = "&Bemerkung als Anlagestempel verwenden"
        Me.chkAnlagestempelBemerkung.UseVisualStyleBackColor = True
        '
        'Egvp1
        '
        Me.Egvp1.AktenNrControlVisible = False
        Me.Egvp1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Egvp1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Egvp1.BackColor = System.Drawing.Color.Transparent
        Me.Egvp1.CommandString = ""
        Me.Egvp1.DocumentRows = 17
        Me.Egvp1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Egvp1.FrameCaption = " "
        Me.Egvp1.FrameStyle = 4
        Me.Egvp1.GridColumns = CType(((((GridColumnType.Datei Or GridColumnType.Bemerkung) _
                    Or GridColumnType.Datum) _
                    Or GridColumnType.Druck) _
                    Or GridColumnType.Kopien), GridColumnType)
        Me.Egvp1.Location = New System.Drawing.Point(8, 6)
        Me.Egvp1.Margin = New System.Windows.Forms.Padding(0)
        Me.Egvp1.Name = "Egvp1"
        Me.Egvp1.PrintAttachment = False
        Me.Egvp1.SaveInEAkte = False
        Me.Egvp1.ShowFrame = True
        Me.Egvp1.Size = New System.Drawing.Size(531, 335)
        Me.Egvp1.TabIndex = 0
        Me.Egvp1.UsePrintSavePreselections = False
        '
        'TabEVersand
        '
        Me.TabEVersand.Controls.Add(Me.GrpDateibehandlung)
        Me.TabEVersand.Controls.Add(Me.GroupBox8)
        Me.TabEVersand.Controls.Add(Me.GroupBox7)
        Me.TabEVersand.Controls.Add(Me.GrpERV)
        Me.TabEVersand.Location = New System.Drawing.Point(4, 22)
        Me.TabEVersand.Name = "TabEVersand"
        Me.TabEVersand.Size = New System.Drawing.Size(545, 374)
        Me.TabEVersand.TabIndex = 2
        Me.TabEVersand.Text = "E-Versand"
        Me.TabEVersand.UseVisualStyleBackColor = True
        '
        'GrpDateibehandlung
        '
        Me.GrpDateibehandlung.Controls.Add(Me.chkChngAttachToPDF)
        Me.GrpDateibehandlung.Controls.Add(Me.chkEinePDF)
        Me.GrpDateibehandlung.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GrpDateibehandlung.Location = New System.Drawing.Point(8, 183)
        Me.GrpDateibehandlung.Name = "GrpDateibehandlung"
        Me.GrpDateibehandlung.Size = New System.Drawing.Size(529, 67)
        Me.GrpDateibehandlung.TabIndex = 3
        Me.GrpDateibehandlung.TabStop = False
        Me.GrpDateibehandlung.Text = "Dateibehandlung"
        Me.GrpDateibehandlung.Visible = False
        '
        'chkChngAttachToPDF
        '
        Me.chkChngAttachToPDF.AutoSize = True
        Me.chkChngAttachToPDF.BoxTextSpacing = 3
        Me.chkChngAttachToPDF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkChngAttachToPDF.Location = New System.Drawing.Point(8, 19)
        Me.chkChngAttachToPDF.Name = "chkChngAttachToPDF"
        Me.chkChngAttachToPDF.Size = New System.Drawing.Size(323, 19)
        Me.chkChngAttachToPDF.TabIndex = 28
        Me.chkChngAttachToPDF.Text = "Anlagen für elektronischen Rechtsverkehr in PDF wandeln"
        Me.chkChngAttachToPDF.UseVisualStyleBackColor = True
        '
        'chkEinePDF
        '
        Me.chkEinePDF.AutoSize = True
        Me.chkEinePDF.BoxTextSpacing = 3
        Me.chkEinePDF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkEinePDF.Location = New System.Drawing.Point(8, 42)
        Me.chkEinePDF.Name = "chkEinePDF"
        Me.chkEinePDF.Size = New System.Drawing.Size(334, 19)
        Me.chkEinePDF.TabIndex = 29
        Me.chkEinePDF.Text = "Dokument und Anlagen zu einer PDF-Datei zusammenfassen"
        Me.chkEinePDF.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.chkFaxZusätzlich)
        Me.GroupBox8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox8.Location = New System.Drawing.Point(8, 130)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(529, 47)
        Me.GroupBox8.TabIndex = 2
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Faxversand"
        '
        'chkFaxZusätzlich
        '
        Me.chkFaxZusätzlich.AutoSize = True
        Me.chkFaxZusätzlich.BoxTextSpacing = 3
        Me.chkFaxZusätzlich.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkFaxZusätzlich.Location = New System.Drawing.Point(8, 19)
        Me.chkFaxZusätzlich.Name = "chkFaxZusätzlich"
        Me.chkFaxZusätzlich.Size = New System.Drawing.Size(168, 19)
        Me.chkFaxZusätzlich.TabIndex = 28
        Me.chkFaxZusätzlich.Text = "&Original zusätzlich per Fax"
        Me.chkFaxZusätzlich.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.chkVersandPDF)
        Me.GroupBox7.Controls.Add(Me.chkVersandText)
        Me.GroupBox7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox7.Location = New System.Drawing.Point(8, 74)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(529, 50)
        Me.GroupBox7.TabIndex = 1
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Abschrift an Empfänger/Mandanten"
        '
        'chkVersandPDF
        '
        Me.chkVersandPDF.AutoSize = True
        Me.chkVersandPDF.BoxTextSpacing = 3
        Me.chkVersandPDF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkVersandPDF.Location = New System.Drawing.Point(140, 19)
        Me.chkVersandPDF.Name = "chkVersandPDF"
        Me.chkVersandPDF.Size = New System.Drawing.Size(125, 19)
        Me.chkVersandPDF.TabIndex = 26
        Me.chkVersandPDF.Text = "Versand als &PDF"
        Me.chkVersandPDF.UseVisualStyleBackColor = True
        '
        'chkVersandText
        '
        Me.chkVersandText.AutoSize = True
        Me.chkVersandText.BoxTextSpacing = 3
        Me.chkVersandText.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkVersandText.Location = New System.Drawing.Point(6, 19)
        Me.chkVersandText.Name = "chkVersandText"
        Me.chkVersandText.Size = New System.Drawing.Size(148, 19)
        Me.chkVersandText.TabIndex = 25
        Me.chkVersandText.Text = "Versand als &Textdatei"
        Me.chkVersandText.UseVisualStyleBackColor = True
        '
        'GrpERV
        '
        Me.GrpERV.Controls.Add(Me.chkBEA)
        Me.GrpERV.Controls.Add(Me.chkSignaturmappe)
        Me.GrpERV.Controls.Add(Me.picEBrief)
        Me.GrpERV.Controls.Add(Me.chkRAepost)
        Me.GrpERV.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GrpERV.Location = New System.Drawing.Point(8, 13)
        Me.GrpERV.Name = "GrpERV"
        Me.GrpERV.Size = New System.Drawing.Size(529, 55)
        Me.GrpERV.TabIndex = 0
        Me.GrpERV.TabStop = False
        Me.GrpERV.Text = "Elektronischer Rechtsverkehr"
        '
        'chkBEA
        '
        Me.chkBEA.AutoSize = True
        Me.chkBEA.BoxTextSpacing = 3
        Me.chkBEA.Font = New System.Drawing.Font("Arial", 10.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkBEA.ForeColor = System.Drawing.Color.SteelBlue
        Me.chkBEA.Location = New System.Drawing.Point(305, 24)
        Me.chkBEA.Name = "chkBEA"
        Me.chkBEA.Size = New System.Drawing.Size(125, 22)
        Me.chkBEA.TabIndex = 69
        Me.chkBEA.Text = "beA Ordner"
        Me.chkBEA.UseVisualStyleBackColor = True
        Me.chkBEA.Visible = False
        '
        'chkSignaturmappe
        '
        Me.chkSignaturmappe.AutoSize = True
        Me.chkSignaturmappe.BoxTextSpacing = 3
        Me.chkSignaturmappe.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSignaturmappe.Location = New System.Drawing.Point(6, 24)
        Me.chkSignaturmappe.Name = "chkSignaturmappe"
        Me.chkSignaturmappe.Size = New System.Drawing.Size(115, 19)
        Me.chkSignaturmappe.TabIndex = 68
        Me.chkSignaturmappe.Text = "&Signaturordner"
        Me.chkSignaturmappe.UseVisualStyleBackColor = True
        '
        'picEBrief
        '
        Me.picEBrief.Image = CType(resources.GetObject("picEBrief.Image"), System.Drawing.Image)
        Me.picEBrief.Location = New System.Drawing.Point(155, 20)
        Me.picEBrief.Name = "picEBrief"
        Me.picEBrief.Size = New System.Drawing.Size(105, 25)
        Me.picEBrief.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picEBrief.TabIndex = 67
        Me.picEBrief.TabStop = False
        '
        'chkRAepost
        '
        Me.chkRAepost.AutoSize = True
        Me.chkRAepost.BoxTextSpacing = 3
        Me.chkRAepost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkRAepost.Location = New System.Drawing.Point(140, 24)
        Me.chkRAepost.Name = "chkRAepost"
        Me.chkRAepost.Size = New System.Drawing.Size(49, 19)
        Me.chkRAepost.TabIndex = 66
        Me.chkRAepost.Text = " "
        Me.chkRAepost.UseVisualStyleBackColor = True
        '
        'TabAblage
        '
        Me.TabAblage.Controls.Add(Me.GroupBox5)
        Me.TabAblage.Controls.Add(Me.grpSpeichern)
        Me.TabAblage.Controls.Add(Me.grpAbschrift2)
        Me.TabAblage.Location = New System.Drawing.Point(4, 22)
        Me.TabAblage.Name = "TabAblage"
        Me.TabAblage.Size = New System.Drawing.Size(545, 374)
        Me.TabAblage.TabIndex = 3
        Me.TabAblage.Text = "ABLAGE"
        Me.TabAblage.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chkAnlageDuplex)
        Me.GroupBox5.Controls.Add(Me.Label23)
        Me.GroupBox5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 19)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(529, 80)
        Me.GroupBox5.TabIndex = 2
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Anlagen-Optionen"
        '
        'chkAnlageDuplex
        '
        Me.chkAnlageDuplex.AutoSize = True
        Me.chkAnlageDuplex.BoxTextSpacing = 3
        Me.chkAnlageDuplex.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkAnlageDuplex.Location = New System.Drawing.Point(115, 47)
        Me.chkAnlageDuplex.Name = "chkAnlageDuplex"
        Me.chkAnlageDuplex.Size = New System.Drawing.Size(79, 19)
        Me.chkAnlageDuplex.TabIndex = 10
        Me.chkAnlageDuplex.Text = "Duplex"
        Me.chkAnlageDuplex.UseVisualStyleBackColor = True
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label23.Location = New System.Drawing.Point(6, 26)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(88, 13)
        Me.Label23.TabIndex = 7
        Me.Label23.Text = "Anlagen drucken"
        '
        'grpSpeichern
        '
        Me.grpSpeichern.Controls.Add(Me.chkSendMandKB)
        Me.grpSpeichern.Controls.Add(Me.lblMandantSend)
        Me.grpSpeichern.Controls.Add(Me.chkSendDD)
        Me.grpSpeichern.Controls.Add(Me.chkSendEAkte)
        Me.grpSpeichern.Controls.Add(Me.lblKanzlei)
        Me.grpSpeichern.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpSpeichern.Location = New System.Drawing.Point(8, 280)
        Me.grpSpeichern.Name = "grpSpeichern"
        Me.grpSpeichern.Size = New System.Drawing.Size(262, 91)
        Me.grpSpeichern.TabIndex = 1
        Me.grpSpeichern.TabStop = False
        Me.grpSpeichern.Text = "Dokument senden an"
        '
        'chkSendMandKB
        '
        Me.chkSendMandKB.AutoSize = True
        Me.chkSendMandKB.BoxTextSpacing = 3
        Me.chkSendMandKB.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSendMandKB.Location = New System.Drawing.Point(9, 68)
        Me.chkSendMandKB.Name = "chkSendMandKB"
        Me.chkSendMandKB.Size = New System.Drawing.Size(103, 19)
        Me.chkSendMandKB.TabIndex = 31
        Me.chkSendMandKB.Text = "mit Kurzbrief"
        Me.chkSendMandKB.UseVisualStyleBackColor = True
        '
        'lblMandantSend
        '
        Me.lblMandantSend.AutoSize = True
        Me.lblMandantSend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMandantSend.Location = New System.Drawing.Point(6, 52)
        Me.lblMandantSend.Name = "lblMandantSend"
        Me.lblMandantSend.Size = New System.Drawing.Size(56, 13)
        Me.lblMandantSend.TabIndex = 30
        Me.lblMandantSend.Text = "Mandant"
        '
        'chkSendDD
        '
        Me.chkSendDD.AutoSize = True
        Me.chkSendDD.BoxTextSpacing = 3
        Me.chkSendDD.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSendDD.Location = New System.Drawing.Point(86, 32)
        Me.chkSendDD.Name = "chkSendDD"
        Me.chkSendDD.Size = New System.Drawing.Size(168, 19)
        Me.chkSendDD.TabIndex = 29
        Me.chkSendDD.Text = "Speicherndialog anzeigen"
        Me.chkSendDD.UseVisualStyleBackColor = True
        '
        'chkSendEAkte
        '
        Me.chkSendEAkte.AutoSize = True
        Me.chkSendEAkte.BoxTextSpacing = 3
        Me.chkSendEAkte.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkSendEAkte.Location = New System.Drawing.Point(9, 32)
        Me.chkSendEAkte.Name = "chkSendEAkte"
        Me.chkSendEAkte.Size = New System.Drawing.Size(78, 19)
        Me.chkSendEAkte.TabIndex = 28
        Me.chkSendEAkte.Text = "E-Akte"
        Me.chkSendEAkte.UseVisualStyleBackColor = True
        '
        'lblKanzlei
        '
        Me.lblKanzlei.AutoSize = True
        Me.lblKanzlei.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKanzlei.Location = New System.Drawing.Point(6, 16)
        Me.lblKanzlei.Name = "lblKanzlei"
        Me.lblKanzlei.Size = New System.Drawing.Size(48, 13)
        Me.lblKanzlei.TabIndex = 0
        Me.lblKanzlei.Text = "Kanzlei"
        '
        'grpAbschrift2
        '
        Me.grpAbschrift2.Controls.Add(Me.lblVersandweg)
        Me.grpAbschrift2.Controls.Add(Me.optEBrief3)
        Me.grpAbschrift2.Controls.Add(Me.optEBrief2)
        Me.grpAbschrift2.Controls.Add(Me.optEBrief1)
        Me.grpAbschrift2.Controls.Add(Me.cboGrussformel)
        Me.grpAbschrift2.Controls.Add(Me.cboTextbaustein)
        Me.grpAbschrift2.Controls.Add(Me.cmbMandanten)
        Me.grpAbschrift2.Controls.Add(Me.lblPost)
        Me.grpAbschrift2.Controls.Add(Me.lblGF)
        Me.grpAbschrift2.Controls.Add(Me.lblTBS)
        Me.grpAbschrift2.Controls.Add(Me.lblMandant)
        Me.grpAbschrift2.Controls.Add(Me.chkVersandPDF2)
        Me.grpAbschrift2.Controls.Add(Me.chkVersandText2)
        Me.grpAbschrift2.Controls.Add(Me.Label5)
        Me.grpAbschrift2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAbschrift2.Location = New System.Drawing.Point(8, 105)
        Me.grpAbschrift2.Name = "grpAbschrift2"
        Me.grpAbschrift2.Size = New System.Drawing.Size(529, 169)
        Me.grpAbschrift2.TabIndex = 0
        Me.grpAbschrift2.TabStop = False
        Me.grpAbschrift2.Text = "Abschrift"
        '
        'lblVersandweg
        '
        Me.lblVersandweg.AutoSize = True
        Me.lblVersandweg.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersandweg.Location = New System.Drawing.Point(428, 142)
        Me.lblVersandweg.Name = "lblVersandweg"
        Me.lblVersandweg.Size = New System.Drawing.Size(76, 13)
        Me.lblVersandweg.TabIndex = 40
        Me.lblVersandweg.Text = "E-Versandweg"
        Me.lblVersandweg.Visible = False
        '
        'optEBrief3
        '
        Me.optEBrief3.AutoSize = True
        Me.optEBrief3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.optEBrief3.Location = New System.Drawing.Point(333, 138)
        Me.optEBrief3.Name = "optEBrief3"
        Me.optEBrief3.Size = New System.Drawing.Size(60, 19)
        Me.optEBrief3.TabIndex = 39
        Me.optEBrief3.Text = "E-Mail"
        Me.optEBrief3.UseVisualStyleBackColor = True
        '
        'optEBrief2
        '
        Me.optEBrief2.AutoSize = True
        Me.optEBrief2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.optEBrief2.Location = New System.Drawing.Point(183, 138)
        Me.optEBrief2.Name = "optEBrief2"
        Me.optEBrief2.Size = New System.Drawing.Size(126, 19)
        Me.optEBrief2.TabIndex = 38
        Me.optEBrief2.Text = "E-Brief verschlüsselt"
        Me.optEBrief2.UseVisualStyleBackColor = True
        '
        'optEBrief1
        '
        Me.optEBrief1.AutoSize = True
        Me.optEBrief1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.optEBrief1.Location = New System.Drawing.Point(96, 138)
        Me.optEBrief1.Name = "optEBrief1"
        Me.optEBrief1.Size = New System.Drawing.Size(62, 19)
        Me.optEBrief1.TabIndex = 37
        Me.optEBrief1.Text = "E-Brief"
        Me.optEBrief1.UseVisualStyleBackColor = True
        '
        'cboGrussformel
        '
        Me.cboGrussformel.AfterEditFindOldEntryInColNr = 0
        Me.cboGrussformel.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboGrussformel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboGrussformel.DropDownWidth = 300
        Me.cboGrussformel.ErsterEintragLeer = True
        Me.cboGrussformel.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboGrussformel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboGrussformel.IntegralHeight = False
        Me.cboGrussformel.Location = New System.Drawing.Point(96, 107)
        Me.cboGrussformel.Margin = New System.Windows.Forms.Padding(0)
        Me.cboGrussformel.Maske = galvolin.common.contracts.XPMasken.aktuell
        Me.cboGrussformel.Name = "cboGrussformel"
        Me.cboGrussformel.Size = New System.Drawing.Size(418, 21)
        Me.cboGrussformel.TabIndex = 36
        Me.cboGrussformel.TabStopButton = False
        Me.cboGrussformel.Ziffernwahl = True
        '
        'cboTextbaustein
        '
        Me.cboTextbaustein.AfterEditFindOldEntryInColNr = 0
        Me.cboTextbaustein.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cboTextbaustein.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTextbaustein.DropDownWidth = 300
        Me.cboTextbaustein.ErsterEintragLeer = True
        Me.cboTextbaustein.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboTextbaustein.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboTextbaustein.IntegralHeight = False
        Me.cboTextbaustein.Location = New System.Drawing.Point(96, 81)
        Me.cboTextbaustein.Margin = New System.Windows.Forms.Padding(0)
        Me.cboTextbaustein.Maske = galvolin.common.contracts.XPMasken.outLDTbaustein
        Me.cboTextbaustein.Name = "cboTextbaustein"
        Me.cboTextbaustein.Size = New System.Drawing.Size(418, 21)
        Me.cboTextbaustein.TabIndex = 35
        Me.cboTextbaustein.Ziffernwahl = True
        '
        'cmbMandanten
        '
        Me.cmbMandanten.AfterEditFindOldEntryInColNr = 0
        Me.cmbMandanten.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbMandanten.DropDownWidth = 300
        Me.cmbMandanten.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbMandanten.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbMandanten.IntegralHeight = False
        Me.cmbMandanten.Location = New System.Drawing.Point(96, 55)
        Me.cmbMandanten.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbMandanten.MultiSelect = True
        Me.cmbMandanten.Name = "cmbMandanten"
        Me.cmbMandanten.Size = New System.Drawing.Size(418, 21)
        Me.cmbMandanten.TabIndex = 34
        '
        'lblPost
        '
        Me.lblPost.AutoSize = True
        Me.lblPost.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPost.Location = New System.Drawing.Point(6, 140)
        Me.lblPost.Name = "lblPost"
        Me.lblPost.Size = New System.Drawing.Size(72, 13)
        Me.lblPost.TabIndex = 33
        Me.lblPost.Text = "Postausgang:"
        '
        'lblGF
        '
        Me.lblGF.AutoSize = True
        Me.lblGF.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGF.Location = New System.Drawing.Point(6, 112)
        Me.lblGF.Name = "lblGF"
        Me.lblGF.Size = New System.Drawing.Size(61, 13)
        Me.lblGF.TabIndex = 31
        Me.lblGF.Text = "Grußformel:"
        '
        'lblTBS
        '
        Me.lblTBS.AutoSize = True
        Me.lblTBS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTBS.Location = New System.Drawing.Point(6, 86)
        Me.lblTBS.Name = "lblTBS"
        Me.lblTBS.Size = New System.Drawing.Size(71, 13)
        Me.lblTBS.TabIndex = 30
        Me.lblTBS.Text = "Textbaustein:"
        '
        'lblMandant
        '
        Me.lblMandant.AutoSize = True
        Me.lblMandant.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMandant.Location = New System.Drawing.Point(6, 60)
        Me.lblMandant.Name = "lblMandant"
        Me.lblMandant.Size = New System.Drawing.Size(68, 13)
        Me.lblMandant.TabIndex = 29
        Me.lblMandant.Text = "An Mandant:"
        '
        'chkVersandPDF2
        '
        Me.chkVersandPDF2.AutoSize = True
        Me.chkVersandPDF2.BoxTextSpacing = 3
        Me.chkVersandPDF2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkVersandPDF2.Location = New System.Drawing.Point(240, 23)
        Me.chkVersandPDF2.Name = "chkVersandPDF2"
        Me.chkVersandPDF2.Size = New System.Drawing.Size(125, 19)
        Me.chkVersandPDF2.TabIndex = 28
        Me.chkVersandPDF2.Text = "Versand als &PDF"
        Me.chkVersandPDF2.UseVisualStyleBackColor = True
        '
        'chkVersandText2
        '
        Me.chkVersandText2.AutoSize = True
        Me.chkVersandText2.BoxTextSpacing = 3
        Me.chkVersandText2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.chkVersandText2.Location = New System.Drawing.Point(96, 23)
        Me.chkVersandText2.Name = "chkVersandText2"
        Me.chkVersandText2.Size = New System.Drawing.Size(148, 19)
        Me.chkVersandText2.TabIndex = 27
        Me.chkVersandText2.Text = "Versand als &Textdatei"
        Me.chkVersandText2.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(74, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "An Empfänger"
        '
        'lblStatus1
        '
        Me.lblStatus1.AutoSize = True
        Me.lblStatus1.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus1.Location = New System.Drawing.Point(13, 0)
        Me.lblStatus1.Name = "lblStatus1"
        Me.lblStatus1.Size = New System.Drawing.Size(46, 13)
        Me.lblStatus1.TabIndex = 10004
        Me.lblStatus1.Text = "Status 1"
        Me.lblStatus1.Visible = False
        '
        'lblStatus2
        '
        Me.lblStatus2.AutoSize = True
        Me.lblStatus2.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus2.Location = New System.Drawing.Point(13, 16)
        Me.lblStatus2.Name = "lblStatus2"
        Me.lblStatus2.Size = New System.Drawing.Size(46, 13)
        Me.lblStatus2.TabIndex = 10005
        Me.lblStatus2.Text = "Status 2"
        Me.lblStatus2.Visible = False
        '
        'frmDrucken
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(553, 470)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDrucken"
        Me.Text = "SELVOLIO Drucken"
        Me.XpToolBar1.ResumeLayout(False)
        Me.XpToolBar1.PerformLayout()
        Me.XpsAbschluss1.ResumeLayout(False)
        Me.XpsAbschluss1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabDrucken.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.mnuDummy.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabAnlagen.ResumeLayout(False)
        Me.TabAnlagen.PerformLayout()
        Me.TabEVersand.ResumeLayout(False)
        Me.GrpDateibehandlung.ResumeLayout(False)
        Me.GrpDateibehandlung.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GrpERV.ResumeLayout(False)
        Me.GrpERV.PerformLayout()
        CType(Me.picEBrief, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabAblage.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.grpSpeichern.ResumeLayout(False)
        Me.grpSpeichern.PerformLayout()
        Me.grpAbschrift2.ResumeLayout(False)
        Me.grpAbschrift2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
