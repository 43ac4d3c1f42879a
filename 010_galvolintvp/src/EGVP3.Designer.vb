<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Drawing.ToolboxBitmapAttribute(GetType(EGVP3), "EGVP3.ToolboxBitmap")>
Partial Class EGVP3
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(Disposing As Boolean)
        If Disposing Then
            UserControl_Terminate()
            If components IsNot Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Public ToolTip1 As ToolTip
    Friend WithEvents cmdDocFile As galvolin.ui.XPButton
    Friend WithEvents _PicTmp_2 As System.Windows.Forms.PictureBox
    Friend WithEvents _PicTmp_1 As System.Windows.Forms.PictureBox
    Friend WithEvents _PicTmp_0 As System.Windows.Forms.PictureBox
    Friend WithEvents cboSignaturNiveau As galvolin.ui.XPCombo
    Friend WithEvents fraDokumente As galvolin.ui.XPFrame
    Friend WithEvents cboStatus As galvolin.ui.XPCombo
    Friend WithEvents AktennrControl1 As galvolin.stm.ui.XPAktenNr
    Friend WithEvents cboRechtsform As galvolin.ui.XPCombo
    Friend WithEvents Label2 As Label
    Friend WithEvents lblKurzbez As Label
    Friend WithEvents imgCheck As PictureBox
    Friend WithEvents PicTmp As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
    Friend WithEvents mnuAnlage As ContextMenuStrip
    Friend WithEvents mnuFilesystem As ToolStripMenuItem
    Friend WithEvents mnuEAkte As ToolStripMenuItem
    Friend WithEvents mnuTextspeicher As ToolStripMenuItem
    Friend WithEvents mnuEinfugen As ToolStripMenuItem
    Friend WithEvents mnuFileSource As ToolStripMenuItem
    Friend WithEvents MainMenu1 As MenuStrip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EGVP3))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.mnuAnlage = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuFilesystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEAkte = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTextspeicher = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuEinfugen = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.cmdDocFile = New galvolin.ui.XPButton()
        Me._PicTmp_2 = New System.Windows.Forms.PictureBox()
        Me._PicTmp_1 = New System.Windows.Forms.PictureBox()
        Me._PicTmp_0 = New System.Windows.Forms.PictureBox()
        Me.fraDokumente = New galvolin.ui.XPFrame()
        Me.grdDokumente = New System.Windows.Forms.DataGridView()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.labelSummeDokumente = New System.Windows.Forms.Label()
        Me.lblCount = New System.Windows.Forms.Label()
        Me.lblDocCount = New System.Windows.Forms.Label()
        Me.cboSignaturNiveau = New galvolin.ui.XPCombo()
        Me.cboStatus = New galvolin.ui.XPCombo()
        Me.AktennrControl1 = New galvolin.stm.ui.XPAktenNr()
        Me.cboRechtsform = New galvolin.ui.XPCombo()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblKurzbez = New System.Windows.Forms.Label()
        Me.imgCheck = New System.Windows.Forms.PictureBox()
        Me.PicTmp = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFileSource = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.mnuAnlage.SuspendLayout()
        CType(Me._PicTmp_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._PicTmp_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._PicTmp_0, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.fraDokumente.SuspendLayout()
        CType(Me.grdDokumente, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.imgCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicTmp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'mnuAnlage
        '
        Me.mnuAnlage.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFilesystem, Me.mnuEAkte, Me.mnuTextspeicher, Me.mnuEinfugen})
        Me.mnuAnlage.Name = "mnuAnlage"
        Me.mnuAnlage.Size = New System.Drawing.Size(165, 92)
        Me.mnuAnlage.Text = "Bearbeiten"
        '
        'mnuFilesystem
        '
        Me.mnuFilesystem.Name = "mnuFilesystem"
        Me.mnuFilesystem.Size = New System.Drawing.Size(164, 22)
        Me.mnuFilesystem.Text = "Dateisystem"
        '
        'mnuEAkte
        '
        Me.mnuEAkte.Name = "mnuEAkte"
        Me.mnuEAkte.Size = New System.Drawing.Size(164, 22)
        Me.mnuEAkte.Text = "E-Akte"
        '
        'mnuTextspeicher
        '
        Me.mnuTextspeicher.Name = "mnuTextspeicher"
        Me.mnuTextspeicher.Size = New System.Drawing.Size(164, 22)
        Me.mnuTextspeicher.Text = "Textspeicher"
        '
        'mnuEinfugen
        '
        Me.mnuEinfugen.Name = "mnuEinfugen"
        Me.mnuEinfugen.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.mnuEinfugen.Size = New System.Drawing.Size(164, 22)
        Me.mnuEinfugen.Text = "Einfügen"
        '
        'cmdDocFile
        '
        Me.cmdDocFile.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.cmdDocFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.cmdDocFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdDocFile.Location = New System.Drawing.Point(112, 3)
        Me.cmdDocFile.Name = "cmdDocFile"
        Me.cmdDocFile.Size = New System.Drawing.Size(18, 36)
        Me.cmdDocFile.Style = galvolin.ui.XPButton.BtnStyle.ButtonMitMenue
        Me.cmdDocFile.TabIndex = 21
        Me.cmdDocFile.Text = "..."
        Me.cmdDocFile.Visible = False
        '
        '_PicTmp_2
        '
        Me._PicTmp_2.BackColor = System.Drawing.SystemColors.Window
        Me._PicTmp_2.Cursor = System.Windows.Forms.Cursors.Default
        Me._PicTmp_2.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PicTmp_2.Image = CType(resources.GetObject("_PicTmp_2.Image"), System.Drawing.Image)
        Me.PicTmp.SetIndex(Me._PicTmp_2, CType(2, Short))
        Me._PicTmp_2.Location = New System.Drawing.Point(55, 107)
        Me._PicTmp_2.Name = "_PicTmp_2"
        Me._PicTmp_2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._PicTmp_2.Size = New System.Drawing.Size(16, 16)
        Me._PicTmp_2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._PicTmp_2.TabIndex = 19
        Me._PicTmp_2.TabStop = False
        Me._PicTmp_2.Visible = False
        '
        '_PicTmp_1
        '
        Me._PicTmp_1.BackColor = System.Drawing.SystemColors.Window
        Me._PicTmp_1.Cursor = System.Windows.Forms.Cursors.Default
        Me._PicTmp_1.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PicTmp_1.Image = CType(resources.GetObject("_PicTmp_1.Image"), System.Drawing.Image)
        Me.PicTmp.SetIndex(Me._PicTmp_1, CType(1, Short))
        Me._PicTmp_1.Location = New System.Drawing.Point(77, 107)
        Me._PicTmp_1.Name = "_PicTmp_1"
        Me._PicTmp_1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._PicTmp_1.Size = New System.Drawing.Size(16, 16)
        Me._PicTmp_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._PicTmp_1.TabIndex = 18
        Me._PicTmp_1.TabStop = False
        Me._PicTmp_1.Visible = False
        '
        '_PicTmp_0
        '
        Me._PicTmp_0.BackColor = System.Drawing.SystemColors.Window
        Me._PicTmp_0.Cursor = System.Windows.Forms.Cursors.Default
        Me._PicTmp_0.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PicTmp_0.Image = CType(resources.GetObject("_PicTmp_0.Image"), System.Drawing.Image)
        Me.PicTmp.SetIndex(Me._PicTmp_0, CType(0, Short))
        Me._PicTmp_0.Location = New System.Drawing.Point(99, 107)
        Me._PicTmp_0.Name = "_PicTmp_0"
        Me._PicTmp_0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._PicTmp_0.Size = New System.Drawing.Size(16, 16)
        Me._PicTmp_0.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me._PicTmp_0.TabIndex = 17
        Me._PicTmp_0.TabStop = False
        Me._PicTmp_0.Visible = False
        '
        'fraDokumente
        '
        Me.fraDokumente.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraDokumente.BackColor = System.Drawing.Color.White
        Me.fraDokumente.BorderColor = System.Drawing.Color.White
        Me.fraDokumente.Controls.Add(Me.grdDokumente)
        Me.fraDokumente.Controls.Add(Me.FlowLayoutPanel1)
        Me.fraDokumente.Location = New System.Drawing.Point(0, 0)
        Me.fraDokumente.Margin = New System.Windows.Forms.Padding(0)
        Me.fraDokumente.Name = "fraDokumente"
        Me.fraDokumente.Size = New System.Drawing.Size(553, 190)
        Me.fraDokumente.Style = galvolin.ui.XPFameStyle.Rechteckig
        Me.fraDokumente.TabIndex = 3
        Me.fraDokumente.TabStop = False
        Me.fraDokumente.Text = "Dokumente"
        '
        'grdDokumente
        '
        Me.grdDokumente.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdDokumente.BackgroundColor = System.Drawing.Color.White
        Me.grdDokumente.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdDokumente.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdDokumente.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdDokumente.GridColor = System.Drawing.Color.LightGray
        Me.grdDokumente.Location = New System.Drawing.Point(6, 3)
        Me.grdDokumente.Name = "grdDokumente"
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdDokumente.RowHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.grdDokumente.Size = New System.Drawing.Size(541, 164)
        Me.grdDokumente.TabIndex = 27
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlowLayoutPanel1.Controls.Add(Me.Label16)
        Me.FlowLayoutPanel1.Controls.Add(Me.labelSummeDokumente)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblCount)
        Me.FlowLayoutPanel1.Controls.Add(Me.lblDocCount)
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(6, 170)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Padding = New System.Windows.Forms.Padding(0, 2, 0, 0)
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(547, 20)
        Me.FlowLayoutPanel1.TabIndex = 24
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label16.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label16.Location = New System.Drawing.Point(3, 2)
        Me.Label16.Name = "Label16"
        Me.Label16.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label16.Size = New System.Drawing.Size(175, 17)
        Me.Label16.TabIndex = 15
        Me.Label16.Text = "Dateigröße aller Dokumente:"
        '
        'labelSummeDokumente
        '
        Me.labelSummeDokumente.AutoSize = True
        Me.labelSummeDokumente.BackColor = System.Drawing.Color.Transparent
        Me.labelSummeDokumente.Cursor = System.Windows.Forms.Cursors.Default
        Me.labelSummeDokumente.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labelSummeDokumente.Location = New System.Drawing.Point(184, 2)
        Me.labelSummeDokumente.Name = "labelSummeDokumente"
        Me.labelSummeDokumente.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelSummeDokumente.Size = New System.Drawing.Size(34, 17)
        Me.labelSummeDokumente.TabIndex = 16
        Me.labelSummeDokumente.Text = "0 KB"
        '
        'lblCount
        '
        Me.lblCount.AutoSize = True
        Me.lblCount.BackColor = System.Drawing.Color.Transparent
        Me.lblCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCount.Location = New System.Drawing.Point(224, 2)
        Me.lblCount.Name = "lblCount"
        Me.lblCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCount.Size = New System.Drawing.Size(123, 17)
        Me.lblCount.TabIndex = 17
        Me.lblCount.Text = "Anzahl Dokumente: "
        Me.lblCount.Visible = False
        '
        'lblDocCount
        '
        Me.lblDocCount.AutoSize = True
        Me.lblDocCount.BackColor = System.Drawing.Color.Transparent
        Me.lblDocCount.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDocCount.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDocCount.Location = New System.Drawing.Point(353, 2)
        Me.lblDocCount.Name = "lblDocCount"
        Me.lblDocCount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDocCount.Size = New System.Drawing.Size(15, 17)
        Me.lblDocCount.TabIndex = 18
        Me.lblDocCount.Text = "0"
        Me.lblDocCount.Visible = False
        '
        'cboSignaturNiveau
        '
        Me.cboSignaturNiveau.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSignaturNiveau.Location = New System.Drawing.Point(17, 39)
        Me.cboSignaturNiveau.Name = "cboSignaturNiveau"
        Me.cboSignaturNiveau.SelectedIndex = -1
        Me.cboSignaturNiveau.Size = New System.Drawing.Size(151, 23)
        Me.cboSignaturNiveau.TabIndex = 12
        Me.cboSignaturNiveau.Ziffernwahl = False
        Me.cboSignaturNiveau.ZInit = True
        '
        'cboStatus
        '
        Me.cboStatus.Location = New System.Drawing.Point(17, 67)
        Me.cboStatus.Name = "cboStatus"
        Me.cboStatus.SelectedIndex = -1
        Me.cboStatus.Size = New System.Drawing.Size(117, 22)
        Me.cboStatus.TabIndex = 16
        Me.cboStatus.Visible = False
        Me.cboStatus.Ziffernwahl = False
        Me.cboStatus.ZInit = True
        '
        'AktennrControl1
        '
        Me.AktennrControl1.AbgelegtZulaessig = True
        Me.AktennrControl1.AktenNrVorschlag = galvolin.stm.ui.AktenNrVorschlagEnum.KeinVorschlag
        Me.AktennrControl1.BackColor = System.Drawing.SystemColors.Control
        Me.AktennrControl1.LabelWidth = 100
        Me.AktennrControl1.Location = New System.Drawing.Point(51, 13)
        Me.AktennrControl1.MinimumSize = New System.Drawing.Size(87, 20)
        Me.AktennrControl1.Name = "AktennrControl1"
        Me.AktennrControl1.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.AktennrControl1.Size = New System.Drawing.Size(133, 26)
        Me.AktennrControl1.TabIndex = 1
        Me.AktennrControl1.Visible = False
        '
        'cboRechtsform
        '
        Me.cboRechtsform.Location = New System.Drawing.Point(141, 67)
        Me.cboRechtsform.Name = "cboRechtsform"
        Me.cboRechtsform.SelectedIndex = -1
        Me.cboRechtsform.Size = New System.Drawing.Size(147, 22)
        Me.cboRechtsform.TabIndex = 5
        Me.cboRechtsform.Visible = False
        Me.cboRechtsform.Ziffernwahl = False
        Me.cboRechtsform.ZInit = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(14, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(36, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Akte:"
        '
        'lblKurzbez
        '
        Me.lblKurzbez.AutoSize = True
        Me.lblKurzbez.BackColor = System.Drawing.SystemColors.Control
        Me.lblKurzbez.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblKurzbez.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblKurzbez.Location = New System.Drawing.Point(141, 12)
        Me.lblKurzbez.Name = "lblKurzbez"
        Me.lblKurzbez.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblKurzbez.Size = New System.Drawing.Size(0, 17)
        Me.lblKurzbez.TabIndex = 2
        Me.lblKurzbez.UseMnemonic = False
        '
        'imgCheck
        '
        Me.imgCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgCheck.Image = CType(resources.GetObject("imgCheck.Image"), System.Drawing.Image)
        Me.imgCheck.Location = New System.Drawing.Point(17, 95)
        Me.imgCheck.Name = "imgCheck"
        Me.imgCheck.Size = New System.Drawing.Size(32, 32)
        Me.imgCheck.TabIndex = 24
        Me.imgCheck.TabStop = False
        Me.imgCheck.Visible = False
        '
        'MainMenu1
        '
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(200, 24)
        Me.MainMenu1.TabIndex = 0
        '
        'mnuFileSource
        '
        Me.mnuFileSource.Name = "mnuFileSource"
        Me.mnuFileSource.Size = New System.Drawing.Size(32, 19)
        Me.mnuFileSource.Visible = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.imgCheck)
        Me.Panel1.Controls.Add(Me._PicTmp_0)
        Me.Panel1.Controls.Add(Me.cboSignaturNiveau)
        Me.Panel1.Controls.Add(Me.AktennrControl1)
        Me.Panel1.Controls.Add(Me.cboRechtsform)
        Me.Panel1.Controls.Add(Me.cboStatus)
        Me.Panel1.Controls.Add(Me._PicTmp_1)
        Me.Panel1.Controls.Add(Me.lblKurzbez)
        Me.Panel1.Controls.Add(Me._PicTmp_2)
        Me.Panel1.Location = New System.Drawing.Point(-300, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(298, 135)
        Me.Panel1.TabIndex = 25
        '
        'EGVP3
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.cmdDocFile)
        Me.Controls.Add(Me.fraDokumente)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "EGVP3"
        Me.Size = New System.Drawing.Size(553, 190)
        Me.mnuAnlage.ResumeLayout(False)
        CType(Me._PicTmp_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._PicTmp_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._PicTmp_0, System.ComponentModel.ISupportInitialize).EndInit()
        Me.fraDokumente.ResumeLayout(False)
        CType(Me.grdDokumente, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        CType(Me.imgCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicTmp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents labelSummeDokumente As System.Windows.Forms.Label
    Friend WithEvents lblCount As System.Windows.Forms.Label
    Friend WithEvents lblDocCount As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents grdDokumente As System.Windows.Forms.DataGridView

End Class
