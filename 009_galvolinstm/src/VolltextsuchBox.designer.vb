<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VolltextsuchBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VolltextsuchBox))
        Me.txtSuchen = New System.Windows.Forms.TextBox()
        Me.ButtonSuchen = New System.Windows.Forms.Button()
        Me.PicAdresse = New System.Windows.Forms.PictureBox()
        Me.SuchToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Cmd_Options = New galvolin.stm.SucherCombo()
        CType(Me.PicAdresse, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Cmd_Options, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtSuchen
        '
        Me.txtSuchen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.txtSuchen.BackColor = System.Drawing.SystemColors.Window
        Me.txtSuchen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSuchen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSuchen.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.txtSuchen.Location = New System.Drawing.Point(24, 3)
        Me.txtSuchen.Name = "txtSuchen"
        Me.txtSuchen.Size = New System.Drawing.Size(240, 14)
        Me.txtSuchen.TabIndex = 2
        Me.txtSuchen.Text = "Volltextsuche"
        '
        'ButtonSuchen
        '
        Me.ButtonSuchen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSuchen.BackColor = System.Drawing.Color.Transparent
        Me.ButtonSuchen.FlatAppearance.BorderSize = 0
        Me.ButtonSuchen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.ButtonSuchen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.ButtonSuchen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonSuchen.Image = CType(resources.GetObject("ButtonSuchen.Image"), System.Drawing.Image)
        Me.ButtonSuchen.Location = New System.Drawing.Point(262, 1)
        Me.ButtonSuchen.Name = "ButtonSuchen"
        Me.ButtonSuchen.Size = New System.Drawing.Size(22, 18)
        Me.ButtonSuchen.TabIndex = 3
        Me.ButtonSuchen.TabStop = False
        Me.ButtonSuchen.UseVisualStyleBackColor = False
        '
        'PicAdresse
        '
        Me.PicAdresse.Image = CType(resources.GetObject("PicAdresse.Image"), System.Drawing.Image)
        Me.PicAdresse.Location = New System.Drawing.Point(1, 1)
        Me.PicAdresse.Name = "PicAdresse"
        Me.PicAdresse.Size = New System.Drawing.Size(18, 18)
        Me.PicAdresse.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PicAdresse.TabIndex = 4
        Me.PicAdresse.TabStop = False
        '
        'SuchToolTip
        '
        Me.SuchToolTip.AutomaticDelay = 2500
        Me.SuchToolTip.AutoPopDelay = 2500
        Me.SuchToolTip.InitialDelay = 2500
        Me.SuchToolTip.ReshowDelay = 500
        '
        'Cmd_Options
        '
        Me.Cmd_Options.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Cmd_Options.BackColor = System.Drawing.Color.Transparent
        Me.Cmd_Options.Cursor = System.Windows.Forms.Cursors.Hand
        Me.Cmd_Options.Image = CType(resources.GetObject("Cmd_Options.Image"), System.Drawing.Image)
        Me.Cmd_Options.Location = New System.Drawing.Point(284, 0)
        Me.Cmd_Options.Name = "Cmd_Options"
        Me.Cmd_Options.Size = New System.Drawing.Size(16, 22)
        Me.Cmd_Options.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Cmd_Options.TabIndex = 0
        Me.Cmd_Options.TabStop = False
        '
        'VolltextsuchBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.PicAdresse)
        Me.Controls.Add(Me.ButtonSuchen)
        Me.Controls.Add(Me.txtSuchen)
        Me.Controls.Add(Me.Cmd_Options)
        Me.MaximumSize = New System.Drawing.Size(1000, 22)
        Me.MinimumSize = New System.Drawing.Size(60, 22)
        Me.Name = "VolltextsuchBox"
        Me.Size = New System.Drawing.Size(300, 22)
        CType(Me.PicAdresse, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Cmd_Options, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Cmd_Options As SucherCombo
    Friend WithEvents txtSuchen As System.Windows.Forms.TextBox
    Friend WithEvents ButtonSuchen As System.Windows.Forms.Button
    Friend WithEvents PicAdresse As System.Windows.Forms.PictureBox
    Friend WithEvents SuchToolTip As System.Windows.Forms.ToolTip

End Class
