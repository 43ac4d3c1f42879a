Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFristPH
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
Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFristPH))
Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
Me.XpToolBar1 = New galvolin.ui.XPToolBar()
Me.Label1 = New System.Windows.Forms.Label()
Me.txtTage = New System.Windows.Forms.TextBox()
Me.Button2 = New System.Windows.Forms.Button()
Me.Button3 = New System.Windows.Forms.Button()
Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
Me.Button4 = New System.Windows.Forms.Button()
Me.Button1 = New System.Windows.Forms.Button()
Me.lstEMailAdresse = New galvolin.ui.XPCheckListBox()
Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
Me.SuspendLayout()
'
'XpsAbschluss1
'
Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
Me.XpsAbschluss1.CausesValidation = False
Me.XpsAbschluss1.CheckBoxDruckenChecked = False
Me.XpsAbschluss1.CheckBoxDruckenVisible = False
Me.XpsAbschluss1.CheckBoxEAkteChecked = False
Me.XpsAbschluss1.CheckBoxEAkteVisible = False
Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 161)
Me.XpsAbschluss1.Name = "XpsAbschluss1"
Me.XpsAbschluss1.Size = New System.Drawing.Size(321, 35)
Me.XpsAbschluss1.TabIndex = 0
Me.XpsAbschluss1.TabStop = False
Me.XpsAbschluss1.Text = "XpsAbschluss1"
'
'XpToolBar1
'
Me.XpToolBar1.AllowDrop = False
Me.XpToolBar1.BackColor = System.Drawing.Color.White
Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
Me.XpToolBar1.Name = "XpToolBar1"
Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
Me.XpToolBar1.Size = New System.Drawing.Size(321, 26)
Me.XpToolBar1.TabIndex = 1
Me.XpToolBar1.Text = "XpToolBar1"
'
'Label1
'
Me.Label1.AutoSize = True
Me.Label1.Location = New System.Drawing.Point(12, 36)
Me.Label1.Name = "Label1"
Me.Label1.Size = New System.Drawing.Size(74, 13)
Me.Label1.TabIndex = 2
Me.Label1.Text = "Frist in Tagen:"
'
'txtTage
'
Me.txtTage.Location = New System.Drawing.Point(117, 33)
Me.txtTage.Name = "txtTage"
Me.txtTage.Size = New System.Drawing.Size(70, 20)
Me.txtTage.TabIndex = 3
'
'Button2
'
Me.Button2.BackColor = System.Drawing.SystemColors.Control
Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Button2.Image = CType(resources.GetObject("Button2.Image"), System.Drawing.Image)
Me.Button2.Location = New System.Drawing.Point(230, 32)
Me.Button2.Name = "Button2"
Me.Button2.Size = New System.Drawing.Size(27, 22)
Me.Button2.TabIndex = 5
Me.Button2.Tag = "-"
Me.Button2.UseVisualStyleBackColor = False
'
'Button3
'
Me.Button3.BackColor = System.Drawing.SystemColors.Control
Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Button3.Image = CType(resources.GetObject("Button3.Image"), System.Drawing.Image)
Me.Button3.Location = New System.Drawing.Point(256, 32)
Me.Button3.Name = "Button3"
Me.Button3.Size = New System.Drawing.Size(27, 22)
Me.Button3.TabIndex = 6
Me.Button3.Tag = "-"
Me.Button3.UseVisualStyleBackColor = False
'
'ImageList1
'
Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
Me.ImageList1.Images.SetKeyName(0, "fett.jpg")
'
'Button4
'
Me.Button4.BackColor = System.Drawing.SystemColors.Control
Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Button4.Image = CType(resources.GetObject("Button4.Image"), System.Drawing.Image)
Me.Button4.Location = New System.Drawing.Point(282, 32)
Me.Button4.Name = "Button4"
Me.Button4.Size = New System.Drawing.Size(27, 22)
Me.Button4.TabIndex = 7
Me.Button4.Tag = "-"
Me.Button4.UseVisualStyleBackColor = False
'
'Button1
'
Me.Button1.BackColor = System.Drawing.SystemColors.Control
Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
Me.Button1.Location = New System.Drawing.Point(204, 32)
Me.Button1.Name = "Button1"
Me.Button1.Size = New System.Drawing.Size(27, 22)
Me.Button1.TabIndex = 4
Me.Button1.Tag = "-"
Me.Button1.UseVisualStyleBackColor = False
'
'lstEMailAdresse
'
Me.lstEMailAdresse.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
Me.lstEMailAdresse.CheckOnClick = True
Me.lstEMailAdresse.FormattingEnabled = True
Me.lstEMailAdresse.Location = New System.Drawing.Point(9, 60)
Me.lstEMailAdresse.Name = "lstEMailAdresse"
Me.lstEMailAdresse.Size = New System.Drawing.Size(303, 92)
Me.lstEMailAdresse.TabIndex = 8
'
'RaHelpProvider1
'
'
'frmFristPH
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
Me.ClientSize = New System.Drawing.Size(321, 196)
Me.Controls.Add(Me.lstEMailAdresse)
Me.Controls.Add(Me.Button4)
Me.Controls.Add(Me.Button1)
Me.Controls.Add(Me.Button3)
Me.Controls.Add(Me.Button2)
Me.Controls.Add(Me.txtTage)
Me.Controls.Add(Me.Label1)
Me.Controls.Add(Me.XpToolBar1)
Me.Controls.Add(Me.XpsAbschluss1)
Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
Me.KeyPreview = True
Me.MaximizeBox = False
Me.MinimizeBox = False
Me.Name = "frmFristPH"
Me.Text = "Fristplatzhalter"
Me.ResumeLayout(False)
Me.PerformLayout()

End Sub
  Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
  Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents txtTage As System.Windows.Forms.TextBox
  Friend WithEvents Button2 As System.Windows.Forms.Button
  Friend WithEvents Button3 As System.Windows.Forms.Button
  Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
  Friend WithEvents Button4 As System.Windows.Forms.Button
  Friend WithEvents Button1 As System.Windows.Forms.Button
  Friend WithEvents lstEMailAdresse As galvolin.ui.XPCheckListBox
  Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
