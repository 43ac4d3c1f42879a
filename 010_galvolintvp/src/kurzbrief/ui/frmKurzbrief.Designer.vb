Namespace kurzbrief.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKurzbrief
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKurzbrief))
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame0 = New galvolin.ui.XPFrame()
        Me.txtUser = New galvolin.ui.XPTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.AktenCtrl = New galvolin.stm.ui.XPAktenNr()
        Me.BKWord = New galvolin.ui.XPComfo()
        Me.Akte = New System.Windows.Forms.Label()
        Me.cmbOrg1 = New galvolin.ui.XPComfo()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.xpBtnTexte = New galvolin.ui.XPButton()
        Me.xpTexte = New galvolin.ui.XPTextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.anz = New galvolin.ui.XPTextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cmbOrg0 = New galvolin.ui.XPComfo()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.optEnde = New galvolin.ui.XPCheckButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.chkEAkte = New galvolin.ui.XPCheckButton()
        Me.Label0 = New System.Windows.Forms.Label()
        Me.TextTKName = New galvolin.tvp.ui.BKList()
        Me.cmbAdr = New galvolin.ui.XPComfo()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.briefe = New galvolin.ui.XPGrid()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Drucker = New galvolin.ui.RAPrinter(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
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
        Me.XpFrame0.Controls.Add(Me.txtUser)
        Me.XpFrame0.Controls.Add(Me.Label1)
        Me.XpFrame0.Controls.Add(Me.AktenCtrl)
        Me.XpFrame0.Controls.Add(Me.BKWord)
        Me.XpFrame0.Controls.Add(Me.Akte)
        Me.XpFrame0.Controls.Add(Me.cmbOrg1)
        Me.XpFrame0.Controls.Add(Me.Label5)
        Me.XpFrame0.Controls.Add(Me.Label4)
        Me.XpFrame0.Controls.Add(Me.xpBtnTexte)
        Me.XpFrame0.Controls.Add(Me.xpTexte)
        Me.XpFrame0.Controls.Add(Me.Label3)
        Me.XpFrame0.Controls.Add(Me.anz)
        Me.XpFrame0.Controls.Add(Me.Label6)
        Me.XpFrame0.Controls.Add(Me.cmbOrg0)
        Me.XpFrame0.Controls.Add(Me.Label2)
        Me.XpFrame0.Controls.Add(Me.optEnde)
        Me.XpFrame0.Controls.Add(Me.Label7)
        Me.XpFrame0.Controls.Add(Me.chkEAkte)
        Me.XpFrame0.Controls.Add(Me.Label0)
        Me.XpFrame0.Controls.Add(Me.TextTKName)
        Me.XpFrame0.Controls.Add(Me.cmbAdr)
        Me.XpFrame0.Location = New System.Drawing.Point(5, 34)
        Me.XpFrame0.Name = "XpFrame0"
        Me.XpFrame0.Size = New System.Drawing.Size(669, 309)
        Me.XpFrame0.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame0.TabIndex = 2
        Me.XpFrame0.TabStop = False
        Me.XpFrame0.Text = "Kurzbrief erstellen"
        '
        'txtUser
        '
        Me.txtUser.AcceptsReturn = True
        Me.txtUser.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUser.Location = New System.Drawing.Point(97, 138)
        Me.txtUser.Multiline = True
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(558, 139)
        Me.txtUser.TabIndex = 17
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(438, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "&Briefkopf:"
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
        Me.AktenCtrl.Size = New System.Drawing.Size(135, 21)
        Me.AktenCtrl.TabIndex = 1
        '
        'BKWord
        '
        Me.BKWord.AfterEditFindOldEntryInColNr = 0
        Me.BKWord.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BKWord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.BKWord.DropDownWidth = 300
        Me.BKWord.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.BKWord.IntegralHeight = False
        Me.BKWord.Location = New System.Drawing.Point(512, 56)
        Me.BKWord.Margin = New System.Windows.Forms.Padding(0)
        Me.BKWord.Name = "BKWord"
        Me.BKWord.Size = New System.Drawing.Size(145, 21)
        Me.BKWord.TabIndex = 7
        Me.BKWord.Visible = False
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
        'cmbOrg1
        '
        Me.cmbOrg1.AfterEditFindOldEntryInColNr = 0
        Me.cmbOrg1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbOrg1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbOrg1.DropDownWidth = 300
        Me.cmbOrg1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbOrg1.IntegralHeight = False
        Me.cmbOrg1.Location = New System.Drawing.Point(97, 283)
        Me.cmbOrg1.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbOrg1.Maske = galvolin.common.contracts.XPMasken.mskTextex
        Me.cmbOrg1.Name = "cmbOrg1"
        Me.cmbOrg1.Size = New System.Drawing.Size(313, 21)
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
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 142)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(59, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "&Zusatztext:"
        '
        'xpBtnTexte
        '
        Me.xpBtnTexte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.xpBtnTexte.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.xpBtnTexte.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.xpBtnTexte.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.xpBtnTexte.Location = New System.Drawing.Point(510, 109)
        Me.xpBtnTexte.Name = "xpBtnTexte"
        Me.xpBtnTexte.Size = New System.Drawing.Size(21, 25)
        Me.xpBtnTexte.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Briefdatei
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
        Me.xpTexte.Size = New System.Drawing.Size(407, 20)
        Me.xpTexte.TabIndex = 13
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
        Me.anz.Location = New System.Drawing.Point(513, 86)
        Me.anz.Name = "anz"
        Me.anz.Size = New System.Drawing.Size(39, 20)
        Me.anz.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(438, 88)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(42, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Anza&hl:"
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
        Me.cmbOrg0.Maske = galvolin.common.contracts.XPMasken.mskKurztexte
        Me.cmbOrg0.Name = "cmbOrg0"
        Me.cmbOrg0.Size = New System.Drawing.Size(333, 21)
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
        'optEnde
        '
        Me.optEnde.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.optEnde.AutoSize = True
        Me.optEnde.BoxTextSpacing = 3
        Me.optEnde.Location = New System.Drawing.Point(515, 34)
        Me.optEnde.Name = "optEnde"
        Me.optEnde.Size = New System.Drawing.Size(142, 19)
        Me.optEnde.TabIndex = 5
        Me.optEnde.Text = "Kurzbriefe &speichern"
        Me.optEnde.UseVisualStyleBackColor = True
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
        Me.chkEAkte.BoxTextSpacing = 3
        Me.chkEAkte.Location = New System.Drawing.Point(512, 12)
        Me.chkEAkte.Name = "chkEAkte"
        Me.chkEAkte.Size = New System.Drawing.Size(145, 19)
        Me.chkEAkte.TabIndex = 2
        Me.chkEAkte.Text = "In &E-Akte speichern"
        Me.chkEAkte.UseVisualStyleBackColor = True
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
        'cmbAdr
        '
        Me.cmbAdr.AfterEditFindOldEntryInColNr = 0
        Me.cmbAdr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbAdr.DropDownWidth = 300
        Me.cmbAdr.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbAdr.IntegralHeight = False
        Me.cmbAdr.Location = New System.Drawing.Point(97, 56)
        Me.cmbAdr.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbAdr.Name = "cmbAdr"
        Me.cmbAdr.Size = New System.Drawing.Size(333, 21)
        Me.cmbAdr.TabIndex = 4
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.briefe)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 329)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(680, 121)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 3
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "List&e"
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
        Me.briefe.FormatString = ""
        Me.briefe.Location = New System.Drawing.Point(6, 21)
        Me.briefe.MultiSelect = False
        Me.briefe.Name = "briefe"
        Me.briefe.PrintFitToPageWidth = True
        Me.briefe.PrintIgnoreStyles = False
        Me.briefe.PrintShowPreview = False
        Me.briefe.RowTemplate.Height = 24
        Me.briefe.RTFNoColor = False
        Me.briefe.RtfWidth = 0
        Me.briefe.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.briefe.Size = New System.Drawing.Size(668, 94)
        Me.briefe.TabIndex = 0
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
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.ButtonOKType = galvolin.ui.XPSAbschluss.BtnStdOKType.Okay
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 450)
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
        'frmKurzbrief
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(680, 485)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpFrame0)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpFrame1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKurzbrief"
        Me.Text = "SELVOLIO Kurzbrief"
        Me.XpFrame0.ResumeLayout(False)
        Me.XpFrame0.PerformLayout()
        Me.XpFrame1.ResumeLayout(False)
        CType(Me.briefe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame0 As galvolin.ui.XPFrame
    Friend WithEvents cmbAdr As galvolin.ui.XPComfo
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkEAkte As galvolin.ui.XPCheckButton
    Friend WithEvents Label0 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BKWord As galvolin.ui.XPComfo
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optEnde As galvolin.ui.XPCheckButton
    Friend WithEvents xpBtnTexte As galvolin.ui.XPButton
    Friend WithEvents xpTexte As galvolin.ui.XPTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents anz As galvolin.ui.XPTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmbOrg0 As galvolin.ui.XPComfo
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbOrg1 As galvolin.ui.XPComfo
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents briefe As galvolin.ui.XPGrid
    Friend WithEvents Drucker As galvolin.ui.RAPrinter
    Friend WithEvents Akte As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TextTKName As galvolin.tvp.ui.BKList
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AktenCtrl As galvolin.stm.ui.XPAktenNr
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
    Friend WithEvents txtUser As galvolin.ui.XPTextBox
End Class
End Namespace
