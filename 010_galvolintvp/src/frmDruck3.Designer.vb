Imports talrevik.central.generic.output
Imports talrevik.central.user.interface.components
Imports talrevik.business.documentmanager
Imports System.Drawing.Printing
Imports galvolin.trace
Imports galvolin.global.utils

Partial Class frmDruck3
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDruck3))
        Me.XpToolBar1 = New galvolin.ui.XPToolBar
        Me.ToolStripEinstellungen = New System.Windows.Forms.ToolStripDropDownButton
        Me.WordSchnittstelleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.DruckschemaLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DruckschemaUmbenennenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
        Me.TabZoom = New System.Windows.Forms.TabPage
        Me.panZoom = New System.Windows.Forms.Panel
        Me.chkZoomA4 = New galvolin.ui.XPCheckButton
        Me.chkZoomA2 = New galvolin.ui.XPCheckButton
        Me.chkZoomO4 = New galvolin.ui.XPCheckButton
        Me.chkZoomO2 = New galvolin.ui.XPCheckButton
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblPanZoom = New System.Windows.Forms.Label
        Me.TabDrucken = New System.Windows.Forms.TabPage
        Me.panSchema = New System.Windows.Forms.Panel
        Me.btnDruckschemaSpeichern = New galvolin.ui.XPButton
        Me.btnDruckschemaNeu = New galvolin.ui.XPButton
        Me.cmbDruckschema = New System.Windows.Forms.ComboBox
        Me.lblPanSchema = New System.Windows.Forms.Label
        Me.panSave = New System.Windows.Forms.Panel
        Me.chkSaveOrdner = New galvolin.ui.XPCheckButton
        Me.chkSaveDruckdatei = New galvolin.ui.XPCheckButton
        Me.chkSaveEAkte = New galvolin.ui.XPCheckButton
        Me.chkDokumentSpeichern = New galvolin.ui.XPCheckButton
        Me.lblPanSave = New System.Windows.Forms.Label
        Me.panDrucker = New System.Windows.Forms.Panel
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
        Me.chkOperFax = New galvolin.ui.XPCheckButton
        Me.chkFaxZusaetzlich = New galvolin.ui.XPCheckButton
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
        Me.panBereich = New System.Windows.Forms.Panel
        Me.radDruckenSeitenbereich = New galvolin.ui.XPRadioButton
        Me.radDruckenAlleSeiten = New galvolin.ui.XPRadioButton
        Me.Label27 = New System.Windows.Forms.Label
        Me.txtDruckbereichBis = New System.Windows.Forms.TextBox
        Me.txtDruckbereichVon = New System.Windows.Forms.TextBox
        Me.lblPanBereich = New System.Windows.Forms.Label
        Me.grpExemplar = New System.Windows.Forms.GroupBox
        Me.grpKBmandant = New System.Windows.Forms.GroupBox
        Me.chkAbsMmKB = New galvolin.ui.XPCheckButton
        Me.chkAufdruckAbsKB = New galvolin.ui.XPCheckButton
        Me.txtAnzAmKB = New System.Windows.Forms.TextBox
        Me.mnuDummy = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.grpZustellRA = New System.Windows.Forms.GroupBox
        Me.optZA1 = New galvolin.ui.XPRadioButton
        Me.optZA2 = New galvolin.ui.XPRadioButton
        Me.chkAutoZustell = New galvolin.ui.XPCheckButton
        Me.chkEB = New galvolin.ui.XPCheckButton
        Me.chkAufdruckBeglAbsAnwalt = New galvolin.ui.XPCheckButton
        Me.txtAnzahlZustellAnschreiben = New System.Windows.Forms.TextBox
        Me.XPComboAZ = New galvolin.ui.XPCombo
        Me.cmbAufdruckLAbschrift = New System.Windows.Forms.ComboBox
        Me.chkAufdruckBeglaubigteAbschrift = New galvolin.ui.XPCheckButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtAnzahlBeglaubigteAbschrift = New System.Windows.Forms.TextBox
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
        Me.chkAufdruckOriginal = New galvolin.ui.XPCheckButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtAnzahlOriginal = New System.Windows.Forms.TextBox
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabAnlagen = New System.Windows.Forms.TabPage
        Me.chkAnlagestempelBemerkung = New galvolin.ui.XPCheckButton
        Me.chkAnlageGesammelt = New galvolin.ui.XPCheckButton
        Me.radAnlageAbschrift = New galvolin.ui.XPRadioButton
        Me.radAnlageOriginal = New galvolin.ui.XPRadioButton
        Me.Egvp1 = New EGVP
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.XPrintDocument1 = New XPrintDocument
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider
        Me.XpToolBar1.SuspendLayout()
        Me.TabZoom.SuspendLayout()
        Me.panZoom.SuspendLayout()
        Me.TabDrucken.SuspendLayout()
        Me.panSchema.SuspendLayout()
        Me.panSave.SuspendLayout()
        Me.panDrucker.SuspendLayout()
        Me.panBereich.SuspendLayout()
        Me.grpExemplar.SuspendLayout()
        Me.grpKBmandant.SuspendLayout()
        Me.grpZustellRA.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabAnlagen.SuspendLayout()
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
        Me.XpToolBar1.Size = New System.Drawing.Size(643, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'ToolStripEinstellungen
        '
        Me.ToolStripEinstellungen.BackColor = System.Drawing.Color.White
        Me.ToolStripEinstellungen.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WordSchnittstelleToolStripMenuItem, Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem})
        Me.ToolStripEinstellungen.Image = CType(resources.GetObject("ToolStripEinstellungen.Image"), System.Drawing.Image)
        Me.ToolStripEinstellungen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripEinstellungen.Name = "ToolStripEinstellungen"
        Me.ToolStripEinstellungen.Size = New System.Drawing.Size(111, 23)
        Me.ToolStripEinstellungen.Text = "Einstellungen"
        '
        'WordSchnittstelleToolStripMenuItem
        '
        Me.WordSchnittstelleToolStripMenuItem.Name = "WordSchnittstelleToolStripMenuItem"
        Me.WordSchnittstelleToolStripMenuItem.Size = New System.Drawing.Size(372, 22)
        Me.WordSchnittstelleToolStripMenuItem.Text = "Word-Schnittstelle"
        '
        'ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem
        '
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Name = "ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem"
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Size = New System.Drawing.Size(372, 22)
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Text = "&Zeichnungen und Textfelder beim Original ausblenden"
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DruckschemaLöschenToolStripMenuItem, Me.DruckschemaUmbenennenToolStripMenuItem})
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
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 643)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(643, 35)
        Me.XpsAbschluss1.TabIndex = 5
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'TabZoom
        '
        Me.TabZoom.BackColor = System.Drawing.SystemColors.Window
        Me.TabZoom.Controls.Add(Me.panZoom)
        Me.TabZoom.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabZoom.Location = New System.Drawing.Point(4, 22)
        Me.TabZoom.Name = "TabZoom"
        Me.TabZoom.Padding = New System.Windows.Forms.Padding(3)
        Me.TabZoom.Size = New System.Drawing.Size(635, 589)
        Me.TabZoom.TabIndex = 4
        Me.TabZoom.Text = "Zoom"
        '
        'panZoom
        '
        Me.panZoom.Controls.Add(Me.chkZoomA4)
        Me.panZoom.Controls.Add(Me.chkZoomA2)
        Me.panZoom.Controls.Add(Me.chkZoomO4)
        Me.panZoom.Controls.Add(Me.chkZoomO2)
        Me.panZoom.Controls.Add(Me.Label9)
        Me.panZoom.Controls.Add(Me.Label5)
        Me.panZoom.Controls.Add(Me.lblPanZoom)
        Me.panZoom.Location = New System.Drawing.Point(8, 6)
        Me.panZoom.Name = "panZoom"
        Me.panZoom.Size = New System.Drawing.Size(528, 98)
        Me.panZoom.TabIndex = 1
        '
        'chkZoomA4
        '
        Me.chkZoomA4.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkZoomA4.Location = New System.Drawing.Point(216, 60)
        Me.chkZoomA4.Name = "chkZoomA4"
        Me.chkZoomA4.Size = New System.Drawing.Size(80, 25)
        Me.chkZoomA4.TabIndex = 15
        Me.chkZoomA4.Text = " 1/4"
        Me.chkZoomA4.UseVisualStyleBackColor = True
        '
        'chkZoomA2
        '
        Me.chkZoomA2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkZoomA2.Location = New System.Drawing.Point(116, 60)
        Me.chkZoomA2.Name = "chkZoomA2"
        Me.chkZoomA2.Size = New System.Drawing.Size(80, 25)
        Me.chkZoomA2.TabIndex = 14
        Me.chkZoomA2.Text = " 1/2"
        Me.chkZoomA2.UseVisualStyleBackColor = True
        '
        'chkZoomO4
        '
        Me.chkZoomO4.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkZoomO4.Location = New System.Drawing.Point(216, 29)
        Me.chkZoomO4.Name = "chkZoomO4"
        Me.chkZoomO4.Size = New System.Drawing.Size(80, 25)
        Me.chkZoomO4.TabIndex = 13
        Me.chkZoomO4.Text = " 1/4"
        Me.chkZoomO4.UseVisualStyleBackColor = True
        '
        'chkZoomO2
        '
        Me.chkZoomO2.AutoSize = True
        Me.chkZoomO2.BoxTextSpacing = 3
        Me.chkZoomO2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkZoomO2.Location = New System.Drawing.Point(116, 29)
        Me.chkZoomO2.Name = "chkZoomO2"
        Me.chkZoomO2.Size = New System.Drawing.Size(73, 25)
        Me.chkZoomO2.TabIndex = 12
        Me.chkZoomO2.Text = " 1/2"
        Me.chkZoomO2.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(5, 64)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(78, 19)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "Abschriften"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(5, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(57, 19)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Original"
        '
        'lblPanZoom
        '
        Me.lblPanZoom.AutoSize = True
        Me.lblPanZoom.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanZoom.Location = New System.Drawing.Point(6, 0)
        Me.lblPanZoom.Name = "lblPanZoom"
        Me.lblPanZoom.Size = New System.Drawing.Size(78, 17)
        Me.lblPanZoom.TabIndex = 0
        Me.lblPanZoom.Text = "Zoomdruck"
        '
        'TabDrucken
        '
        Me.TabDrucken.BackColor = System.Drawing.SystemColors.Window
        Me.TabDrucken.Controls.Add(Me.panSchema)
        Me.TabDrucken.Controls.Add(Me.panSave)
        Me.TabDrucken.Controls.Add(Me.panDrucker)
        Me.TabDrucken.Controls.Add(Me.panBereich)
        Me.TabDrucken.Controls.Add(Me.grpExemplar)
        Me.TabDrucken.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabDrucken.Location = New System.Drawing.Point(4, 22)
        Me.TabDrucken.Name = "TabDrucken"
        Me.TabDrucken.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDrucken.Size = New System.Drawing.Size(635, 589)
        Me.TabDrucken.TabIndex = 0
        Me.TabDrucken.Text = "Drucken"
        '
        'panSchema
        '
        Me.panSchema.BackColor = System.Drawing.Color.White
        Me.panSchema.Controls.Add(Me.btnDruckschemaSpeichern)
        Me.panSchema.Controls.Add(Me.btnDruckschemaNeu)
        Me.panSchema.Controls.Add(Me.cmbDruckschema)
        Me.panSchema.Controls.Add(Me.lblPanSchema)
        Me.panSchema.Location = New System.Drawing.Point(6, 6)
        Me.panSchema.Name = "panSchema"
        Me.panSchema.Size = New System.Drawing.Size(333, 57)
        Me.panSchema.TabIndex = 8
        '
        'btnDruckschemaSpeichern
        '
        Me.btnDruckschemaSpeichern.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDruckschemaSpeichern.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnDruckschemaSpeichern.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDruckschemaSpeichern.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnDruckschemaSpeichern.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.btnDruckschemaSpeichern.Location = New System.Drawing.Point(292, 25)
        Me.btnDruckschemaSpeichern.Name = "btnDruckschemaSpeichern"
        Me.btnDruckschemaSpeichern.Size = New System.Drawing.Size(25, 25)
        Me.btnDruckschemaSpeichern.StandardButtonMitText = False
        Me.btnDruckschemaSpeichern.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Diskette
        Me.btnDruckschemaSpeichern.TabIndex = 5
        Me.btnDruckschemaSpeichern.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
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
        Me.btnDruckschemaNeu.Location = New System.Drawing.Point(230, 25)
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
        Me.cmbDruckschema.Location = New System.Drawing.Point(7, 25)
        Me.cmbDruckschema.Name = "cmbDruckschema"
        Me.cmbDruckschema.Size = New System.Drawing.Size(217, 25)
        Me.cmbDruckschema.TabIndex = 3
        '
        'lblPanSchema
        '
        Me.lblPanSchema.AutoSize = True
        Me.lblPanSchema.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanSchema.Location = New System.Drawing.Point(6, 0)
        Me.lblPanSchema.Name = "lblPanSchema"
        Me.lblPanSchema.Size = New System.Drawing.Size(90, 17)
        Me.lblPanSchema.TabIndex = 0
        Me.lblPanSchema.Text = "Druckschema"
        '
        'panSave
        '
        Me.panSave.BackColor = System.Drawing.Color.White
        Me.panSave.Controls.Add(Me.chkSaveOrdner)
        Me.panSave.Controls.Add(Me.chkSaveDruckdatei)
        Me.panSave.Controls.Add(Me.chkSaveEAkte)
        Me.panSave.Controls.Add(Me.chkDokumentSpeichern)
        Me.panSave.Controls.Add(Me.lblPanSave)
        Me.panSave.Location = New System.Drawing.Point(13, 477)
        Me.panSave.Name = "panSave"
        Me.panSave.Size = New System.Drawing.Size(320, 104)
        Me.panSave.TabIndex = 7
        '
        'chkSaveOrdner
        '
        Me.chkSaveOrdner.AutoSize = True
        Me.chkSaveOrdner.BoxTextSpacing = 3
        Me.chkSaveOrdner.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSaveOrdner.Location = New System.Drawing.Point(119, 77)
        Me.chkSaveOrdner.Name = "chkSaveOrdner"
        Me.chkSaveOrdner.Size = New System.Drawing.Size(167, 25)
        Me.chkSaveOrdner.TabIndex = 28
        Me.chkSaveOrdner.Text = " Ordner/Dateiname"
        Me.chkSaveOrdner.UseVisualStyleBackColor = True
        '
        'chkSaveDruckdatei
        '
        Me.chkSaveDruckdatei.AutoSize = True
        Me.chkSaveDruckdatei.BoxTextSpacing = 3
        Me.chkSaveDruckdatei.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSaveDruckdatei.Location = New System.Drawing.Point(119, 51)
        Me.chkSaveDruckdatei.Name = "chkSaveDruckdatei"
        Me.chkSaveDruckdatei.Size = New System.Drawing.Size(118, 25)
        Me.chkSaveDruckdatei.TabIndex = 27
        Me.chkSaveDruckdatei.Text = " Druckdatei"
        Me.chkSaveDruckdatei.UseVisualStyleBackColor = True
        '
        'chkSaveEAkte
        '
        Me.chkSaveEAkte.BoxTextSpacing = 3
        Me.chkSaveEAkte.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSaveEAkte.Location = New System.Drawing.Point(33, 51)
        Me.chkSaveEAkte.Name = "chkSaveEAkte"
        Me.chkSaveEAkte.Size = New System.Drawing.Size(78, 25)
        Me.chkSaveEAkte.TabIndex = 26
        Me.chkSaveEAkte.Text = " E-Akte"
        Me.chkSaveEAkte.UseVisualStyleBackColor = True
        '
        'chkDokumentSpeichern
        '
        Me.chkDokumentSpeichern.AutoSize = True
        Me.chkDokumentSpeichern.BoxTextSpacing = 3
        Me.chkDokumentSpeichern.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkDokumentSpeichern.Location = New System.Drawing.Point(9, 20)
        Me.chkDokumentSpeichern.Name = "chkDokumentSpeichern"
        Me.chkDokumentSpeichern.Size = New System.Drawing.Size(179, 25)
        Me.chkDokumentSpeichern.TabIndex = 25
        Me.chkDokumentSpeichern.Text = " &Dokument speichern"
        Me.chkDokumentSpeichern.UseVisualStyleBackColor = True
        '
        'lblPanSave
        '
        Me.lblPanSave.AutoSize = True
        Me.lblPanSave.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanSave.Location = New System.Drawing.Point(6, 0)
        Me.lblPanSave.Name = "lblPanSave"
        Me.lblPanSave.Size = New System.Drawing.Size(66, 17)
        Me.lblPanSave.TabIndex = 0
        Me.lblPanSave.Text = "Optionen"
        '
        'panDrucker
        '
        Me.panDrucker.BackColor = System.Drawing.Color.White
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
        Me.panDrucker.Controls.Add(Me.chkOperFax)
        Me.panDrucker.Controls.Add(Me.chkFaxZusaetzlich)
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
        Me.panDrucker.Location = New System.Drawing.Point(346, 6)
        Me.panDrucker.Name = "panDrucker"
        Me.panDrucker.Size = New System.Drawing.Size(280, 467)
        Me.panDrucker.TabIndex = 6
        '
        'chkLAbschriftDuplex
        '
        Me.chkLAbschriftDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplex.Location = New System.Drawing.Point(226, 365)
        Me.chkLAbschriftDuplex.Name = "chkLAbschriftDuplex"
        Me.chkLAbschriftDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkLAbschriftDuplex.TabIndex = 76
        Me.chkLAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkMarkLAbschrift
        '
        Me.chkMarkLAbschrift.AutoSize = True
        Me.chkMarkLAbschrift.BoxTextSpacing = 3
        Me.chkMarkLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkMarkLAbschrift.Location = New System.Drawing.Point(106, 334)
        Me.chkMarkLAbschrift.Name = "chkMarkLAbschrift"
        Me.chkMarkLAbschrift.Size = New System.Drawing.Size(123, 25)
        Me.chkMarkLAbschrift.TabIndex = 70
        Me.chkMarkLAbschrift.Text = " &Markierung"
        Me.chkMarkLAbschrift.UseVisualStyleBackColor = True
        '
        'chkSignetLAbschrift
        '
        Me.chkSignetLAbschrift.AutoSize = True
        Me.chkSignetLAbschrift.BoxTextSpacing = 3
        Me.chkSignetLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetLAbschrift.Location = New System.Drawing.Point(9, 334)
        Me.chkSignetLAbschrift.Name = "chkSignetLAbschrift"
        Me.chkSignetLAbschrift.Size = New System.Drawing.Size(90, 25)
        Me.chkSignetLAbschrift.TabIndex = 69
        Me.chkSignetLAbschrift.Text = " Sig&net"
        Me.chkSignetLAbschrift.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplexF
        '
        Me.chkLAbschriftDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplexF.Location = New System.Drawing.Point(226, 427)
        Me.chkLAbschriftDuplexF.Name = "chkLAbschriftDuplexF"
        Me.chkLAbschriftDuplexF.Size = New System.Drawing.Size(17, 25)
        Me.chkLAbschriftDuplexF.TabIndex = 78
        Me.chkLAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkLAbschriftDuplexS1
        '
        Me.chkLAbschriftDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkLAbschriftDuplexS1.Location = New System.Drawing.Point(226, 396)
        Me.chkLAbschriftDuplexS1.Name = "chkLAbschriftDuplexS1"
        Me.chkLAbschriftDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkLAbschriftDuplexS1.TabIndex = 77
        Me.chkLAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeLAbschrift
        '
        Me.cmbSchachtFolgeLAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbSchachtFolgeLAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeLAbschrift.Location = New System.Drawing.Point(89, 427)
        Me.cmbSchachtFolgeLAbschrift.Name = "cmbSchachtFolgeLAbschrift"
        Me.cmbSchachtFolgeLAbschrift.Size = New System.Drawing.Size(131, 25)
        Me.cmbSchachtFolgeLAbschrift.TabIndex = 75
        '
        'cmbSchachtS1LAbschrift
        '
        Me.cmbSchachtS1LAbschrift.DropDownWidth = 48
        Me.cmbSchachtS1LAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbSchachtS1LAbschrift.FormattingEnabled = True
        Me.cmbSchachtS1LAbschrift.Location = New System.Drawing.Point(89, 396)
        Me.cmbSchachtS1LAbschrift.Name = "cmbSchachtS1LAbschrift"
        Me.cmbSchachtS1LAbschrift.Size = New System.Drawing.Size(131, 25)
        Me.cmbSchachtS1LAbschrift.TabIndex = 73
        '
        'lblLAbschriftSchachtF
        '
        Me.lblLAbschriftSchachtF.AutoSize = True
        Me.lblLAbschriftSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblLAbschriftSchachtF.Location = New System.Drawing.Point(5, 430)
        Me.lblLAbschriftSchachtF.Name = "lblLAbschriftSchachtF"
        Me.lblLAbschriftSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblLAbschriftSchachtF.TabIndex = 74
        Me.lblLAbschriftSchachtF.Text = "Fo&lgeseiten"
        '
        'lblLAbschriftSchachtS1
        '
        Me.lblLAbschriftSchachtS1.AutoSize = True
        Me.lblLAbschriftSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblLAbschriftSchachtS1.Location = New System.Drawing.Point(5, 400)
        Me.lblLAbschriftSchachtS1.Name = "lblLAbschriftSchachtS1"
        Me.lblLAbschriftSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblLAbschriftSchachtS1.TabIndex = 72
        Me.lblLAbschriftSchachtS1.Text = "1. Sei&te"
        '
        'cmbDruckerLAbschrift
        '
        Me.cmbDruckerLAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerLAbschrift.DropDownWidth = 48
        Me.cmbDruckerLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbDruckerLAbschrift.FormattingEnabled = True
        Me.cmbDruckerLAbschrift.Location = New System.Drawing.Point(9, 365)
        Me.cmbDruckerLAbschrift.Name = "cmbDruckerLAbschrift"
        Me.cmbDruckerLAbschrift.Size = New System.Drawing.Size(211, 26)
        Me.cmbDruckerLAbschrift.TabIndex = 71
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label25.Location = New System.Drawing.Point(37, 309)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(104, 19)
        Me.Label25.TabIndex = 68
        Me.Label25.Text = "Letzte Abschrift"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label26.Location = New System.Drawing.Point(5, 309)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(26, 19)
        Me.Label26.TabIndex = 67
        Me.Label26.Text = "LA"
        '
        'chkAbschriftDuplex
        '
        Me.chkAbschriftDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplex.Location = New System.Drawing.Point(226, 209)
        Me.chkAbschriftDuplex.Name = "chkAbschriftDuplex"
        Me.chkAbschriftDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplex.TabIndex = 64
        Me.chkAbschriftDuplex.UseVisualStyleBackColor = True
        '
        'chkSignetAbschrift
        '
        Me.chkSignetAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetAbschrift.Location = New System.Drawing.Point(193, 180)
        Me.chkSignetAbschrift.Name = "chkSignetAbschrift"
        Me.chkSignetAbschrift.Size = New System.Drawing.Size(80, 25)
        Me.chkSignetAbschrift.TabIndex = 58
        Me.chkSignetAbschrift.Text = " Si&gnet"
        Me.chkSignetAbschrift.UseVisualStyleBackColor = True
        '
        'chkAbschriftDuplexF
        '
        Me.chkAbschriftDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplexF.Location = New System.Drawing.Point(226, 271)
        Me.chkAbschriftDuplexF.Name = "chkAbschriftDuplexF"
        Me.chkAbschriftDuplexF.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplexF.TabIndex = 66
        Me.chkAbschriftDuplexF.UseVisualStyleBackColor = True
        '
        'chkAbschriftDuplexS1
        '
        Me.chkAbschriftDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAbschriftDuplexS1.Location = New System.Drawing.Point(226, 240)
        Me.chkAbschriftDuplexS1.Name = "chkAbschriftDuplexS1"
        Me.chkAbschriftDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkAbschriftDuplexS1.TabIndex = 65
        Me.chkAbschriftDuplexS1.UseVisualStyleBackColor = True
        '
        'cmbSchachtFolgeAbschrift
        '
        Me.cmbSchachtFolgeAbschrift.DropDownWidth = 48
        Me.cmbSchachtFolgeAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbSchachtFolgeAbschrift.FormattingEnabled = True
        Me.cmbSchachtFolgeAbschrift.Location = New System.Drawing.Point(89, 271)
        Me.cmbSchachtFolgeAbschrift.Name = "cmbSchachtFolgeAbschrift"
        Me.cmbSchachtFolgeAbschrift.Size = New System.Drawing.Size(131, 25)
        Me.cmbSchachtFolgeAbschrift.TabIndex = 63
        '
        'cmbSchachtS1Abschrift
        '
        Me.cmbSchachtS1Abschrift.DropDownWidth = 48
        Me.cmbSchachtS1Abschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbSchachtS1Abschrift.FormattingEnabled = True
        Me.cmbSchachtS1Abschrift.Location = New System.Drawing.Point(89, 240)
        Me.cmbSchachtS1Abschrift.Name = "cmbSchachtS1Abschrift"
        Me.cmbSchachtS1Abschrift.Size = New System.Drawing.Size(131, 25)
        Me.cmbSchachtS1Abschrift.TabIndex = 61
        '
        'lblAbschriftSchachtF
        '
        Me.lblAbschriftSchachtF.AutoSize = True
        Me.lblAbschriftSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAbschriftSchachtF.Location = New System.Drawing.Point(5, 274)
        Me.lblAbschriftSchachtF.Name = "lblAbschriftSchachtF"
        Me.lblAbschriftSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblAbschriftSchachtF.TabIndex = 62
        Me.lblAbschriftSchachtF.Text = "F&olgeseiten"
        '
        'lblAbschriftSchachtS1
        '
        Me.lblAbschriftSchachtS1.AutoSize = True
        Me.lblAbschriftSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblAbschriftSchachtS1.Location = New System.Drawing.Point(5, 244)
        Me.lblAbschriftSchachtS1.Name = "lblAbschriftSchachtS1"
        Me.lblAbschriftSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblAbschriftSchachtS1.TabIndex = 60
        Me.lblAbschriftSchachtS1.Text = "1. S&eite"
        '
        'cmbDruckerAbschrift
        '
        Me.cmbDruckerAbschrift.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerAbschrift.DropDownWidth = 48
        Me.cmbDruckerAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbDruckerAbschrift.FormattingEnabled = True
        Me.cmbDruckerAbschrift.Location = New System.Drawing.Point(9, 209)
        Me.cmbDruckerAbschrift.Name = "cmbDruckerAbschrift"
        Me.cmbDruckerAbschrift.Size = New System.Drawing.Size(211, 26)
        Me.cmbDruckerAbschrift.TabIndex = 59
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label17.Location = New System.Drawing.Point(127, 184)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(56, 19)
        Me.Label17.TabIndex = 57
        Me.Label17.Text = "Entwurf"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(109, 184)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(16, 19)
        Me.Label18.TabIndex = 56
        Me.Label18.Text = "E"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label15.Location = New System.Drawing.Point(26, 184)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(87, 19)
        Me.Label15.TabIndex = 55
        Me.Label15.Text = "Abschriften /"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(5, 184)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(19, 19)
        Me.Label16.TabIndex = 54
        Me.Label16.Text = "A"
        '
        'chkOperFax
        '
        Me.chkOperFax.BoxTextSpacing = 3
        Me.chkOperFax.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOperFax.Location = New System.Drawing.Point(9, 147)
        Me.chkOperFax.Name = "chkOperFax"
        Me.chkOperFax.Size = New System.Drawing.Size(130, 25)
        Me.chkOperFax.TabIndex = 53
        Me.chkOperFax.Text = " Original per Fax"
        Me.chkOperFax.UseVisualStyleBackColor = True
        '
        'chkFaxZusaetzlich
        '
        Me.chkFaxZusaetzlich.BoxTextSpacing = 3
        Me.chkFaxZusaetzlich.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkFaxZusaetzlich.Location = New System.Drawing.Point(143, 147)
        Me.chkFaxZusaetzlich.Name = "chkFaxZusaetzlich"
        Me.chkFaxZusaetzlich.Size = New System.Drawing.Size(130, 25)
        Me.chkFaxZusaetzlich.TabIndex = 52
        Me.chkFaxZusaetzlich.Text = " zusätzlich p. Fax"
        Me.chkFaxZusaetzlich.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplex
        '
        Me.chkOriginalDuplex.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplex.Location = New System.Drawing.Point(226, 54)
        Me.chkOriginalDuplex.Name = "chkOriginalDuplex"
        Me.chkOriginalDuplex.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplex.TabIndex = 49
        Me.chkOriginalDuplex.UseVisualStyleBackColor = True
        '
        'chkSignetOriginal
        '
        Me.chkSignetOriginal.AutoSize = True
        Me.chkSignetOriginal.BoxTextSpacing = 3
        Me.chkSignetOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkSignetOriginal.Location = New System.Drawing.Point(89, 24)
        Me.chkSignetOriginal.Name = "chkSignetOriginal"
        Me.chkSignetOriginal.Size = New System.Drawing.Size(90, 25)
        Me.chkSignetOriginal.TabIndex = 42
        Me.chkSignetOriginal.Text = " &Signet"
        Me.chkSignetOriginal.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplexF
        '
        Me.chkOriginalDuplexF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplexF.Location = New System.Drawing.Point(226, 116)
        Me.chkOriginalDuplexF.Name = "chkOriginalDuplexF"
        Me.chkOriginalDuplexF.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplexF.TabIndex = 51
        Me.chkOriginalDuplexF.UseVisualStyleBackColor = True
        '
        'chkOriginalDuplexS1
        '
        Me.chkOriginalDuplexS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkOriginalDuplexS1.Location = New System.Drawing.Point(226, 84)
        Me.chkOriginalDuplexS1.Name = "chkOriginalDuplexS1"
        Me.chkOriginalDuplexS1.Size = New System.Drawing.Size(25, 25)
        Me.chkOriginalDuplexS1.TabIndex = 50
        Me.chkOriginalDuplexS1.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label14.Location = New System.Drawing.Point(213, 28)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(51, 19)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "Duplex"
        '
        'cmbSchachtFolgeOriginal
        '
        Me.cmbSchachtFolgeOriginal.DropDownWidth = 45
        Me.cmbSchachtFolgeOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbSchachtFolgeOriginal.FormattingEnabled = True
        Me.cmbSchachtFolgeOriginal.Location = New System.Drawing.Point(89, 117)
        Me.cmbSchachtFolgeOriginal.Name = "cmbSchachtFolgeOriginal"
        Me.cmbSchachtFolgeOriginal.Size = New System.Drawing.Size(131, 25)
        Me.cmbSchachtFolgeOriginal.TabIndex = 48
        '
        'cmbSchachtS1Original
        '
        Me.cmbSchachtS1Original.DropDownWidth = 45
        Me.cmbSchachtS1Original.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbSchachtS1Original.FormattingEnabled = True
        Me.cmbSchachtS1Original.Location = New System.Drawing.Point(89, 86)
        Me.cmbSchachtS1Original.Name = "cmbSchachtS1Original"
        Me.cmbSchachtS1Original.Size = New System.Drawing.Size(131, 25)
        Me.cmbSchachtS1Original.TabIndex = 46
        '
        'lblOriginalSchachtF
        '
        Me.lblOriginalSchachtF.AutoSize = True
        Me.lblOriginalSchachtF.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblOriginalSchachtF.Location = New System.Drawing.Point(5, 120)
        Me.lblOriginalSchachtF.Name = "lblOriginalSchachtF"
        Me.lblOriginalSchachtF.Size = New System.Drawing.Size(78, 19)
        Me.lblOriginalSchachtF.TabIndex = 47
        Me.lblOriginalSchachtF.Text = "&Folgeseiten"
        '
        'lblOriginalSchachtS1
        '
        Me.lblOriginalSchachtS1.AutoSize = True
        Me.lblOriginalSchachtS1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.lblOriginalSchachtS1.Location = New System.Drawing.Point(5, 85)
        Me.lblOriginalSchachtS1.Name = "lblOriginalSchachtS1"
        Me.lblOriginalSchachtS1.Size = New System.Drawing.Size(53, 19)
        Me.lblOriginalSchachtS1.TabIndex = 45
        Me.lblOriginalSchachtS1.Text = "&1. Seite"
        '
        'cmbDruckerOriginal
        '
        Me.cmbDruckerOriginal.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.cmbDruckerOriginal.DropDownWidth = 45
        Me.cmbDruckerOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbDruckerOriginal.FormattingEnabled = True
        Me.cmbDruckerOriginal.Location = New System.Drawing.Point(9, 55)
        Me.cmbDruckerOriginal.Name = "cmbDruckerOriginal"
        Me.cmbDruckerOriginal.Size = New System.Drawing.Size(211, 26)
        Me.cmbDruckerOriginal.TabIndex = 44
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label11.Location = New System.Drawing.Point(26, 28)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(57, 19)
        Me.Label11.TabIndex = 41
        Me.Label11.Text = "Original"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(5, 28)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(20, 19)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "O"
        '
        'lblPanDrucker
        '
        Me.lblPanDrucker.AutoSize = True
        Me.lblPanDrucker.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanDrucker.Location = New System.Drawing.Point(6, 0)
        Me.lblPanDrucker.Name = "lblPanDrucker"
        Me.lblPanDrucker.Size = New System.Drawing.Size(218, 17)
        Me.lblPanDrucker.TabIndex = 0
        Me.lblPanDrucker.Text = "Drucker und Druckkombinationen"
        '
        'panBereich
        '
        Me.panBereich.BackColor = System.Drawing.Color.White
        Me.panBereich.Controls.Add(Me.radDruckenSeitenbereich)
        Me.panBereich.Controls.Add(Me.radDruckenAlleSeiten)
        Me.panBereich.Controls.Add(Me.Label27)
        Me.panBereich.Controls.Add(Me.txtDruckbereichBis)
        Me.panBereich.Controls.Add(Me.txtDruckbereichVon)
        Me.panBereich.Controls.Add(Me.lblPanBereich)
        Me.panBereich.Location = New System.Drawing.Point(346, 495)
        Me.panBereich.Name = "panBereich"
        Me.panBereich.Size = New System.Drawing.Size(277, 86)
        Me.panBereich.TabIndex = 5
        '
        'radDruckenSeitenbereich
        '
        Me.radDruckenSeitenbereich.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.radDruckenSeitenbereich.Location = New System.Drawing.Point(14, 51)
        Me.radDruckenSeitenbereich.Name = "radDruckenSeitenbereich"
        Me.radDruckenSeitenbereich.Size = New System.Drawing.Size(140, 25)
        Me.radDruckenSeitenbereich.TabIndex = 28
        Me.radDruckenSeitenbereich.Text = " Seitenbe&reich von"
        Me.radDruckenSeitenbereich.UseVisualStyleBackColor = True
        '
        'radDruckenAlleSeiten
        '
        Me.radDruckenAlleSeiten.AutoSize = True
        Me.radDruckenAlleSeiten.Checked = True
        Me.radDruckenAlleSeiten.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.radDruckenAlleSeiten.Location = New System.Drawing.Point(14, 22)
        Me.radDruckenAlleSeiten.Name = "radDruckenAlleSeiten"
        Me.radDruckenAlleSeiten.Size = New System.Drawing.Size(153, 25)
        Me.radDruckenAlleSeiten.TabIndex = 27
        Me.radDruckenAlleSeiten.TabStop = True
        Me.radDruckenAlleSeiten.Text = " &Alle Seiten drucken"
        Me.radDruckenAlleSeiten.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.Label27.Location = New System.Drawing.Point(198, 54)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(26, 19)
        Me.Label27.TabIndex = 31
        Me.Label27.Text = "b&is"
        '
        'txtDruckbereichBis
        '
        Me.txtDruckbereichBis.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtDruckbereichBis.Location = New System.Drawing.Point(230, 51)
        Me.txtDruckbereichBis.MaxLength = 3
        Me.txtDruckbereichBis.Name = "txtDruckbereichBis"
        Me.txtDruckbereichBis.Size = New System.Drawing.Size(33, 25)
        Me.txtDruckbereichBis.TabIndex = 30
        Me.txtDruckbereichBis.Text = "1"
        '
        'txtDruckbereichVon
        '
        Me.txtDruckbereichVon.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtDruckbereichVon.Location = New System.Drawing.Point(162, 51)
        Me.txtDruckbereichVon.MaxLength = 3
        Me.txtDruckbereichVon.Name = "txtDruckbereichVon"
        Me.txtDruckbereichVon.Size = New System.Drawing.Size(33, 25)
        Me.txtDruckbereichVon.TabIndex = 29
        Me.txtDruckbereichVon.Text = "1"
        '
        'lblPanBereich
        '
        Me.lblPanBereich.AutoSize = True
        Me.lblPanBereich.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPanBereich.Location = New System.Drawing.Point(6, 0)
        Me.lblPanBereich.Name = "lblPanBereich"
        Me.lblPanBereich.Size = New System.Drawing.Size(89, 17)
        Me.lblPanBereich.TabIndex = 0
        Me.lblPanBereich.Text = "Druckbereich"
        '
        'grpExemplar
        '
        Me.grpExemplar.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.grpExemplar.Controls.Add(Me.grpKBmandant)
        Me.grpExemplar.Controls.Add(Me.grpZustellRA)
        Me.grpExemplar.Controls.Add(Me.cmbAufdruckLAbschrift)
        Me.grpExemplar.Controls.Add(Me.chkAufdruckBeglaubigteAbschrift)
        Me.grpExemplar.Controls.Add(Me.Label2)
        Me.grpExemplar.Controls.Add(Me.txtAnzahlBeglaubigteAbschrift)
        Me.grpExemplar.Controls.Add(Me.Label8)
        Me.grpExemplar.Controls.Add(Me.txtAnzahlLAbschrift)
        Me.grpExemplar.Controls.Add(Me.Label7)
        Me.grpExemplar.Controls.Add(Me.Label6)
        Me.grpExemplar.Controls.Add(Me.txtAnzahlEntwurf)
        Me.grpExemplar.Controls.Add(Me.cmbAufdruckAbschrift)
        Me.grpExemplar.Controls.Add(Me.Label4)
        Me.grpExemplar.Controls.Add(Me.txtAnzahlAbschriftFrei)
        Me.grpExemplar.Controls.Add(Me.chkAufdruckAbschrift)
        Me.grpExemplar.Controls.Add(Me.Label3)
        Me.grpExemplar.Controls.Add(Me.txtAnzahlAbschrift)
        Me.grpExemplar.Controls.Add(Me.chkAufdruckOriginal)
        Me.grpExemplar.Controls.Add(Me.Label1)
        Me.grpExemplar.Controls.Add(Me.txtAnzahlOriginal)
        Me.grpExemplar.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpExemplar.Location = New System.Drawing.Point(6, 67)
        Me.grpExemplar.Name = "grpExemplar"
        Me.grpExemplar.Size = New System.Drawing.Size(334, 406)
        Me.grpExemplar.TabIndex = 1
        Me.grpExemplar.TabStop = False
        Me.grpExemplar.Text = "Druckexemplare / Aufdruck"
        '
        'grpKBmandant
        '
        Me.grpKBmandant.Controls.Add(Me.chkAbsMmKB)
        Me.grpKBmandant.Controls.Add(Me.chkAufdruckAbsKB)
        Me.grpKBmandant.Controls.Add(Me.txtAnzAmKB)
        Me.grpKBmandant.Location = New System.Drawing.Point(3, 191)
        Me.grpKBmandant.Name = "grpKBmandant"
        Me.grpKBmandant.Size = New System.Drawing.Size(320, 76)
        Me.grpKBmandant.TabIndex = 5
        Me.grpKBmandant.TabStop = False
        '
        'chkAbsMmKB
        '
        Me.chkAbsMmKB.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAbsMmKB.Location = New System.Drawing.Point(4, 13)
        Me.chkAbsMmKB.Name = "chkAbsMmKB"
        Me.chkAbsMmKB.Size = New System.Drawing.Size(245, 25)
        Me.chkAbsMmKB.TabIndex = 11
        Me.chkAbsMmKB.Text = " Abschrift an Mandant mit Kurzbrief"
        Me.chkAbsMmKB.UseVisualStyleBackColor = True
        '
        'chkAufdruckAbsKB
        '
        Me.chkAufdruckAbsKB.AutoSize = True
        Me.chkAufdruckAbsKB.BoxTextSpacing = 3
        Me.chkAufdruckAbsKB.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAufdruckAbsKB.Location = New System.Drawing.Point(75, 43)
        Me.chkAufdruckAbsKB.Name = "chkAufdruckAbsKB"
        Me.chkAufdruckAbsKB.Size = New System.Drawing.Size(116, 25)
        Me.chkAufdruckAbsKB.TabIndex = 9
        Me.chkAufdruckAbsKB.Text = " ""Abs&chrift"""
        Me.chkAufdruckAbsKB.UseVisualStyleBackColor = True
        '
        'txtAnzAmKB
        '
        Me.txtAnzAmKB.BackColor = System.Drawing.SystemColors.Control
        Me.txtAnzAmKB.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzAmKB.Cursor = System.Windows.Forms.Cursors.No
        Me.txtAnzAmKB.Enabled = False
        Me.txtAnzAmKB.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzAmKB.Location = New System.Drawing.Point(4, 44)
        Me.txtAnzAmKB.Name = "txtAnzAmKB"
        Me.txtAnzAmKB.Size = New System.Drawing.Size(34, 25)
        Me.txtAnzAmKB.TabIndex = 7
        '
        'mnuDummy
        '
        Me.mnuDummy.Name = "mnuDummy"
        Me.mnuDummy.Size = New System.Drawing.Size(61, 4)
        '
        'grpZustellRA
        '
        Me.grpZustellRA.Controls.Add(Me.optZA1)
        Me.grpZustellRA.Controls.Add(Me.optZA2)
        Me.grpZustellRA.Controls.Add(Me.chkAutoZustell)
        Me.grpZustellRA.Controls.Add(Me.chkEB)
        Me.grpZustellRA.Controls.Add(Me.chkAufdruckBeglAbsAnwalt)
        Me.grpZustellRA.Controls.Add(Me.txtAnzahlZustellAnschreiben)
        Me.grpZustellRA.Controls.Add(Me.XPComboAZ)
        Me.grpZustellRA.Location = New System.Drawing.Point(3, 48)
        Me.grpZustellRA.Name = "grpZustellRA"
        Me.grpZustellRA.Padding = New System.Windows.Forms.Padding(2)
        Me.grpZustellRA.Size = New System.Drawing.Size(320, 109)
        Me.grpZustellRA.TabIndex = 5
        Me.grpZustellRA.TabStop = False
        '
        'optZA1
        '
        Me.optZA1.AutoSize = True
        Me.optZA1.Checked = True
        Me.optZA1.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.optZA1.Location = New System.Drawing.Point(156, 44)
        Me.optZA1.Name = "optZA1"
        Me.optZA1.Size = New System.Drawing.Size(76, 25)
        Me.optZA1.TabIndex = 13
        Me.optZA1.TabStop = True
        Me.optZA1.Text = " &1-fach"
        Me.optZA1.UseVisualStyleBackColor = True
        '
        'optZA2
        '
        Me.optZA2.AutoSize = True
        Me.optZA2.Checked = True
        Me.optZA2.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.optZA2.Location = New System.Drawing.Point(238, 44)
        Me.optZA2.Name = "optZA2"
        Me.optZA2.Size = New System.Drawing.Size(76, 25)
        Me.optZA2.TabIndex = 12
        Me.optZA2.TabStop = True
        Me.optZA2.Text = " &2-fach"
        Me.optZA2.UseVisualStyleBackColor = True
        '
        'chkAutoZustell
        '
        Me.chkAutoZustell.AutoSize = True
        Me.chkAutoZustell.BoxTextSpacing = 3
        Me.chkAutoZustell.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoZustell.Location = New System.Drawing.Point(4, 14)
        Me.chkAutoZustell.Name = "chkAutoZustell"
        Me.chkAutoZustell.Size = New System.Drawing.Size(165, 25)
        Me.chkAutoZustell.TabIndex = 11
        Me.chkAutoZustell.Text = " &Zustellanschreiben"
        Me.chkAutoZustell.UseVisualStyleBackColor = True
        '
        'chkEB
        '
        Me.chkEB.BoxTextSpacing = 3
        Me.chkEB.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEB.Location = New System.Drawing.Point(238, 14)
        Me.chkEB.Name = "chkEB"
        Me.chkEB.Size = New System.Drawing.Size(70, 25)
        Me.chkEB.TabIndex = 10
        Me.chkEB.Text = " Mi&t EB"
        Me.chkEB.UseVisualStyleBackColor = True
        '
        'chkAufdruckBeglAbsAnwalt
        '
        Me.chkAufdruckBeglAbsAnwalt.AutoSize = True
        Me.chkAufdruckBeglAbsAnwalt.BoxTextSpacing = 3
        Me.chkAufdruckBeglAbsAnwalt.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAufdruckBeglAbsAnwalt.Location = New System.Drawing.Point(75, 75)
        Me.chkAufdruckBeglAbsAnwalt.Name = "chkAufdruckBeglAbsAnwalt"
        Me.chkAufdruckBeglAbsAnwalt.Size = New System.Drawing.Size(192, 25)
        Me.chkAufdruckBeglAbsAnwalt.TabIndex = 9
        Me.chkAufdruckBeglAbsAnwalt.Text = " ""&Beglaubigte Abschrift"""
        Me.chkAufdruckBeglAbsAnwalt.UseVisualStyleBackColor = True
        '
        'txtAnzahlZustellAnschreiben
        '
        Me.txtAnzahlZustellAnschreiben.BackColor = System.Drawing.SystemColors.Control
        Me.txtAnzahlZustellAnschreiben.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlZustellAnschreiben.Cursor = System.Windows.Forms.Cursors.No
        Me.txtAnzahlZustellAnschreiben.Enabled = False
        Me.txtAnzahlZustellAnschreiben.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlZustellAnschreiben.Location = New System.Drawing.Point(4, 76)
        Me.txtAnzahlZustellAnschreiben.Name = "txtAnzahlZustellAnschreiben"
        Me.txtAnzahlZustellAnschreiben.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlZustellAnschreiben.TabIndex = 6
        '
        'XPComboAZ
        '
        Me.XPComboAZ.Appearance = galvolin.ui.XPCombo.enumComboAppearance.Appearance_XP
        Me.XPComboAZ.AutoSize = True
        Me.XPComboAZ.BackColor = System.Drawing.Color.White
        Me.XPComboAZ.Location = New System.Drawing.Point(4, 45)
        Me.XPComboAZ.MultiSelect = True
        Me.XPComboAZ.Name = "XPComboAZ"
        Me.XPComboAZ.SelectedIndex = -1
        Me.XPComboAZ.Size = New System.Drawing.Size(146, 22)
        Me.XPComboAZ.Style = galvolin.ui.XPCombo.enumComboStyle.Dropdown_Liste
        Me.XPComboAZ.TabIndex = 62
        Me.XPComboAZ.Ziffernwahl = False
        Me.XPComboAZ.ZInit = True
        '
        'cmbAufdruckLAbschrift
        '
        Me.cmbAufdruckLAbschrift.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAufdruckLAbschrift.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAufdruckLAbschrift.DropDownWidth = 47
        Me.cmbAufdruckLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbAufdruckLAbschrift.FormattingEnabled = True
        Me.cmbAufdruckLAbschrift.Location = New System.Drawing.Point(78, 374)
        Me.cmbAufdruckLAbschrift.Name = "cmbAufdruckLAbschrift"
        Me.cmbAufdruckLAbschrift.Size = New System.Drawing.Size(225, 25)
        Me.cmbAufdruckLAbschrift.TabIndex = 20
        '
        'chkAufdruckBeglaubigteAbschrift
        '
        Me.chkAufdruckBeglaubigteAbschrift.AutoSize = True
        Me.chkAufdruckBeglaubigteAbschrift.BoxTextSpacing = 3
        Me.chkAufdruckBeglaubigteAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAufdruckBeglaubigteAbschrift.Location = New System.Drawing.Point(78, 165)
        Me.chkAufdruckBeglaubigteAbschrift.Name = "chkAufdruckBeglaubigteAbschrift"
        Me.chkAufdruckBeglaubigteAbschrift.Size = New System.Drawing.Size(192, 25)
        Me.chkAufdruckBeglaubigteAbschrift.TabIndex = 5
        Me.chkAufdruckBeglaubigteAbschrift.Text = " ""&Beglaubigte Abschrift"""
        Me.chkAufdruckBeglaubigteAbschrift.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(49, 169)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(19, 19)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "A"
        '
        'txtAnzahlBeglaubigteAbschrift
        '
        Me.txtAnzahlBeglaubigteAbschrift.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlBeglaubigteAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtAnzahlBeglaubigteAbschrift.Location = New System.Drawing.Point(7, 166)
        Me.txtAnzahlBeglaubigteAbschrift.Name = "txtAnzahlBeglaubigteAbschrift"
        Me.txtAnzahlBeglaubigteAbschrift.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlBeglaubigteAbschrift.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(50, 377)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(26, 19)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "LA"
        '
        'txtAnzahlLAbschrift
        '
        Me.txtAnzahlLAbschrift.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlLAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtAnzahlLAbschrift.Location = New System.Drawing.Point(7, 374)
        Me.txtAnzahlLAbschrift.Name = "txtAnzahlLAbschrift"
        Me.txtAnzahlLAbschrift.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlLAbschrift.TabIndex = 18
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(74, 346)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(56, 19)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Entwurf"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(50, 346)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 19)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "E"
        '
        'txtAnzahlEntwurf
        '
        Me.txtAnzahlEntwurf.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlEntwurf.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtAnzahlEntwurf.Location = New System.Drawing.Point(7, 343)
        Me.txtAnzahlEntwurf.Name = "txtAnzahlEntwurf"
        Me.txtAnzahlEntwurf.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlEntwurf.TabIndex = 15
        '
        'cmbAufdruckAbschrift
        '
        Me.cmbAufdruckAbschrift.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbAufdruckAbschrift.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbAufdruckAbschrift.DropDownWidth = 47
        Me.cmbAufdruckAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.cmbAufdruckAbschrift.FormattingEnabled = True
        Me.cmbAufdruckAbschrift.Location = New System.Drawing.Point(78, 313)
        Me.cmbAufdruckAbschrift.Name = "cmbAufdruckAbschrift"
        Me.cmbAufdruckAbschrift.Size = New System.Drawing.Size(225, 25)
        Me.cmbAufdruckAbschrift.TabIndex = 11
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(49, 316)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(19, 19)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "A"
        '
        'txtAnzahlAbschriftFrei
        '
        Me.txtAnzahlAbschriftFrei.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlAbschriftFrei.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.txtAnzahlAbschriftFrei.Location = New System.Drawing.Point(7, 313)
        Me.txtAnzahlAbschriftFrei.Name = "txtAnzahlAbschriftFrei"
        Me.txtAnzahlAbschriftFrei.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlAbschriftFrei.TabIndex = 9
        '
        'chkAufdruckAbschrift
        '
        Me.chkAufdruckAbschrift.AutoSize = True
        Me.chkAufdruckAbschrift.BoxTextSpacing = 3
        Me.chkAufdruckAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAufdruckAbschrift.Location = New System.Drawing.Point(78, 282)
        Me.chkAufdruckAbschrift.Name = "chkAufdruckAbschrift"
        Me.chkAufdruckAbschrift.Size = New System.Drawing.Size(116, 25)
        Me.chkAufdruckAbschrift.TabIndex = 8
        Me.chkAufdruckAbschrift.Text = " ""Abs&chrift"""
        Me.chkAufdruckAbschrift.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(50, 286)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(19, 19)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "A"
        '
        'txtAnzahlAbschrift
        '
        Me.txtAnzahlAbschrift.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlAbschrift.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlAbschrift.Location = New System.Drawing.Point(7, 282)
        Me.txtAnzahlAbschrift.Name = "txtAnzahlAbschrift"
        Me.txtAnzahlAbschrift.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlAbschrift.TabIndex = 6
        '
        'chkAufdruckOriginal
        '
        Me.chkAufdruckOriginal.AutoSize = True
        Me.chkAufdruckOriginal.BoxTextSpacing = 3
        Me.chkAufdruckOriginal.Font = New System.Drawing.Font("Segoe UI", 10.0!)
        Me.chkAufdruckOriginal.Location = New System.Drawing.Point(78, 22)
        Me.chkAufdruckOriginal.Name = "chkAufdruckOriginal"
        Me.chkAufdruckOriginal.Size = New System.Drawing.Size(110, 25)
        Me.chkAufdruckOriginal.TabIndex = 2
        Me.chkAufdruckOriginal.Text = " ""&Original"""
        Me.chkAufdruckOriginal.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(49, 27)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(20, 19)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "O"
        '
        'txtAnzahlOriginal
        '
        Me.txtAnzahlOriginal.ContextMenuStrip = Me.mnuDummy
        Me.txtAnzahlOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnzahlOriginal.Location = New System.Drawing.Point(7, 23)
        Me.txtAnzahlOriginal.MaxLength = 2
        Me.txtAnzahlOriginal.Name = "txtAnzahlOriginal"
        Me.txtAnzahlOriginal.Size = New System.Drawing.Size(33, 25)
        Me.txtAnzahlOriginal.TabIndex = 0
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabDrucken)
        Me.TabControl1.Controls.Add(Me.TabZoom)
        Me.TabControl1.Controls.Add(Me.TabAnlagen)
        Me.TabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl1.Location = New System.Drawing.Point(0, 27)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(643, 615)
        Me.TabControl1.TabIndex = 4
        '
        'TabAnlagen
        '
        Me.TabAnlagen.BackColor = System.Drawing.SystemColors.Window
        Me.TabAnlagen.Controls.Add(Me.chkAnlagestempelBemerkung)
        Me.TabAnlagen.Controls.Add(Me.chkAnlageGesammelt)
        Me.TabAnlagen.Controls.Add(Me.radAnlageAbschrift)
        Me.TabAnlagen.Controls.Add(Me.radAnlageOriginal)
        Me.TabAnlagen.Controls.Add(Me.Egvp1)
        Me.TabAnlagen.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabAnlagen.Location = New System.Drawing.Point(4, 22)
        Me.TabAnlagen.Name = "TabAnlagen"
        Me.TabAnlagen.Padding = New System.Windows.Forms.Padding(3)
        Me.TabAnlagen.Size = New System.Drawing.Size(635, 589)
        Me.TabAnlagen.TabIndex = 5
        Me.TabAnlagen.Text = "Anlage-Dateien"
        '
        'chkAnlagestempelBemerkung
        '
        Me.chkAnlagestempelBemerkung.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlagestempelBemerkung.Location = New System.Drawing.Point(8, 535)
        Me.chkAnlagestempelBemerkung.Name = "chkAnlagestempelBemerkung"
        Me.chkAnlagestempelBemerkung.Size = New System.Drawing.Size(214, 25)
        Me.chkAnlagestempelBemerkung.TabIndex = 16
        Me.chkAnlagestempelBemerkung.Text = " &Bemerkung als Anlagestempel"
        Me.chkAnlagestempelBemerkung.UseVisualStyleBackColor = True
        '
        'chkAnlageGesammelt
        '
        Me.chkAnlageGesammelt.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAnlageGesammelt.Location = New System.Drawing.Point(243, 535)
        Me.chkAnlageGesammelt.Name = "chkAnlageGesammelt"
        Me.chkAnlageGesammelt.Size = New System.Drawing.Size(115, 25)
        Me.chkAnlageGesammelt.TabIndex = 15
        Me.chkAnlageGesammelt.Text = " &Gesammelt"
        Me.chkAnlageGesammelt.UseVisualStyleBackColor = True
        '
        'radAnlageAbschrift
        '
        Me.radAnlageAbschrift.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageAbschrift.Location = New System.Drawing.Point(491, 535)
        Me.radAnlageAbschrift.Name = "radAnlageAbschrift"
        Me.radAnlageAbschrift.Size = New System.Drawing.Size(126, 25)
        Me.radAnlageAbschrift.TabIndex = 14
        Me.radAnlageAbschrift.Text = " wie &Abschrift"
        Me.radAnlageAbschrift.UseVisualStyleBackColor = True
        '
        'radAnlageOriginal
        '
        Me.radAnlageOriginal.Checked = True
        Me.radAnlageOriginal.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.radAnlageOriginal.Location = New System.Drawing.Point(364, 535)
        Me.radAnlageOriginal.Name = "radAnlageOriginal"
        Me.radAnlageOriginal.Size = New System.Drawing.Size(121, 25)
        Me.radAnlageOriginal.TabIndex = 13
        Me.radAnlageOriginal.TabStop = True
        Me.radAnlageOriginal.Text = " wie &Original"
        Me.radAnlageOriginal.UseVisualStyleBackColor = True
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
        Me.Egvp1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Egvp1.FrameCaption = " "
        Me.Egvp1.FrameStyle = 4
        Me.Egvp1.GridColumns = CType(((((GridColumnType.Datei Or GridColumnType.Bemerkung) _
                    Or GridColumnType.Datum) _
                    Or GridColumnType.Druck) _
                    Or GridColumnType.Kopien), GridColumnType)
        Me.Egvp1.Location = New System.Drawing.Point(8, 6)
        Me.Egvp1.Margin = New System.Windows.Forms.Padding(0)
        Me.Egvp1.Name = "Egvp1"
        Me.Egvp1.ShowFrame = True
        Me.Egvp1.Size = New System.Drawing.Size(0, 0)
        Me.Egvp1.TabIndex = 1
        '
        'XPrintDocument1
        '
        Me.XPrintDocument1.Tag = Nothing
        '
        'frmDruck3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(643, 678)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmDruck3"
        Me.Text = "SelvoLio Drucken"
        Me.XpToolBar1.ResumeLayout(False)
        Me.XpToolBar1.PerformLayout()
        Me.TabZoom.ResumeLayout(False)
        Me.panZoom.ResumeLayout(False)
        Me.panZoom.PerformLayout()
        Me.TabDrucken.ResumeLayout(False)
        Me.panSchema.ResumeLayout(False)
        Me.panSchema.PerformLayout()
        Me.panSave.ResumeLayout(False)
        Me.panSave.PerformLayout()
        Me.panDrucker.ResumeLayout(False)
        Me.panDrucker.PerformLayout()
        Me.panBereich.ResumeLayout(False)
        Me.panBereich.PerformLayout()
        Me.grpExemplar.ResumeLayout(False)
        Me.grpExemplar.PerformLayout()
        Me.grpKBmandant.ResumeLayout(False)
        Me.grpKBmandant.PerformLayout()
        Me.grpZustellRA.ResumeLayout(False)
        Me.grpZustellRA.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabAnlagen.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
