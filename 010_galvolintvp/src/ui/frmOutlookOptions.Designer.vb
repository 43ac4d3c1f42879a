Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOutlookOptions
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOutlookOptions))
        Me.XPFraA1 = New System.Windows.Forms.GroupBox()
        Me.optDDdocX = New galvolin.ui.XPRadioButton()
        Me.optDDdoc = New galvolin.ui.XPRadioButton()
        Me.optDDrtf = New galvolin.ui.XPRadioButton()
        Me.XPFraA2 = New System.Windows.Forms.GroupBox()
        Me.pbInfoStern = New System.Windows.Forms.PictureBox()
        Me.cbDisableSternLogik = New galvolin.ui.XPCheckButton()
        Me.chkStoppstelleAutomatisch = New galvolin.ui.XPCheckButton()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.optTextInsert2 = New galvolin.ui.XPRadioButton()
        Me.optTextInsert1 = New galvolin.ui.XPRadioButton()
        Me.optTextInsert0 = New galvolin.ui.XPRadioButton()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cboEBriefkopf = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.chkFormatAkte = New galvolin.ui.XPCheckButton()
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpColorSettings = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OutlookButtonColorPicker = New Infragistics.Win.UltraWinEditors.UltraColorPicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.OutlookLabelColorPicker = New Infragistics.Win.UltraWinEditors.UltraColorPicker()
        Me.chkColorSettings = New galvolin.ui.XPCheckButton()
        Me.grpAnrede = New System.Windows.Forms.GroupBox()
        Me.picInfoAnrede = New System.Windows.Forms.PictureBox()
        Me.chkBriefanrede = New galvolin.ui.XPCheckButton()
        Me.ToolTip3 = New System.Windows.Forms.ToolTip(Me.components)
        Me.XPFraA1.SuspendLayout()
        Me.XPFraA2.SuspendLayout()
        CType(Me.pbInfoStern, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpColorSettings.SuspendLayout()
        CType(Me.OutlookButtonColorPicker, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OutlookLabelColorPicker, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpAnrede.SuspendLayout()
        CType(Me.picInfoAnrede, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'XPFraA1
        '
        Me.XPFraA1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPFraA1.Controls.Add(Me.optDDdocX)
        Me.XPFraA1.Controls.Add(Me.optDDdoc)
        Me.XPFraA1.Controls.Add(Me.optDDrtf)
        Me.XPFraA1.Location = New System.Drawing.Point(13, 166)
        Me.XPFraA1.Margin = New System.Windows.Forms.Padding(4)
        Me.XPFraA1.Name = "XPFraA1"
        Me.XPFraA1.Padding = New System.Windows.Forms.Padding(4)
        Me.XPFraA1.Size = New System.Drawing.Size(667, 45)
        Me.XPFraA1.TabIndex = 4
        Me.XPFraA1.TabStop = False
        Me.XPFraA1.Text = "Format"
        '
        'optDDdocX
        '
        Me.optDDdocX.AutoSize = True
        Me.optDDdocX.ForeColor = System.Drawing.Color.Blue
        Me.optDDdocX.Location = New System.Drawing.Point(572, 20)
        Me.optDDdocX.Margin = New System.Windows.Forms.Padding(4)
        Me.optDDdocX.Name = "optDDdocX"
        Me.optDDdocX.Size = New System.Drawing.Size(68, 19)
        Me.optDDdocX.TabIndex = 7
        Me.optDDdocX.TabStop = True
        Me.optDDdocX.Text = "*.DOCX"
        Me.optDDdocX.UseVisualStyleBackColor = True
        '
        'optDDdoc
        '
        Me.optDDdoc.AutoSize = True
        Me.optDDdoc.ForeColor = System.Drawing.Color.Blue
        Me.optDDdoc.Location = New System.Drawing.Point(254, 20)
        Me.optDDdoc.Margin = New System.Windows.Forms.Padding(4)
        Me.optDDdoc.Name = "optDDdoc"
        Me.optDDdoc.Size = New System.Drawing.Size(196, 19)
        Me.optDDdoc.TabIndex = 6
        Me.optDDdoc.TabStop = True
        Me.optDDdoc.Text = "*.D&OC  (Winword-Dokumentformat)"
        Me.optDDdoc.UseVisualStyleBackColor = True
        '
        'optDDrtf
        '
        Me.optDDrtf.AutoSize = True
        Me.optDDrtf.ForeColor = System.Drawing.Color.Blue
        Me.optDDrtf.Location = New System.Drawing.Point(9, 20)
        Me.optDDrtf.Margin = New System.Windows.Forms.Padding(4)
        Me.optDDrtf.Name = "optDDrtf"
        Me.optDDrtf.Size = New System.Drawing.Size(152, 19)
        Me.optDDrtf.TabIndex = 5
        Me.optDDrtf.TabStop = True
        Me.optDDrtf.Text = "*.RT&F  (Rich Text Format)"
        Me.optDDrtf.UseVisualStyleBackColor = True
        '
        'XPFraA2
        '
        Me.XPFraA2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPFraA2.Controls.Add(Me.pbInfoStern)
        Me.XPFraA2.Controls.Add(Me.cbDisableSternLogik)
        Me.XPFraA2.Controls.Add(Me.chkStoppstelleAutomatisch)
        Me.XPFraA2.Location = New System.Drawing.Point(13, 219)
        Me.XPFraA2.Margin = New System.Windows.Forms.Padding(4)
        Me.XPFraA2.Name = "XPFraA2"
        Me.XPFraA2.Padding = New System.Windows.Forms.Padding(4)
        Me.XPFraA2.Size = New System.Drawing.Size(667, 76)
        Me.XPFraA2.TabIndex = 8
        Me.XPFraA2.TabStop = False
        Me.XPFraA2.Text = "Bearbeiten"
        '
        'pbInfoStern
        '
        Me.pbInfoStern.Image = My.Resources.Resources.info
        Me.pbInfoStern.Location = New System.Drawing.Point(146, 47)
        Me.pbInfoStern.Name = "pbInfoStern"
        Me.pbInfoStern.Size = New System.Drawing.Size(18, 18)
        Me.pbInfoStern.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbInfoStern.TabIndex = 11
        Me.pbInfoStern.TabStop = False
        '
        'cbDisableSternLogik
        '
        Me.cbDisableSternLogik.BoxTextSpacing = 3
        Me.cbDisableSternLogik.ForeColor = System.Drawing.Color.Blue
        Me.cbDisableSternLogik.Location = New System.Drawing.Point(9, 47)
        Me.cbDisableSternLogik.Margin = New System.Windows.Forms.Padding(4)
        Me.cbDisableSternLogik.Name = "cbDisableSternLogik"
        Me.cbDisableSternLogik.Size = New System.Drawing.Size(130, 19)
        Me.cbDisableSternLogik.TabIndex = 10
        Me.cbDisableSternLogik.Text = "*-Logik &abschalten"
        Me.cbDisableSternLogik.UseVisualStyleBackColor = True
        '
        'chkStoppstelleAutomatisch
        '
        Me.chkStoppstelleAutomatisch.AutoSize = True
        Me.chkStoppstelleAutomatisch.BoxTextSpacing = 3
        Me.chkStoppstelleAutomatisch.ForeColor = System.Drawing.Color.Blue
        Me.chkStoppstelleAutomatisch.Location = New System.Drawing.Point(9, 20)
        Me.chkStoppstelleAutomatisch.Margin = New System.Windows.Forms.Padding(4)
        Me.chkStoppstelleAutomatisch.Name = "chkStoppstelleAutomatisch"
        Me.chkStoppstelleAutomatisch.Size = New System.Drawing.Size(195, 19)
        Me.chkStoppstelleAutomatisch.TabIndex = 9
        Me.chkStoppstelleAutomatisch.Text = "Sto&ppstellenmodus automatisch"
        Me.chkStoppstelleAutomatisch.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.optTextInsert2)
        Me.GroupBox3.Controls.Add(Me.optTextInsert1)
        Me.GroupBox3.Controls.Add(Me.optTextInsert0)
        Me.GroupBox3.Location = New System.Drawing.Point(13, 302)
        Me.GroupBox3.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox3.Size = New System.Drawing.Size(667, 95)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Einfügen"
        '
        'optTextInsert2
        '
        Me.optTextInsert2.AutoSize = True
        Me.optTextInsert2.ForeColor = System.Drawing.Color.Blue
        Me.optTextInsert2.Location = New System.Drawing.Point(9, 70)
        Me.optTextInsert2.Margin = New System.Windows.Forms.Padding(4)
        Me.optTextInsert2.Name = "optTextInsert2"
        Me.optTextInsert2.Size = New System.Drawing.Size(228, 19)
        Me.optTextInsert2.TabIndex = 13
        Me.optTextInsert2.TabStop = True
        Me.optTextInsert2.Text = "Textbaustein mit Formatierungen einfügen"
        Me.optTextInsert2.UseVisualStyleBackColor = True
        '
        'optTextInsert1
        '
        Me.optTextInsert1.AutoSize = True
        Me.optTextInsert1.ForeColor = System.Drawing.Color.Blue
        Me.optTextInsert1.Location = New System.Drawing.Point(9, 45)
        Me.optTextInsert1.Margin = New System.Windows.Forms.Padding(4)
        Me.optTextInsert1.Name = "optTextInsert1"
        Me.optTextInsert1.Size = New System.Drawing.Size(294, 19)
        Me.optTextInsert1.TabIndex = 12
        Me.optTextInsert1.TabStop = True
        Me.optTextInsert1.Text = "Textbaustein mit Schriftart und Formatierungen einfügen"
        Me.optTextInsert1.UseVisualStyleBackColor = True
        '
        'optTextInsert0
        '
        Me.optTextInsert0.AutoSize = True
        Me.optTextInsert0.ForeColor = System.Drawing.Color.Blue
        Me.optTextInsert0.Location = New System.Drawing.Point(9, 20)
        Me.optTextInsert0.Margin = New System.Windows.Forms.Padding(4)
        Me.optTextInsert0.Name = "optTextInsert0"
        Me.optTextInsert0.Size = New System.Drawing.Size(363, 19)
        Me.optTextInsert0.TabIndex = 11
        Me.optTextInsert0.TabStop = True
        Me.optTextInsert0.Text = "Textbaustein einf&ügen ohne Übernahme Schriftart und Formatierungen"
        Me.optTextInsert0.UseVisualStyleBackColor = True
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RaHelpProvider1.SetShowHelp(Me.XpToolBar1, False)
        Me.HelpProvider1.SetShowHelp(Me.XpToolBar1, False)
        Me.XpToolBar1.Size = New System.Drawing.Size(693, 26)
        Me.XpToolBar1.TabIndex = 15
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.cboEBriefkopf)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Location = New System.Drawing.Point(13, 93)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox1.Size = New System.Drawing.Size(667, 65)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        '
        'cboEBriefkopf
        '
        Me.cboEBriefkopf.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboEBriefkopf.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboEBriefkopf.DropDownWidth = 250
        Me.cboEBriefkopf.FormattingEnabled = True
        Me.cboEBriefkopf.Location = New System.Drawing.Point(9, 31)
        Me.cboEBriefkopf.Name = "cboEBriefkopf"
        Me.cboEBriefkopf.Size = New System.Drawing.Size(317, 21)
        Me.cboEBriefkopf.TabIndex = 3
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ForeColor = System.Drawing.Color.Blue
        Me.Label20.Location = New System.Drawing.Point(6, 13)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(89, 13)
        Me.Label20.TabIndex = 8
        Me.Label20.Text = "Briefköpfe E-Brief"
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.IsEinstellungenDialogAbschluss = True
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 516)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(693, 35)
        Me.XpsAbschluss1.TabIndex = 22
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.picInfo)
        Me.GroupBox2.Controls.Add(Me.chkFormatAkte)
        Me.GroupBox2.Location = New System.Drawing.Point(13, 36)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(667, 49)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "E-Mails automatisiert zur E-Akte speichern"
        '
        'picInfo
        '
        Me.picInfo.Image = My.Resources.Resources.info
        Me.picInfo.Location = New System.Drawing.Point(438, 22)
        Me.picInfo.Name = "picInfo"
        Me.picInfo.Size = New System.Drawing.Size(18, 18)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfo.TabIndex = 3
        Me.picInfo.TabStop = False
        '
        'chkFormatAkte
        '
        Me.chkFormatAkte.AutoSize = True
        Me.chkFormatAkte.BoxTextSpacing = 3
        Me.chkFormatAkte.ForeColor = System.Drawing.Color.Blue
        Me.chkFormatAkte.Location = New System.Drawing.Point(9, 22)
        Me.chkFormatAkte.Margin = New System.Windows.Forms.Padding(4)
        Me.chkFormatAkte.Name = "chkFormatAkte"
        Me.chkFormatAkte.Size = New System.Drawing.Size(313, 19)
        Me.chkFormatAkte.TabIndex = 1
        Me.chkFormatAkte.Text = "&Aktennummerneingabe nur mit ""/"" im ""An""-Feld zulassen"
        Me.chkFormatAkte.UseVisualStyleBackColor = True
        '
        'ToolTip2
        '
        Me.ToolTip2.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip2.ToolTipTitle = "Qualität"
        '
        'ToolTip1
        '
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Qualität"
        '
        'grpColorSettings
        '
        Me.grpColorSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpColorSettings.Controls.Add(Me.Label2)
        Me.grpColorSettings.Controls.Add(Me.OutlookButtonColorPicker)
        Me.grpColorSettings.Controls.Add(Me.Label1)
        Me.grpColorSettings.Controls.Add(Me.OutlookLabelColorPicker)
        Me.grpColorSettings.Controls.Add(Me.chkColorSettings)
        Me.grpColorSettings.Location = New System.Drawing.Point(13, 403)
        Me.grpColorSettings.Margin = New System.Windows.Forms.Padding(4)
        Me.grpColorSettings.Name = "grpColorSettings"
        Me.grpColorSettings.Padding = New System.Windows.Forms.Padding(4)
        Me.grpColorSettings.Size = New System.Drawing.Size(667, 49)
        Me.grpColorSettings.TabIndex = 14
        Me.grpColorSettings.TabStop = False
        Me.grpColorSettings.Text = "Farbeinstellung"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.Color.Blue
        Me.Label2.Location = New System.Drawing.Point(449, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(89, 13)
        Me.Label2.TabIndex = 18
        Me.Label2.Text = "Schaltflächentext"
        '
        'OutlookButtonColorPicker
        '
        Me.OutlookButtonColorPicker.Color = System.Drawing.Color.Black
        Me.OutlookButtonColorPicker.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.OutlookButtonColorPicker.Location = New System.Drawing.Point(542, 20)
        Me.OutlookButtonColorPicker.Name = "OutlookButtonColorPicker"
        Me.OutlookButtonColorPicker.Size = New System.Drawing.Size(100, 21)
        Me.OutlookButtonColorPicker.TabIndex = 19
        Me.OutlookButtonColorPicker.Text = "Black"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.Color.Blue
        Me.Label1.Location = New System.Drawing.Point(265, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 13)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "Beschriftung"
        '
        'OutlookLabelColorPicker
        '
        Me.OutlookLabelColorPicker.Color = System.Drawing.Color.Black
        Me.OutlookLabelColorPicker.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2013
        Me.OutlookLabelColorPicker.Location = New System.Drawing.Point(336, 20)
        Me.OutlookLabelColorPicker.Name = "OutlookLabelColorPicker"
        Me.OutlookLabelColorPicker.Size = New System.Drawing.Size(100, 21)
        Me.OutlookLabelColorPicker.TabIndex = 17
        Me.OutlookLabelColorPicker.Text = "Black"
        '
        'chkColorSettings
        '
        Me.chkColorSettings.AutoSize = True
        Me.chkColorSettings.BoxTextSpacing = 3
        Me.chkColorSettings.ForeColor = System.Drawing.Color.Blue
        Me.chkColorSettings.Location = New System.Drawing.Point(9, 22)
        Me.chkColorSettings.Margin = New System.Windows.Forms.Padding(4)
        Me.chkColorSettings.Name = "chkColorSettings"
        Me.chkColorSettings.Size = New System.Drawing.Size(200, 19)
        Me.chkColorSettings.TabIndex = 15
        Me.chkColorSettings.Text = "Individuelle Einstellung benutzen"
        Me.chkColorSettings.UseVisualStyleBackColor = True
        '
        'grpAnrede
        '
        Me.grpAnrede.Controls.Add(Me.picInfoAnrede)
        Me.grpAnrede.Controls.Add(Me.chkBriefanrede)
        Me.grpAnrede.Location = New System.Drawing.Point(13, 459)
        Me.grpAnrede.Name = "grpAnrede"
        Me.grpAnrede.Size = New System.Drawing.Size(667, 49)
        Me.grpAnrede.TabIndex = 20
        Me.grpAnrede.TabStop = False
        Me.grpAnrede.Text = "Automatische Briefanrede"
        '
        'picInfoAnrede
        '
        Me.picInfoAnrede.Image = My.Resources.Resources.info
        Me.picInfoAnrede.Location = New System.Drawing.Point(622, 19)
        Me.picInfoAnrede.Name = "picInfoAnrede"
        Me.picInfoAnrede.Size = New System.Drawing.Size(18, 18)
        Me.picInfoAnrede.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.picInfoAnrede.TabIndex = 22
        Me.picInfoAnrede.TabStop = False
        '
        'chkBriefanrede
        '
        Me.chkBriefanrede.AutoSize = True
        Me.chkBriefanrede.BoxTextSpacing = 3
        Me.chkBriefanrede.ForeColor = System.Drawing.Color.Blue
        Me.chkBriefanrede.Location = New System.Drawing.Point(9, 20)
        Me.chkBriefanrede.Margin = New System.Windows.Forms.Padding(4)
        Me.chkBriefanrede.Name = "chkBriefanrede"
        Me.chkBriefanrede.Size = New System.Drawing.Size(363, 19)
        Me.chkBriefanrede.TabIndex = 21
        Me.chkBriefanrede.Tag = " "
        Me.chkBriefanrede.Text = "&Bei Auswahl Empfänger über 'An' automatisch Briefanrede einfügen"
        Me.chkBriefanrede.UseVisualStyleBackColor = True
        '
        'ToolTip3
        '
        Me.ToolTip3.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip3.ToolTipTitle = "Qualität"
        '
        'frmOutlookOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(693, 551)
        Me.Controls.Add(Me.grpAnrede)
        Me.Controls.Add(Me.grpColorSettings)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.XPFraA2)
        Me.Controls.Add(Me.XPFraA1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOutlookOptions"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Einstellungen Outlook"
        Me.XPFraA1.ResumeLayout(False)
        Me.XPFraA1.PerformLayout()
        Me.XPFraA2.ResumeLayout(False)
        Me.XPFraA2.PerformLayout()
        CType(Me.pbInfoStern, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpColorSettings.ResumeLayout(False)
        Me.grpColorSettings.PerformLayout()
        CType(Me.OutlookButtonColorPicker, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OutlookLabelColorPicker, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAnrede.ResumeLayout(False)
        Me.grpAnrede.PerformLayout()
        CType(Me.picInfoAnrede, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XPFraA1 As System.Windows.Forms.GroupBox
    Friend WithEvents optDDdocX As galvolin.ui.XPRadioButton
    Friend WithEvents optDDdoc As galvolin.ui.XPRadioButton
    Friend WithEvents optDDrtf As galvolin.ui.XPRadioButton
    Friend WithEvents XPFraA2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkStoppstelleAutomatisch As galvolin.ui.XPCheckButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents optTextInsert2 As galvolin.ui.XPRadioButton
    Friend WithEvents optTextInsert1 As galvolin.ui.XPRadioButton
    Friend WithEvents optTextInsert0 As galvolin.ui.XPRadioButton
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cboEBriefkopf As System.Windows.Forms.ComboBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkFormatAkte As galvolin.ui.XPCheckButton
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents pbInfoStern As System.Windows.Forms.PictureBox
    Friend WithEvents cbDisableSternLogik As galvolin.ui.XPCheckButton
    Friend WithEvents grpColorSettings As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents OutlookButtonColorPicker As Infragistics.Win.UltraWinEditors.UltraColorPicker
    Friend WithEvents Label1 As Label
    Friend WithEvents OutlookLabelColorPicker As Infragistics.Win.UltraWinEditors.UltraColorPicker
    Friend WithEvents chkColorSettings As galvolin.ui.XPCheckButton
    Friend WithEvents grpAnrede As GroupBox
    Friend WithEvents chkBriefanrede As galvolin.ui.XPCheckButton
    Friend WithEvents picInfoAnrede As PictureBox
    Friend WithEvents ToolTip3 As ToolTip
End Class
End Namespace
