<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GegnerSuchBox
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GegnerSuchBox))
    Me.TextBox = New System.Windows.Forms.TextBox()
    Me.PicGegner = New System.Windows.Forms.PictureBox()
    Me.ButtonSuchen = New System.Windows.Forms.Button()
    Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
    CType(Me.PicGegner, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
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
    Me.TextBox.Text = "Gegnersuche"
    '
    'PicGegner
    '
    Me.PicGegner.BackColor = System.Drawing.Color.Transparent
    Me.PicGegner.Image = CType(resources.GetObject("PicGegner.Image"), System.Drawing.Image)
    Me.PicGegner.Location = New System.Drawing.Point(1, 1)
    Me.PicGegner.Name = "PicGegner"
    Me.PicGegner.Size = New System.Drawing.Size(18, 18)
    Me.PicGegner.TabIndex = 4
    Me.PicGegner.TabStop = False
    '
    'ButtonSuchen
    '
    Me.ButtonSuchen.Anchor = System.Windows.Forms.AnchorStyles.Right
    Me.ButtonSuchen.BackColor = System.Drawing.Color.Transparent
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
    Me.ButtonSuchen.UseVisualStyleBackColor = False
    '
    'GegnerSuchBox
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.White
    Me.Controls.Add(Me.PicGegner)
    Me.Controls.Add(Me.TextBox)
    Me.Controls.Add(Me.ButtonSuchen)
    Me.MaximumSize = New System.Drawing.Size(1000, 20)
    Me.MinimumSize = New System.Drawing.Size(60, 20)
    Me.Name = "GegnerSuchBox"
    Me.Size = New System.Drawing.Size(300, 20)
    CType(Me.PicGegner, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ButtonSuchen As System.Windows.Forms.Button
  Friend WithEvents TextBox As System.Windows.Forms.TextBox
  Friend WithEvents PicGegner As System.Windows.Forms.PictureBox
  Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
