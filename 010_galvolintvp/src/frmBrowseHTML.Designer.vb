<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBrowseHTML
#Region "Vom Windows Form-Designer generierter Code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents XPToolBar1 As galvolin.ui.XPToolBar
	Public WithEvents XPSAbschluss1 As galvolin.ui.XPSAbschluss
    Public WithEvents webInfo As System.Windows.Forms.WebBrowser
    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Sie kann mit dem Windows Form-Designer modifiziert werden.
    'Die Verwendung des Codeeditors zur Bearbeitung ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.XPToolBar1 = New galvolin.ui.XPToolBar()
        Me.XPSAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.webInfo = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'XPToolBar1
        '
        Me.XPToolBar1.BackColor = System.Drawing.Color.White
        Me.XPToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XPToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XPToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XPToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XPToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XPToolBar1.Name = "XPToolBar1"
        Me.XPToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XPToolBar1.Size = New System.Drawing.Size(1074, 26)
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
        Me.XPSAbschluss1.Location = New System.Drawing.Point(0, 531)
        Me.XPSAbschluss1.Name = "XPSAbschluss1"
        Me.XPSAbschluss1.Size = New System.Drawing.Size(1074, 35)
        Me.XPSAbschluss1.TabIndex = 1
        Me.XPSAbschluss1.TabStop = False
        '
        'webInfo
        '
        Me.webInfo.AllowWebBrowserDrop = False
        Me.webInfo.Location = New System.Drawing.Point(2, 28)
        Me.webInfo.Name = "webInfo"
        Me.webInfo.Size = New System.Drawing.Size(787, 499)
        Me.webInfo.TabIndex = 0
        '
        'frmBrowseHTML
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1074, 566)
        Me.Controls.Add(Me.XPToolBar1)
        Me.Controls.Add(Me.XPSAbschluss1)
        Me.Controls.Add(Me.webInfo)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(164, 117)
        Me.MinimizeBox = False
        Me.Name = "frmBrowseHTML"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
