<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEAkte3
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Das Formular überschreibt den Löschvorgang der Basisklasse, um Komponenten zu bereinigen.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents RAGridII1 As galvolin.ui.XPGrid
	Public WithEvents XPSAbschluss1 As galvolin.ui.XPSAbschluss
	Public WithEvents XPToolBar1 As galvolin.ui.XPToolBar
	Public WithEvents AktennrControl1 As galvolin.stm.ui.XPAktenNr
	Public WithEvents lblKurzbez As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.RAGridII1 = New galvolin.ui.XPGrid
		Me.XPSAbschluss1 = New galvolin.ui.XPSAbschluss
		Me.chkPDF = New galvolin.ui.XPCheckButton
		Me.XPToolBar1 = New galvolin.ui.XPToolBar
		Me.lblKurzbez = New System.Windows.Forms.Label
		Me.Label2 = New System.Windows.Forms.Label
		Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
		Me.cmbRubrik = New System.Windows.Forms.ComboBox
		Me.panTitle = New System.Windows.Forms.Panel
		Me.picCancel = New System.Windows.Forms.PictureBox
		Me.lblTitle = New System.Windows.Forms.Label
		Me.picTitle = New System.Windows.Forms.PictureBox
		Me.panLine = New System.Windows.Forms.Panel
		Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
		Me.lblSchlagwort = New System.Windows.Forms.Label
		Me.lblRubrik = New System.Windows.Forms.Label
		Me.lblUNterordner = New System.Windows.Forms.Label
		Me.AktennrControl1 = New galvolin.stm.ui.XPAktenNr
		Me.XpComfoRubrik = New galvolin.ui.XPComfo
		Me.cmbSchlagwort = New galvolin.ui.XPComfoBase
		Me.cmbUnterordner = New galvolin.ui.XPComfoBase
		CType(Me.RAGridII1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.XPSAbschluss1.SuspendLayout()
		Me.panTitle.SuspendLayout()
		CType(Me.picCancel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.picTitle, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'RAGridII1
		'
		Me.RAGridII1.AllowUserToAddRows = False
		Me.RAGridII1.AllowUserToDeleteRows = False
		Me.RAGridII1.BackgroundColor = System.Drawing.Color.White
		Me.RAGridII1.BorderColor = System.Drawing.Color.Gray
		Me.RAGridII1.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.RAGridII1.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
		DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
		DataGridViewCellStyle1.BackColor = System.Drawing.Color.Transparent
		DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.RAGridII1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
		Me.RAGridII1.ColumnHeadersHeight = 25
		Me.RAGridII1.Cursor = System.Windows.Forms.Cursors.Default
		DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
		DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
		DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
		DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
		Me.RAGridII1.DefaultCellStyle = DataGridViewCellStyle2
		Me.RAGridII1.DrawCellBorders = False
		Me.RAGridII1.DrawCellDividerH = False
		Me.RAGridII1.DrawCellDividerV = False
		Me.RAGridII1.FooterFont = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.RAGridII1.FormatString = ""
		Me.RAGridII1.GridColor = System.Drawing.Color.Gray
		Me.RAGridII1.Location = New System.Drawing.Point(12, 74)
		Me.RAGridII1.Name = "RAGridII1"
		Me.RAGridII1.PrintFitToPageWidth = True
		Me.RAGridII1.PrintIgnoreStyles = False
		Me.RAGridII1.PrintShowPreview = False
		Me.RAGridII1.ReadOnly = True
		Me.RAGridII1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.RAGridII1.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
		DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
		DataGridViewCellStyle3.BackColor = System.Drawing.Color.Gray
		DataGridViewCellStyle3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
		DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
		DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
		DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
		Me.RAGridII1.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
		Me.RAGridII1.RowTemplate.Height = 24
		Me.RAGridII1.RTFNoColor = False
		Me.RAGridII1.RtfWidth = 0
		Me.RAGridII1.Size = New System.Drawing.Size(818, 393)
		Me.RAGridII1.TabIndex = 3
		Me.RAGridII1.TitleFont = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		'
		'XPSAbschluss1
		'
		Me.XPSAbschluss1.Anchor = System.Windows.Forms.AnchorStyles.None
		Me.XPSAbschluss1.BackColor = System.Drawing.Color.White
		Me.XPSAbschluss1.CausesValidation = False
		Me.XPSAbschluss1.CheckBoxDruckenChecked = False
		Me.XPSAbschluss1.CheckBoxDruckenVisible = False
		Me.XPSAbschluss1.CheckBoxEAkteChecked = False
		Me.XPSAbschluss1.CheckBoxEAkteVisible = False
		Me.XPSAbschluss1.Controls.Add(Me.chkPDF)
		Me.XPSAbschluss1.Location = New System.Drawing.Point(12, 473)
		Me.XPSAbschluss1.Name = "XPSAbschluss1"
		Me.XPSAbschluss1.Size = New System.Drawing.Size(816, 35)
		Me.XPSAbschluss1.TabIndex = 4
		Me.XPSAbschluss1.TabStop = False
		'
		'chkPDF
		'
		Me.chkPDF.AutoSize = True
		Me.chkPDF.BoxTextSpacing = 3
		Me.chkPDF.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkPDF.Location = New System.Drawing.Point(6, 7)
		Me.chkPDF.Name = "chkPDF"
		Me.chkPDF.Size = New System.Drawing.Size(308, 23)
		Me.chkPDF.TabIndex = 4
		Me.chkPDF.Text = "Ausgewählte Dateien im Format &PDF anfügen"
		Me.chkPDF.UseVisualStyleBackColor = True
		Me.chkPDF.Visible = False
		'
		'XPToolBar1
		'
		Me.XPToolBar1.BackColor = System.Drawing.Color.FromArgb(CType(CType(132, Byte), Integer), CType(CType(171, Byte), Integer), CType(CType(227, Byte), Integer))
		Me.XPToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.XPToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.XPToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
		Me.XPToolBar1.Location = New System.Drawing.Point(0, 0)
		Me.XPToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
		Me.XPToolBar1.Name = "XPToolBar1"
		Me.XPToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
		Me.XPToolBar1.Size = New System.Drawing.Size(761, 26)
		Me.XPToolBar1.TabIndex = 5
		Me.XPToolBar1.Visible = False
		'
		'lblKurzbez
		'
		Me.lblKurzbez.AutoSize = True
		Me.lblKurzbez.BackColor = System.Drawing.Color.Transparent
		Me.lblKurzbez.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblKurzbez.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblKurzbez.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblKurzbez.Location = New System.Drawing.Point(173, 46)
		Me.lblKurzbez.Name = "lblKurzbez"
		Me.lblKurzbez.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblKurzbez.Size = New System.Drawing.Size(0, 17)
		Me.lblKurzbez.TabIndex = 2
		Me.lblKurzbez.UseMnemonic = False
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.BackColor = System.Drawing.Color.Transparent
		Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label2.Location = New System.Drawing.Point(5, 46)
		Me.Label2.Name = "Label2"
		Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label2.Size = New System.Drawing.Size(36, 17)
		Me.Label2.TabIndex = 0
		Me.Label2.Text = "&Akte:"
		'
		'cmbRubrik
		'
		Me.cmbRubrik.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbRubrik.FormattingEnabled = True
		Me.cmbRubrik.Location = New System.Drawing.Point(580, 43)
		Me.cmbRubrik.Name = "cmbRubrik"
		Me.cmbRubrik.Size = New System.Drawing.Size(122, 25)
		Me.cmbRubrik.TabIndex = 8
		'
		'panTitle
		'
		Me.panTitle.BackColor = System.Drawing.Color.White
		Me.panTitle.Controls.Add(Me.picCancel)
		Me.panTitle.Controls.Add(Me.lblTitle)
		Me.panTitle.Controls.Add(Me.picTitle)
		Me.panTitle.Location = New System.Drawing.Point(1, 1)
		Me.panTitle.Name = "panTitle"
		Me.panTitle.Size = New System.Drawing.Size(491, 32)
		Me.panTitle.TabIndex = 21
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
		Me.picTitle.Image = My.Resources.Resources.DM32ICO
		Me.picTitle.Location = New System.Drawing.Point(5, 1)
		Me.picTitle.Name = "picTitle"
		Me.picTitle.Size = New System.Drawing.Size(28, 28)
		Me.picTitle.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
		Me.picTitle.TabIndex = 0
		Me.picTitle.TabStop = False
		'
		'panLine
		'
		Me.panLine.BackColor = System.Drawing.Color.DimGray
		Me.panLine.Location = New System.Drawing.Point(3, 2)
		Me.panLine.Name = "panLine"
		Me.panLine.Size = New System.Drawing.Size(649, 30)
		Me.panLine.TabIndex = 22
		'
		'lblSchlagwort
		'
		Me.lblSchlagwort.BackColor = System.Drawing.Color.Transparent
		Me.lblSchlagwort.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblSchlagwort.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblSchlagwort.ForeColor = System.Drawing.Color.Silver
		Me.lblSchlagwort.Location = New System.Drawing.Point(456, 47)
		Me.lblSchlagwort.Name = "lblSchlagwort"
		Me.lblSchlagwort.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblSchlagwort.Size = New System.Drawing.Size(95, 17)
		Me.lblSchlagwort.TabIndex = 24
		Me.lblSchlagwort.Text = "Schlagwort"
		Me.lblSchlagwort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblRubrik
		'
		Me.lblRubrik.BackColor = System.Drawing.Color.Transparent
		Me.lblRubrik.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblRubrik.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblRubrik.ForeColor = System.Drawing.Color.Silver
		Me.lblRubrik.Location = New System.Drawing.Point(584, 46)
		Me.lblRubrik.Name = "lblRubrik"
		Me.lblRubrik.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblRubrik.Size = New System.Drawing.Size(98, 20)
		Me.lblRubrik.TabIndex = 25
		Me.lblRubrik.Text = "Rubrik"
		Me.lblRubrik.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'lblUNterordner
		'
		Me.lblUNterordner.BackColor = System.Drawing.Color.Transparent
		Me.lblUNterordner.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblUNterordner.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblUNterordner.ForeColor = System.Drawing.Color.Silver
		Me.lblUNterordner.Location = New System.Drawing.Point(712, 47)
		Me.lblUNterordner.Name = "lblUNterordner"
		Me.lblUNterordner.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblUNterordner.Size = New System.Drawing.Size(95, 17)
		Me.lblUNterordner.TabIndex = 26
		Me.lblUNterordner.Text = "Unterordner"
		Me.lblUNterordner.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		'
		'AktennrControl1
		'
		Me.AktennrControl1.AbgelegtZulaessig = True
		Me.AktennrControl1.AktenNrVorschlag = galvolin.stm.ui.AktenNrVorschlagEnum.KeinVorschlag
		Me.AktennrControl1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.AktennrControl1.LabelWidth = 100
		Me.AktennrControl1.lLeseart = CType(127, galvolin.stm.clsAktenroutinen.raEnumlleseart)
		Me.AktennrControl1.Location = New System.Drawing.Point(47, 43)
		Me.AktennrControl1.MinimumSize = New System.Drawing.Size(81, 20)
		Me.AktennrControl1.Name = "AktennrControl1"
		Me.AktennrControl1.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
		Me.AktennrControl1.Size = New System.Drawing.Size(119, 26)
		Me.AktennrControl1.TabIndex = 1
		'
		'XpComfoRubrik
		'
		Me.XpComfoRubrik.AfterEditFindOldEntryInColNr = 0
		Me.XpComfoRubrik.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.XpComfoRubrik.DropDownHeight = 0
		Me.XpComfoRubrik.FlatStyle = System.Windows.Forms.FlatStyle.Standard
		Me.XpComfoRubrik.Font = New System.Drawing.Font("Segoe UI", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.XpComfoRubrik.Location = New System.Drawing.Point(580, 43)
		Me.XpComfoRubrik.Margin = New System.Windows.Forms.Padding(0)
		Me.XpComfoRubrik.Name = "XpComfoRubrik"
		Me.XpComfoRubrik.Size = New System.Drawing.Size(122, 26)
		Me.XpComfoRubrik.TabIndex = 27
		'
		'cmbSchlagwort
		'
		Me.cmbSchlagwort.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
		Me.cmbSchlagwort.DropDownHeight = 0
		Me.cmbSchlagwort.DropDownWidth = 33
		Me.cmbSchlagwort.ErsterEintragLeer = True
		Me.cmbSchlagwort.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbSchlagwort.FormattingEnabled = True
		Me.cmbSchlagwort.Location = New System.Drawing.Point(452, 43)
		Me.cmbSchlagwort.Name = "cmbSchlagwort"
		Me.cmbSchlagwort.NoDel = False
		Me.cmbSchlagwort.NoEdit = False
		Me.cmbSchlagwort.NoInsert = False
		Me.cmbSchlagwort.NoMove = False
		Me.cmbSchlagwort.Size = New System.Drawing.Size(122, 26)
		Me.cmbSchlagwort.TabIndex = 28
		'
		'cmbUnterordner
		'
		Me.cmbUnterordner.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
		Me.cmbUnterordner.DropDownHeight = 0
		Me.cmbUnterordner.DropDownWidth = 33
		Me.cmbUnterordner.ErsterEintragLeer = True
		Me.cmbUnterordner.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmbUnterordner.FormattingEnabled = True
		Me.cmbUnterordner.Location = New System.Drawing.Point(708, 43)
		Me.cmbUnterordner.Name = "cmbUnterordner"
		Me.cmbUnterordner.NoDel = False
		Me.cmbUnterordner.NoEdit = False
		Me.cmbUnterordner.NoInsert = False
		Me.cmbUnterordner.NoMove = False
		Me.cmbUnterordner.Size = New System.Drawing.Size(122, 26)
		Me.cmbUnterordner.TabIndex = 29
		'
		'frmEAkte3
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.BackColor = System.Drawing.Color.White
		Me.ClientSize = New System.Drawing.Size(840, 509)
		Me.Controls.Add(Me.lblUNterordner)
		Me.Controls.Add(Me.lblRubrik)
		Me.Controls.Add(Me.lblSchlagwort)
		Me.Controls.Add(Me.panTitle)
		Me.Controls.Add(Me.panLine)
		Me.Controls.Add(Me.RAGridII1)
		Me.Controls.Add(Me.XPSAbschluss1)
		Me.Controls.Add(Me.AktennrControl1)
		Me.Controls.Add(Me.lblKurzbez)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.XpComfoRubrik)
		Me.Controls.Add(Me.cmbRubrik)
		Me.Controls.Add(Me.cmbSchlagwort)
		Me.Controls.Add(Me.cmbUnterordner)
		Me.Controls.Add(Me.XPToolBar1)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.HelpProvider1.SetHelpKeyword(Me, "1600")
		Me.KeyPreview = True
		Me.Location = New System.Drawing.Point(201, 354)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmEAkte3"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.HelpProvider1.SetShowHelp(Me, True)
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "E-Akte"
		CType(Me.RAGridII1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.XPSAbschluss1.ResumeLayout(False)
		Me.XPSAbschluss1.PerformLayout()
		Me.panTitle.ResumeLayout(False)
		Me.panTitle.PerformLayout()
		CType(Me.picCancel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.picTitle, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
	Friend WithEvents chkPDF As galvolin.ui.XPCheckButton
	Friend WithEvents cmbRubrik As System.Windows.Forms.ComboBox
	Friend WithEvents panTitle As System.Windows.Forms.Panel
	Friend WithEvents picCancel As System.Windows.Forms.PictureBox
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents picTitle As System.Windows.Forms.PictureBox
	Friend WithEvents panLine As System.Windows.Forms.Panel
	Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Public WithEvents lblSchlagwort As System.Windows.Forms.Label
    Public WithEvents lblRubrik As System.Windows.Forms.Label
    Public WithEvents lblUNterordner As System.Windows.Forms.Label
    Friend WithEvents XpComfoRubrik As galvolin.ui.XPComfo
    Friend WithEvents cmbSchlagwort As galvolin.ui.XPComfoBase
    Friend WithEvents cmbUnterordner As galvolin.ui.XPComfoBase
#End Region
End Class
