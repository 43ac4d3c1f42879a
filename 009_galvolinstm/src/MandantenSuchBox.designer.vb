<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MandantenSuchBox
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MandantenSuchBox))
		Me.ButtonSuchen = New System.Windows.Forms.Button()
		Me.TextBox = New System.Windows.Forms.TextBox()
		Me.PicMandanten = New System.Windows.Forms.PictureBox()
		Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
		CType(Me.PicMandanten, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'ButtonSuchen
		'
		Me.ButtonSuchen.Anchor = System.Windows.Forms.AnchorStyles.Right
		Me.ButtonSuchen.FlatAppearance.BorderSize = 0
		Me.ButtonSuchen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
		Me.ButtonSuchen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
		Me.ButtonSuchen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.ButtonSuchen.Image = CType(resources.GetObject("ButtonSuchen.Image"), System.Drawing.Image)
		Me.ButtonSuchen.Location = New System.Drawing.Point(281, 1)
		Me.ButtonSuchen.Name = "ButtonSuchen"
		Me.ButtonSuchen.Size = New System.Drawing.Size(16, 16)
		Me.ButtonSuchen.TabIndex = 2
		Me.ButtonSuchen.TabStop = False
		Me.ButtonSuchen.UseVisualStyleBackColor = True
		'
		'TextBox
		'
		Me.TextBox.AcceptsReturn = True
		Me.TextBox.AcceptsTab = True
		Me.TextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me.TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TextBox.ForeColor = System.Drawing.SystemColors.ControlDark
		Me.TextBox.Location = New System.Drawing.Point(24, 4)
		Me.TextBox.Name = "TextBox"
		Me.TextBox.Size = New System.Drawing.Size(252, 13)
		Me.TextBox.TabIndex = 1
		Me.TextBox.Text = "Mandantensuche"
		'
		'PicMandanten
		'
		Me.PicMandanten.BackColor = System.Drawing.Color.Transparent
		Me.PicMandanten.Image = CType(resources.GetObject("PicMandanten.Image"), System.Drawing.Image)
		Me.PicMandanten.Location = New System.Drawing.Point(1, 1)
		Me.PicMandanten.Name = "PicMandanten"
		Me.PicMandanten.Size = New System.Drawing.Size(18, 18)
		Me.PicMandanten.TabIndex = 4
		Me.PicMandanten.TabStop = False
		'
		'MandantenSuchBox
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.Color.White
		Me.Controls.Add(Me.PicMandanten)
		Me.Controls.Add(Me.TextBox)
		Me.Controls.Add(Me.ButtonSuchen)
		Me.MaximumSize = New System.Drawing.Size(1000, 20)
		Me.MinimumSize = New System.Drawing.Size(60, 20)
		Me.Name = "MandantenSuchBox"
		Me.Size = New System.Drawing.Size(300, 20)
		CType(Me.PicMandanten, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents ButtonSuchen As System.Windows.Forms.Button
	Friend WithEvents TextBox As System.Windows.Forms.TextBox
	Friend WithEvents PicMandanten As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
