Namespace kurzbrief.ui
Partial Class frmKurzbriefMandant
        Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKurzbriefMandant))
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame0 = New galvolin.ui.XPFrame()
        Me.AktenCtrl = New galvolin.stm.ui.XPAktenNr()
        Me.BKWord = New galvolin.ui.XPComfo()
        Me.txtRechnung = New galvolin.ui.XPTextBox()
        Me.Akte = New System.Windows.Forms.Label()
        Me.ChkScheckFormular = New galvolin.ui.XPCheckButton()
        Me.cmbOrg1 = New galvolin.ui.XPComfo()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.AdrControl1 = New galvolin.stm.ui.XPAdressNr()
        Me.txtUser = New galvolin.ui.XPRtf()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.xpBtnRechnung = New galvolin.ui.XPButton()
        Me.xpBtnTexte = New galvolin.ui.XPButton()
        Me.xpTexte = New galvolin.ui.XPTextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.anz = New galvolin.ui.XPTextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbOrg0 = New galvolin.ui.XPComfo()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.optEnde = New galvolin.ui.XPCheckButton()
        Me.cmbAdr = New galvolin.ui.XPComfo()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkEAkte = New galvolin.ui.XPCheckButton()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.TextTKName = New galvolin.tvp.ui.BKList()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.briefe = New galvolin.ui.XPGrid()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Drucker = New galvolin.ui.RAPrinter(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.tmrAdresse = New System.Windows.Forms.Timer(Me.components)
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.XpFrame0.SuspendLayout()
        Me.XpFrame1.SuspendLayout()
        CType(Me.briefe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(680, 26)
        Me.XpToolBar1.TabIndex = 4
        '
        'XpFrame0
        '
        Me.XpFrame0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame0.Controls.Add(Me.AktenCtrl)
        Me.XpFrame0.Controls.Add(Me.BKWord)
        Me.XpFrame0.Controls.Add(Me.txtRechnung)
        Me.XpFrame0.Controls.Add(Me.Akte)
        Me.XpFrame0.Controls.Add(Me.ChkScheckFormular)
        Me.XpFrame0.Controls.Add(Me.cmbOrg1)
        Me.XpFrame0.Controls.Add(Me.Label5)
        Me.XpFrame0.Controls.Add(Me.AdrControl1)
        Me.XpFrame0.Controls.Add(Me.txtUser)
        Me.XpFrame0.Controls.Add(Me.Label4)
        Me.XpFrame0.Controls.Add(Me.xpBtnRechnung)
        Me.XpFrame0.Controls.Add(Me.xpBtnTexte)
        Me.XpFrame0.Controls.Add(Me.xpTexte)
        Me.XpFrame0.Controls.Add(Me.Label3)
        Me.XpFrame0.Controls.Add(Me.anz)
        Me.XpFrame0.Controls.Add(Me.Label6)
        Me.XpFrame0.Controls.Add(Me.cmbOrg0)
        Me.XpFrame0.Controls.Add(Me.Label2)
        Me.XpFrame0.Controls.Add(Me.Label1)
        Me.XpFrame0.Controls.Add(Me.optEnde)
        Me.XpFrame0.Controls.Add(Me.cmbAdr)
        Me.XpFrame0.Controls.Add(Me.Label7)
        Me.XpFrame0.Controls.Add(Me.chkEAkte)
        Me.XpFrame0.Controls.Add(Me.Label0)
        Me.XpFrame0.Controls.Add(Me.TextTKName)
        Me.XpFrame0.Location = New System.Drawing.Point(0, 32)
        Me.XpFrame0.Name = "XpFrame0"
        Me.XpFrame0.Size = New System.Drawing.Size(674, 316)
        Me.XpFrame0.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame0.TabIndex = 2
        Me.XpFrame0.TabStop = False
        '
        'AktenCtrl
        '
        Me.AktenCtrl.AbgelegtZulaessig = True
        Me.AktenCtrl.AutomatischWeiter = True
        Me.AktenCtrl.LabelWidth = 100
        Me.AktenCtrl.Location = New System.Drawing.Point(97, 25)
        Me.AktenCtrl.MinimumSize = New System.Drawing.Size(81, 20)
        Me.AktenCtrl.Name = "AktenCtrl"
        Me.AktenCtrl.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.AktenCtrl.Size = New System.Drawing.Size(135, 23)
        Me.AktenCtrl.TabIndex = 1
        '
        'BKWord
        '
        Me.BKWord.AfterEditFindOldEntryInColNr = 0
        Me.BKWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BKWord.DropDownWidth = 300
        Me.BKWord.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.BKWord.IntegralHeight = False
        Me.BKWord.Location = New System.Drawing.Point(517, 56)
        Me.BKWord.Margin = New System.Windows.Forms.Padding(0)
        Me.BKWord.Name = "BKWord"
        Me.BKWord.Size = New System.Drawing.Size(145, 21)
        Me.BKWord.TabIndex = 7
        Me.BKWord.Visible = False
        '
        'txtRechnung
        '
        Me.txtRechnung.Location = New System.Drawing.Point(8, 194)
        Me.txtRechnung.Name = "txtRechnung"
        Me.txtRechnung.Size = New System.Drawing.Size(57, 20)
        Me.txtRechnung.TabIndex = 24
        Me.txtRechnung.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.txtRechnung.Visible = False
        '
        'Akte
        '
        Me.Akte.AutoSize = True
        Me.Akte.Location = New System.Drawing.Point(252, 29)
        Me.Akte.Name = "Akte"
        Me.Akte.Size = New System.Drawing.Size(10, 13)
        Me.Akte.TabIndex = 22
        Me.Akte.Text = " "
        '
        'ChkScheckFormular
        '
        Me.ChkScheckFormular.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChkScheckFormular.AutoSize = True
        Me.ChkScheckFormular.BoxTextSpacing = 3
        Me.ChkScheckFormular.Location = New System.Drawing.Point(459, 283)
        Me.ChkScheckFormular.Name = "ChkScheckFormular"
        Me.ChkScheckFormular.Size = New System.Drawing.Size(202, 19)
        Me.ChkScheckFormular.TabIndex = 21
        Me.ChkScheckFormular.Text = "Brief &mit Scheckformular drucken"
        Me.ChkScheckFormular.UseVisualStyleBackColor = True
        '
        'cmbOrg1
        '
        Me.cmbOrg1.AfterEditFindOldEntryInColNr = 0
        Me.cmbOrg1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrg1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrg1.DropDownWidth = 300
        Me.cmbOrg1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbOrg1.IntegralHeight = False
        Me.cmbOrg1.Location = New System.Drawing.Point(96, 283)
        Me.cmbOrg1.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbOrg1.Maske = galvolin.common.contracts.XPMasken.KURZBRIEF_ADRESSMODUS
        Me.cmbOrg1.Name = "cmbOrg1"
        Me.cmbOrg1.Size = New System.Drawing.Size(318, 21)
        Me.cmbOrg1.TabIndex = 20
        Me.cmbOrg1.TabStopButton = False
        Me.cmbOrg1.Ziffernwahl = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 287)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "&Grußformel:"
        '
        'AdrControl1
        '
        Me.AdrControl1.AdressName = ""
        Me.AdrControl1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AdrControl1.BackColor = System.Drawing.SystemColors.Window
        Me.AdrControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.AdrControl1.KeineAdressNummerZulaessig = False
        Me.AdrControl1.Location = New System.Drawing.Point(97, 51)
        Me.AdrControl1.Name = "AdrControl1"
        Me.AdrControl1.Size = New System.Drawing.Size(337, 20)
        Me.AdrControl1.TabIndex = 18
        Me.AdrControl1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.AdrControl1.Visible = False
        '
        'txtUser
        '
        Me.txtUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUser.Location = New System.Drawing.Point(98, 138)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(563, 139)
        Me.txtUser.TabIndex = 17
        Me.txtUser.Text = ""
        Me.txtUser.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 142)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "&Zusatztext:"
        '
        'xpBtnRechnung
        '
        Me.xpBtnRechnung.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpBtnRechnung.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.xpBtnRechnung.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.xpBtnRechnung.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.xpBtnRechnung.Location = New System.Drawing.Point(561, 109)
        Me.xpBtnRechnung.Name = "xpBtnRechnung"
        Me.xpBtnRechnung.Size = New System.Drawing.Size(101, 25)
        Me.xpBtnRechnung.TabIndex = 15
        Me.xpBtnRechnung.Text = "&Rechnung"
        Me.xpBtnRechnung.UseVisualStyleBackColor = True
        '
        'xpBtnTexte
        '
        Me.xpBtnTexte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpBtnTexte.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.xpBtnTexte.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xpBtnTexte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.xpBtnTexte.Location = New System.Drawing.Point(515, 109)
        Me.xpBtnTexte.Name = "xpBtnTexte"
        Me.xpBtnTexte.Size = New System.Drawing.Size(21, 25)
        Me.xpBtnTexte.StandardButtonType = galvolin.ui.XPButton.BtnStdType.DreiPunkte
        Me.xpBtnTexte.Style = galvolin.ui.XPButton.BtnStyle.Flat
        Me.xpBtnTexte.TabIndex = 14
        Me.xpBtnTexte.TabStop = False
        Me.xpBtnTexte.Text = "..."
        Me.xpBtnTexte.UseVisualStyleBackColor = True
        '
        'xpTexte
        '
        Me.xpTexte.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpTexte.Location = New System.Drawing.Point(97, 111)
        Me.xpTexte.Name = "xpTexte"
        Me.xpTexte.Size = New System.Drawing.Size(412, 20)
        Me.xpTexte.TabIndex = 13
        Me.xpTexte.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 115)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "&Textbaustein:"
        '
        'anz
        '
        Me.anz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.anz.Location = New System.Drawing.Point(518, 86)
        Me.anz.Name = "anz"
        Me.anz.Size = New System.Drawing.Size(39, 20)
        Me.anz.TabIndex = 11
        Me.anz.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.anz.Visible = False
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(443, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Anza&hl:"
        Me.Label6.Visible = False
        '
        'cmbOrg0
        '
        Me.cmbOrg0.AfterEditFindOldEntryInColNr = 0
        Me.cmbOrg0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrg0.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrg0.DropDownWidth = 300
        Me.cmbOrg0.ErsterEintragLeer = True
        Me.cmbOrg0.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbOrg0.IntegralHeight = False
        Me.cmbOrg0.Location = New System.Drawing.Point(97, 84)
        Me.cmbOrg0.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbOrg0.Maske = galvolin.common.contracts.XPMasken.KURZBRIEFBK_ANREDE
        Me.cmbOrg0.Name = "cmbOrg0"
        Me.cmbOrg0.Size = New System.Drawing.Size(338, 21)
        Me.cmbOrg0.TabIndex = 9
        Me.cmbOrg0.TabStopButton = False
        Me.cmbOrg0.Ziffernwahl = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 88)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "K&urzbrief Nr.:"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(443, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "&Briefkopf:"
        '
        'optEnde
        '
        Me.optEnde.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optEnde.AutoSize = True
        Me.optEnde.BoxTextSpacing = 3
        Me.optEnde.Location = New System.Drawing.Point(517, 34)
        Me.optEnde.Name = "optEnde"
        Me.optEnde.Size = New System.Drawing.Size(142, 19)
        Me.optEnde.TabIndex = 5
        Me.optEnde.Text = "Kurzbriefe &speichern"
        Me.optEnde.UseVisualStyleBackColor = True
        '
        'cmbAdr
        '
        Me.cmbAdr.AfterEditFindOldEntryInColNr = 0
        Me.cmbAdr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAdr.DropDownWidth = 300
        Me.cmbAdr.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbAdr.IntegralHeight = False
        Me.cmbAdr.Location = New System.Drawing.Point(96, 56)
        Me.cmbAdr.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbAdr.Name = "cmbAdr"
        Me.cmbAdr.Size = New System.Drawing.Size(338, 21)
        Me.cmbAdr.TabIndex = 4
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 61)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(23, 13)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "A&n:"
        '
        'chkEAkte
        '
        Me.chkEAkte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkEAkte.AutoSize = True
        Me.chkEAkte.BoxTextSpacing = 3
        Me.chkEAkte.Location = New System.Drawing.Point(516, 12)
        Me.chkEAkte.Name = "chkEAkte"
        Me.chkEAkte.Size = New System.Drawing.Size(139, 19)
        Me.chkEAkte.TabIndex = 2
        Me.chkEAkte.Text = "In &E-Akte speichern"
        Me.chkEAkte.UseVisualStyleBackColor = True
        Me.chkEAkte.Visible = False
        '
        'Label0
        '
        Me.Label0.AutoSize = True
        Me.Label0.Location = New System.Drawing.Point(6, 27)
        Me.Label0.Name = "Label0"
        Me.Label0.Size = New System.Drawing.Size(32, 13)
        Me.Label0.TabIndex = 0
        Me.Label0.Text = "&Akte:"
        '
        'TextTKName
        '
        Me.TextTKName.AnzeigeModus = galvolin.tvp.ui.BKList.ENUM_ANZEIGEMODUS.ENUM_ANZEIGEMODUS_BRIEFKÖPFE
        Me.TextTKName.BeiAnzeigeBriefkoepfe = galvolin.tvp.ui.BKList.ENUM_BKMODUS.ENUM_BKMODUS_0
        Me.TextTKName.BriefKopfNummer = 0
        Me.TextTKName.Location = New System.Drawing.Point(474, 56)
        Me.TextTKName.Margin = New System.Windows.Forms.Padding(4)
        Me.TextTKName.Name = "TextTKName"
        Me.TextTKName.Prg = 0
        Me.TextTKName.Size = New System.Drawing.Size(164, 20)
        Me.TextTKName.TabIndex = 25
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.briefe)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 458)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(680, 2)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 3
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Visible = False
        '
        'briefe
        '
        Me.briefe.AllowUserToAddRows = False
        Me.briefe.AllowUserToDeleteRows = False
        Me.briefe.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.briefe.BackgroundColor = System.Drawing.SystemColors.Window
        Me.briefe.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.briefe.ColumnHeadersVisible = False
        Me.briefe.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3})
        Me.briefe.DrawCellBorders = True
        Me.briefe.DrawCellDividerH = True
        Me.briefe.DrawCellDividerV = True
        Me.briefe.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.briefe.FooterFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.briefe.FormatString = ""
        Me.briefe.Location = New System.Drawing.Point(6, 78)
        Me.briefe.MultiSelect = False
        Me.briefe.Name = "briefe"
        Me.briefe.PrintFitToPageWidth = True
        Me.briefe.PrintIgnoreStyles = False
        Me.briefe.PrintShowPreview = False
        Me.briefe.RowTemplate.Height = 24
        Me.briefe.RTFNoColor = False
        Me.briefe.RtfWidth = 0
        Me.briefe.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.briefe.Size = New System.Drawing.Size(668, 0)
        Me.briefe.TabIndex = 0
        Me.briefe.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.briefe.Visible = False
        '
        'Column1
        '
        Me.Column1.HeaderText = "Column1"
        Me.Column1.Name = "Column1"
        '
        'Column2
        '
        Me.Column2.HeaderText = "Column2"
        Me.Column2.Name = "Column2"
        '
        'Column3
        '
        Me.Column3.HeaderText = "Column3"
        Me.Column3.Name = "Column3"
        '
        'Drucker
        '
        Me.Drucker.GColSpace = 0
        Me.Drucker.Location = New System.Drawing.Point(0, 0)
        Me.Drucker.Name = Nothing
        Me.Drucker.PDuplex = False
        Me.Drucker.PDuplexOn = False
        Me.Drucker.PEloAkt = False
        Me.Drucker.PFFAuto = False
        Me.Drucker.PFont = ""
        Me.Drucker.PFontSize = 0
        Me.Drucker.PLogOffsetX = 0.0!
        Me.Drucker.PLogOffsetY = 0.0!
        Me.Drucker.PPortrait = False
        Me.Drucker.PTrayNoCheck = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 50
        '
        'tmrAdresse
        '
        Me.tmrAdresse.Interval = 50
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.ButtonOKType = galvolin.ui.XPSAbschluss.BtnStdOKType.Okay
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 351)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(680, 35)
        Me.XpsAbschluss1.TabIndex = 5
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Column1"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Column2"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.HeaderText = "Column3"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        '
        'frmKurzbriefMandant
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(680, 386)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpFrame0)
        Me.Controls.Add(Me.XpToolBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKurzbriefMandant"
        Me.Text = "SELVOLIO Kurzbrief"
        Me.XpFrame0.ResumeLayout(False)
        Me.XpFrame0.PerformLayout()
        Me.XpFrame1.ResumeLayout(False)
        CType(Me.briefe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
