Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DMSSearchControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                If _ResultsViewDMSDocumentList IsNot Nothing Then
                    _ResultsViewDMSDocumentList.Dispose()
                    _ResultsViewDMSDocumentList = Nothing
                End If
                If _Trace IsNot Nothing Then
                    _Trace.Dispose()
                    _Trace = Nothing
                End If
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.frameBack = New galvolin.ui.XPFrame()
        Me.frameFilter = New galvolin.ui.XPFrame()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.FlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.gbVolltext = New System.Windows.Forms.GroupBox()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.chkAbsenderEmpfaenger = New galvolin.ui.XPCheckButton()
        Me.chkDateiname = New galvolin.ui.XPCheckButton()
        Me.chkSB = New galvolin.ui.XPCheckButton()
        Me.chkDZ = New galvolin.ui.XPCheckButton()
        Me.gbDate = New System.Windows.Forms.GroupBox()
        Me.dcBisDatum = New galvolin.ui.XPDateEdit()
        Me.lblDatumBis = New System.Windows.Forms.Label()
        Me.dcVonDatum = New galvolin.ui.XPDateEdit()
        Me.lblDatumVon = New System.Windows.Forms.Label()
        Me.chkDatum = New galvolin.ui.XPCheckButton()
        Me.gbOthers = New System.Windows.Forms.GroupBox()
        Me.cmbBemerkung = New galvolin.ui.XPComfo()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cmbSchlagwort = New galvolin.ui.XPComfo()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbRubrik = New galvolin.ui.XPComfo()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.frameAuswahl = New galvolin.ui.XPFrame()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.panelSource = New System.Windows.Forms.Panel()
        Me.optResults = New galvolin.ui.XPRadioButton()
        Me.optAlleAkten = New galvolin.ui.XPRadioButton()
        Me.optAktuelleEAkte = New galvolin.ui.XPRadioButton()
        Me.panelSuche = New System.Windows.Forms.Panel()
        Me.btnHelpSearch = New System.Windows.Forms.PictureBox()
        Me.txtSuch = New galvolin.ui.XPTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.panelInfo01 = New System.Windows.Forms.Panel()
        Me.lblInfo2 = New System.Windows.Forms.Label()
        Me.lblInfo1 = New System.Windows.Forms.Label()
        Me.btnStart = New galvolin.ui.XPButton()
        Me.frameBack.SuspendLayout()
        Me.frameFilter.SuspendLayout()
        Me.FlowLayoutPanel.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.gbVolltext.SuspendLayout()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.gbDate.SuspendLayout()
        Me.gbOthers.SuspendLayout()
        Me.frameAuswahl.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.panelSource.SuspendLayout()
        Me.panelSuche.SuspendLayout()
        CType(Me.btnHelpSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelInfo01.SuspendLayout()
        Me.SuspendLayout()
        '
        'frameBack
        '
        Me.frameBack.BackColor = System.Drawing.Color.FromArgb(180, 183, 202)
        Me.frameBack.Controls.Add(Me.frameFilter)
        Me.frameBack.Controls.Add(Me.frameAuswahl)
        Me.frameBack.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frameBack.Location = New System.Drawing.Point(0, 0)
        Me.frameBack.Name = "frameBack"
        Me.frameBack.Size = New System.Drawing.Size(790, 528)
        Me.frameBack.Style = galvolin.ui.XPFameStyle.Background
        Me.frameBack.TabIndex = 3
        Me.frameBack.TabStop = False
        Me.frameBack.Text = "XpFrame1"
        '
        'frameFilter
        '
        Me.frameFilter.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.frameFilter.BackColor = System.Drawing.Color.FromArgb(246, 246, 246)
        Me.frameFilter.Controls.Add(Me.btnFilter)
        Me.frameFilter.Controls.Add(Me.FlowLayoutPanel)
        Me.frameFilter.Location = New System.Drawing.Point(3, 205)
        Me.frameFilter.Name = "frameFilter"
        Me.frameFilter.Size = New System.Drawing.Size(784, 316)
        Me.frameFilter.Style = galvolin.ui.XPFameStyle.Normal
        Me.frameFilter.TabIndex = 1
        Me.frameFilter.TabStop = False
        Me.frameFilter.Text = "Filteroptionen"
        '
        'btnFilter
        '
        Me.btnFilter.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.btnFilter.AutoSize = True
        Me.btnFilter.FlatAppearance.BorderSize = 0
        Me.btnFilter.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnFilter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnFilter.ForeColor = System.Drawing.Color.Blue
        Me.btnFilter.Location = New System.Drawing.Point(765, 6)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(13, 13)
        Me.btnFilter.TabIndex = 19
        Me.btnFilter.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel
        '
        Me.FlowLayoutPanel.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.FlowLayoutPanel.Controls.Add(Me.Panel3)
        Me.FlowLayoutPanel.Controls.Add(Me.gbOthers)
        Me.FlowLayoutPanel.Location = New System.Drawing.Point(3, 19)
        Me.FlowLayoutPanel.Name = "FlowLayoutPanel"
        Me.FlowLayoutPanel.Size = New System.Drawing.Size(771, 292)
        Me.FlowLayoutPanel.TabIndex = 18
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.gbVolltext)
        Me.Panel3.Controls.Add(Me.gbDate)
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(457, 109)
        Me.Panel3.TabIndex = 6
        '
        'gbVolltext
        '
        Me.gbVolltext.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.gbVolltext.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.gbVolltext.Controls.Add(Me.FlowLayoutPanel2)
        Me.gbVolltext.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbVolltext.Location = New System.Drawing.Point(4, 51)
        Me.gbVolltext.Name = "gbVolltext"
        Me.gbVolltext.Size = New System.Drawing.Size(447, 50)
        Me.gbVolltext.TabIndex = 20
        Me.gbVolltext.TabStop = False
        Me.gbVolltext.Text = "Suchbereich"
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Controls.Add(Me.chkAbsenderEmpfaenger)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkDateiname)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkSB)
        Me.FlowLayoutPanel2.Controls.Add(Me.chkDZ)
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(6, 19)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(429, 25)
        Me.FlowLayoutPanel2.TabIndex = 14
        '
        'chkAbsenderEmpfaenger
        '
        Me.chkAbsenderEmpfaenger.AutoSize = True
        Me.chkAbsenderEmpfaenger.BoxTextSpacing = 3
        Me.chkAbsenderEmpfaenger.Location = New System.Drawing.Point(0, 3)
        Me.chkAbsenderEmpfaenger.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.chkAbsenderEmpfaenger.Name = "chkAbsenderEmpfaenger"
        Me.chkAbsenderEmpfaenger.Size = New System.Drawing.Size(153, 19)
        Me.chkAbsenderEmpfaenger.TabIndex = 10
        Me.chkAbsenderEmpfaenger.Text = "Absender / &Empfänger"
        Me.chkAbsenderEmpfaenger.UseVisualStyleBackColor = True
        '
        'chkDateiname
        '
        Me.chkDateiname.AutoSize = True
        Me.chkDateiname.BoxTextSpacing = 3
        Me.chkDateiname.Location = New System.Drawing.Point(159, 3)
        Me.chkDateiname.Name = "chkDateiname"
        Me.chkDateiname.Size = New System.Drawing.Size(97, 19)
        Me.chkDateiname.TabIndex = 12
        Me.chkDateiname.Text = "Dateina&me"
        Me.chkDateiname.UseVisualStyleBackColor = True
        '
        'chkSB
        '
        Me.chkSB.AutoSize = True
        Me.chkSB.BoxTextSpacing = 3
        Me.chkSB.Location = New System.Drawing.Point(262, 3)
        Me.chkSB.Name = "chkSB"
        Me.chkSB.Size = New System.Drawing.Size(118, 19)
        Me.chkSB.TabIndex = 11
        Me.chkSB.Text = "Sa&chbearbeiter"
        Me.chkSB.UseVisualStyleBackColor = True
        '
        'chkDZ
        '
        Me.chkDZ.AutoSize = True
        Me.chkDZ.BoxTextSpacing = 3
        Me.chkDZ.Location = New System.Drawing.Point(3, 28)
        Me.chkDZ.Name = "chkDZ"
        Me.chkDZ.Size = New System.Drawing.Size(111, 19)
        Me.chkDZ.TabIndex = 13
        Me.chkDZ.Text = "Dik&tatzeichen"
        Me.chkDZ.UseVisualStyleBackColor = True
        '
        'gbDate
        '
        Me.gbDate.Controls.Add(Me.dcBisDatum)
        Me.gbDate.Controls.Add(Me.lblDatumBis)
        Me.gbDate.Controls.Add(Me.dcVonDatum)
        Me.gbDate.Controls.Add(Me.lblDatumVon)
        Me.gbDate.Controls.Add(Me.chkDatum)
        Me.gbDate.Location = New System.Drawing.Point(4, 0)
        Me.gbDate.Name = "gbDate"
        Me.gbDate.Size = New System.Drawing.Size(447, 45)
        Me.gbDate.TabIndex = 23
        Me.gbDate.TabStop = False
        '
        'dcBisDatum
        '
        Me.dcBisDatum.Cursor = System.Windows.Forms.Cursors.Default
        Me.dcBisDatum.Location = New System.Drawing.Point(262, 15)
        Me.dcBisDatum.MaxLength = 10
        Me.dcBisDatum.MinDate = New System.Nullable(Of Date)(New Date(1950, 1, 1, 0, 0, 0, 0))
        Me.dcBisDatum.Name = "dcBisDatum"
        Me.dcBisDatum.Size = New System.Drawing.Size(80, 20)
        Me.dcBisDatum.TabIndex = 22
        Me.dcBisDatum.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'lblDatumBis
        '
        Me.lblDatumBis.AutoSize = True
        Me.lblDatumBis.Location = New System.Drawing.Point(229, 18)
        Me.lblDatumBis.Name = "lblDatumBis"
        Me.lblDatumBis.Size = New System.Drawing.Size(24, 13)
        Me.lblDatumBis.TabIndex = 21
        Me.lblDatumBis.Text = "B&is:"
        '
        'dcVonDatum
        '
        Me.dcVonDatum.Cursor = System.Windows.Forms.Cursors.Default
        Me.dcVonDatum.Location = New System.Drawing.Point(121, 15)
        Me.dcVonDatum.MaxLength = 10
        Me.dcVonDatum.MinDate = New System.Nullable(Of Date)(New Date(1950, 1, 1, 0, 0, 0, 0))
        Me.dcVonDatum.Name = "dcVonDatum"
        Me.dcVonDatum.Size = New System.Drawing.Size(80, 20)
        Me.dcVonDatum.TabIndex = 20
        Me.dcVonDatum.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'lblDatumVon
        '
        Me.lblDatumVon.AutoSize = True
        Me.lblDatumVon.Location = New System.Drawing.Point(88, 18)
        Me.lblDatumVon.Name = "lblDatumVon"
        Me.lblDatumVon.Size = New System.Drawing.Size(29, 13)
        Me.lblDatumVon.TabIndex = 19
        Me.lblDatumVon.Text = "&Von:"
        '
        'chkDatum
        '
        Me.chkDatum.AutoSize = True
        Me.chkDatum.BoxTextSpacing = 3
        Me.chkDatum.Location = New System.Drawing.Point(6, 17)
        Me.chkDatum.Name = "chkDatum"
        Me.chkDatum.Size = New System.Drawing.Size(77, 19)
        Me.chkDatum.TabIndex = 18
        Me.chkDatum.Text = "&Datum"
        Me.chkDatum.UseVisualStyleBackColor = True
        '
        'gbOthers
        '
        Me.gbOthers.Controls.Add(Me.cmbBemerkung)
        Me.gbOthers.Controls.Add(Me.Label4)
        Me.gbOthers.Controls.Add(Me.cmbSchlagwort)
        Me.gbOthers.Controls.Add(Me.Label3)
        Me.gbOthers.Controls.Add(Me.cmbRubrik)
        Me.gbOthers.Controls.Add(Me.Label2)
        Me.gbOthers.Location = New System.Drawing.Point(3, 112)
        Me.gbOthers.Name = "gbOthers"
        Me.gbOthers.Size = New System.Drawing.Size(454, 96)
        Me.gbOthers.TabIndex = 22
        Me.gbOthers.TabStop = False
        '
        'cmbBemerkung
        '
        Me.cmbBemerkung.AfterEditFindOldEntryInColNr = 0
        Me.cmbBemerkung.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.cmbBemerkung.DropDownHeight = 0
        Me.cmbBemerkung.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbBemerkung.Location = New System.Drawing.Point(91, 65)
        Me.cmbBemerkung.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbBemerkung.Maske = galvolin.common.contracts.XPMasken.Bemerkung
        Me.cmbBemerkung.Name = "cmbBemerkung"
        Me.cmbBemerkung.Size = New System.Drawing.Size(351, 21)
        Me.cmbBemerkung.TabIndex = 17
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(3, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "&Bemerkung:"
        '
        'cmbSchlagwort
        '
        Me.cmbSchlagwort.AfterEditFindOldEntryInColNr = 0
        Me.cmbSchlagwort.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.cmbSchlagwort.DropDownHeight = 0
        Me.cmbSchlagwort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSchlagwort.ErsterEintragLeer = True
        Me.cmbSchlagwort.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbSchlagwort.Location = New System.Drawing.Point(91, 39)
        Me.cmbSchlagwort.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbSchlagwort.Maske = galvolin.common.contracts.XPMasken.Schlagwort
        Me.cmbSchlagwort.MultiSelect = True
        Me.cmbSchlagwort.Name = "cmbSchlagwort"
        Me.cmbSchlagwort.Size = New System.Drawing.Size(351, 21)
        Me.cmbSchlagwort.TabIndex = 15
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(63, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Schlag&wort:"
        '
        'cmbRubrik
        '
        Me.cmbRubrik.AfterEditFindOldEntryInColNr = 0
        Me.cmbRubrik.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.cmbRubrik.DropDownHeight = 0
        Me.cmbRubrik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRubrik.ErsterEintragLeer = True
        Me.cmbRubrik.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbRubrik.Location = New System.Drawing.Point(91, 13)
        Me.cmbRubrik.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbRubrik.Maske = galvolin.common.contracts.XPMasken.Rubrik
        Me.cmbRubrik.MultiSelect = True
        Me.cmbRubrik.Name = "cmbRubrik"
        Me.cmbRubrik.Size = New System.Drawing.Size(351, 21)
        Me.cmbRubrik.TabIndex = 13
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "&Rubrik:"
        '
        'frameAuswahl
        '
        Me.frameAuswahl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.frameAuswahl.BackColor = System.Drawing.Color.FromArgb(246, 246, 246)
        Me.frameAuswahl.Controls.Add(Me.FlowLayoutPanel1)
        Me.frameAuswahl.Controls.Add(Me.btnStart)
        Me.frameAuswahl.Location = New System.Drawing.Point(3, 3)
        Me.frameAuswahl.Name = "frameAuswahl"
        Me.frameAuswahl.Size = New System.Drawing.Size(784, 196)
        Me.frameAuswahl.Style = galvolin.ui.XPFameStyle.Normal
        Me.frameAuswahl.TabIndex = 0
        Me.frameAuswahl.TabStop = False
        Me.frameAuswahl.Text = "Suche in"
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.FlowLayoutPanel1.Controls.Add(Me.panelSource)
        Me.FlowLayoutPanel1.Controls.Add(Me.panelSuche)
        Me.FlowLayoutPanel1.Controls.Add(Me.panelInfo01)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(7, 23)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(682, 157)
        Me.FlowLayoutPanel1.TabIndex = 5
        '
        'panelSource
        '
        Me.panelSource.Controls.Add(Me.optResults)
        Me.panelSource.Controls.Add(Me.optAlleAkten)
        Me.panelSource.Controls.Add(Me.optAktuelleEAkte)
        Me.panelSource.Location = New System.Drawing.Point(3, 3)
        Me.panelSource.Name = "panelSource"
        Me.panelSource.Size = New System.Drawing.Size(450, 25)
        Me.panelSource.TabIndex = 4
        '
        'optResults
        '
        Me.optResults.AutoSize = True
        Me.optResults.Location = New System.Drawing.Point(277, 2)
        Me.optResults.Name = "optResults"
        Me.optResults.Size = New System.Drawing.Size(90, 19)
        Me.optResults.TabIndex = 2
        Me.optResults.TabStop = True
        Me.optResults.Text = "Er&gebnisliste"
        Me.optResults.UseVisualStyleBackColor = True
        '
        'optAlleAkten
        '
        Me.optAlleAkten.AutoSize = True
        Me.optAlleAkten.Checked = True
        Me.optAlleAkten.Location = New System.Drawing.Point(2, 1)
        Me.optAlleAkten.Name = "optAlleAkten"
        Me.optAlleAkten.Size = New System.Drawing.Size(89, 19)
        Me.optAlleAkten.TabIndex = 0
        Me.optAlleAkten.TabStop = True
        Me.optAlleAkten.Text = "A&lle E-Akten"
        Me.optAlleAkten.UseVisualStyleBackColor = True
        '
        'optAktuelleEAkte
        '
        Me.optAktuelleEAkte.AutoSize = True
        Me.optAktuelleEAkte.Location = New System.Drawing.Point(133, 1)
        Me.optAktuelleEAkte.Name = "optAktuelleEAkte"
        Me.optAktuelleEAkte.Size = New System.Drawing.Size(104, 19)
        Me.optAktuelleEAkte.TabIndex = 1
        Me.optAktuelleEAkte.TabStop = True
        Me.optAktuelleEAkte.Text = "&Aktuelle E-Akte"
        Me.optAktuelleEAkte.UseVisualStyleBackColor = True
        '
        'panelSuche
        '
        Me.panelSuche.Controls.Add(Me.btnHelpSearch)
        Me.panelSuche.Controls.Add(Me.txtSuch)
        Me.panelSuche.Controls.Add(Me.Label1)
        Me.panelSuche.Location = New System.Drawing.Point(3, 34)
        Me.panelSuche.Name = "panelSuche"
        Me.panelSuche.Size = New System.Drawing.Size(450, 31)
        Me.panelSuche.TabIndex = 6
        '
        'btnHelpSearch
        '
        Me.btnHelpSearch.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnHelpSearch.Location = New System.Drawing.Point(416, 5)
        Me.btnHelpSearch.Name = "btnHelpSearch"
        Me.btnHelpSearch.Size = New System.Drawing.Size(16, 16)
        Me.btnHelpSearch.TabIndex = 4
        Me.btnHelpSearch.TabStop = False
        '
        'txtSuch
        '
        Me.txtSuch.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.txtSuch.Location = New System.Drawing.Point(78, 2)
        Me.txtSuch.Name = "txtSuch"
        Me.txtSuch.Size = New System.Drawing.Size(330, 20)
        Me.txtSuch.TabIndex = 3
        Me.txtSuch.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 4)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "S&uchbegriff:"
        '
        'panelInfo01
        '
        Me.panelInfo01.Controls.Add(Me.lblInfo2)
        Me.panelInfo01.Controls.Add(Me.lblInfo1)
        Me.panelInfo01.Location = New System.Drawing.Point(3, 70)
        Me.panelInfo01.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.panelInfo01.Name = "panelInfo01"
        Me.panelInfo01.Size = New System.Drawing.Size(477, 77)
        Me.panelInfo01.TabIndex = 7
        Me.panelInfo01.Visible = False
        '
        'lblInfo2
        '
        Me.lblInfo2.Location = New System.Drawing.Point(3, 58)
        Me.lblInfo2.Name = "lblInfo2"
        Me.lblInfo2.Size = New System.Drawing.Size(447, 19)
        Me.lblInfo2.TabIndex = 1
        Me.lblInfo2.Text = "lblInfo2"
        Me.lblInfo2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblInfo1
        '
        Me.lblInfo1.Location = New System.Drawing.Point(3, 2)
        Me.lblInfo1.Name = "lblInfo1"
        Me.lblInfo1.Size = New System.Drawing.Size(429, 56)
        Me.lblInfo1.TabIndex = 0
        Me.lblInfo1.Text = "lblInfo1"
        Me.lblInfo1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'btnStart
        '
        Me.btnStart.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.btnStart.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.btnStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnStart.Location = New System.Drawing.Point(697, 26)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(78, 25)
        Me.btnStart.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Start
        Me.btnStart.TabIndex = 3
        Me.btnStart.Text = "&Start"
        Me.btnStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'DMSSearchControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.Controls.Add(Me.frameBack)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Name = "DMSSearchControl"
        Me.Size = New System.Drawing.Size(790, 528)
        Me.frameBack.ResumeLayout(False)
        Me.frameFilter.ResumeLayout(False)
        Me.frameFilter.PerformLayout()
        Me.FlowLayoutPanel.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.gbVolltext.ResumeLayout(False)
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.gbDate.ResumeLayout(False)
        Me.gbDate.PerformLayout()
        Me.gbOthers.ResumeLayout(False)
        Me.gbOthers.PerformLayout()
        Me.frameAuswahl.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.panelSource.ResumeLayout(False)
        Me.panelSource.PerformLayout()
        Me.panelSuche.ResumeLayout(False)
        Me.panelSuche.PerformLayout()
        CType(Me.btnHelpSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelInfo01.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents frameBack As galvolin.ui.XPFrame
    Friend WithEvents frameFilter As galvolin.ui.XPFrame
    Friend WithEvents frameAuswahl As galvolin.ui.XPFrame
    Friend WithEvents optAktuelleEAkte As galvolin.ui.XPRadioButton
    Friend WithEvents optAlleAkten As galvolin.ui.XPRadioButton
    Friend WithEvents FlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents gbVolltext As System.Windows.Forms.GroupBox
    Friend WithEvents txtSuch As galvolin.ui.XPTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents gbOthers As System.Windows.Forms.GroupBox
    Friend WithEvents cmbBemerkung As galvolin.ui.XPComfo
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cmbSchlagwort As galvolin.ui.XPComfo
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbRubrik As galvolin.ui.XPComfo
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents gbDate As System.Windows.Forms.GroupBox
    Friend WithEvents dcBisDatum As galvolin.ui.XPDateEdit
    Friend WithEvents lblDatumBis As System.Windows.Forms.Label
    Friend WithEvents dcVonDatum As galvolin.ui.XPDateEdit
    Friend WithEvents lblDatumVon As System.Windows.Forms.Label
    Friend WithEvents chkDatum As galvolin.ui.XPCheckButton
    Friend WithEvents chkDZ As galvolin.ui.XPCheckButton
    Friend WithEvents chkDateiname As galvolin.ui.XPCheckButton
    Friend WithEvents chkSB As galvolin.ui.XPCheckButton
    Friend WithEvents chkAbsenderEmpfaenger As galvolin.ui.XPCheckButton
    Friend WithEvents optResults As galvolin.ui.XPRadioButton
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents panelSource As System.Windows.Forms.Panel
    Friend WithEvents panelSuche As System.Windows.Forms.Panel
    Friend WithEvents btnStart As galvolin.ui.XPButton
    Friend WithEvents btnFilter As System.Windows.Forms.Button
    Friend WithEvents btnHelpSearch As System.Windows.Forms.PictureBox
    Friend WithEvents panelInfo01 As System.Windows.Forms.Panel
    Friend WithEvents lblInfo2 As System.Windows.Forms.Label
    Friend WithEvents lblInfo1 As System.Windows.Forms.Label
End Class
End Namespace
