Imports galvolin.ui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDocuments
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public WithEvents XPToolBar1 As XPToolBar
	Public WithEvents XPSAbschluss1 As XPSAbschluss
    Public WithEvents EGVP1 As EGVP
	Public WithEvents imgSend As System.Windows.Forms.PictureBox
    Public WithEvents ImgZip As System.Windows.Forms.PictureBox
#End Region

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.XPToolBar1 = New galvolin.ui.XPToolBar()
        Me.XPSAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.imgSend = New System.Windows.Forms.PictureBox()
        Me.ImgZip = New System.Windows.Forms.PictureBox()
        Me.EGVP1 = New galvolin.tvp.EGVP()
        CType(Me.imgSend, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImgZip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'XPToolBar1
        '
        Me.XPToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XPToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XPToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XPToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XPToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XPToolBar1.Name = "XPToolBar1"
        Me.XPToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XPToolBar1.Size = New System.Drawing.Size(986, 26)
        Me.XPToolBar1.TabIndex = 2
        '
        'XPSAbschluss1
        '
        Me.XPSAbschluss1.BackColor = System.Drawing.Color.White
        Me.XPSAbschluss1.CausesValidation = False
        Me.XPSAbschluss1.CheckBoxDruckenChecked = False
        Me.XPSAbschluss1.CheckBoxDruckenVisible = False
        Me.XPSAbschluss1.CheckBoxEAkteChecked = False
        Me.XPSAbschluss1.CheckBoxEAkteVisible = False
        Me.XPSAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XPSAbschluss1.Location = New System.Drawing.Point(0, 504)
        Me.XPSAbschluss1.Name = "XPSAbschluss1"
        Me.XPSAbschluss1.Size = New System.Drawing.Size(986, 35)
        Me.XPSAbschluss1.TabIndex = 1
        Me.XPSAbschluss1.TabStop = False
        '
        'imgSend
        '
        Me.imgSend.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgSend.Location = New System.Drawing.Point(0, 32)
        Me.imgSend.Name = "imgSend"
        Me.imgSend.Size = New System.Drawing.Size(32, 32)
        Me.imgSend.TabIndex = 3
        Me.imgSend.TabStop = False
        Me.imgSend.Visible = False
        '
        'ImgZip
        '
        Me.ImgZip.Cursor = System.Windows.Forms.Cursors.Default
        Me.ImgZip.Location = New System.Drawing.Point(33, 27)
        Me.ImgZip.Name = "ImgZip"
        Me.ImgZip.Size = New System.Drawing.Size(32, 32)
        Me.ImgZip.TabIndex = 4
        Me.ImgZip.TabStop = False
        Me.ImgZip.Visible = False
        '
        'EGVP1
        '
        Me.EGVP1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.EGVP1.BackColor = System.Drawing.Color.White
        Me.EGVP1.CommandString = ""
        Me.EGVP1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EGVP1.FrameCaption = " "
        Me.EGVP1.FrameStyle = FrameStyleType.fsNone
        Me.EGVP1.GridColumns = GridColumnType.Datei Or GridColumnType.Bemerkung Or GridColumnType.Datum Or GridColumnType.Druck Or GridColumnType.Kopien
        Me.EGVP1.Location = New System.Drawing.Point(21, 27)
        Me.EGVP1.Margin = New System.Windows.Forms.Padding(0)
        Me.EGVP1.Name = "EGVP1"
        Me.EGVP1.ShowFrame = True
        Me.EGVP1.Size = New System.Drawing.Size(728, 425)
        Me.EGVP1.TabIndex = 3
        '
        'frmDocuments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(986, 539)
        Me.Controls.Add(Me.XPToolBar1)
        Me.Controls.Add(Me.XPSAbschluss1)
        Me.Controls.Add(Me.EGVP1)
        Me.Controls.Add(Me.imgSend)
        Me.Controls.Add(Me.ImgZip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(195, 149)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDocuments"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "ERV-Versand"
        CType(Me.imgSend, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImgZip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
