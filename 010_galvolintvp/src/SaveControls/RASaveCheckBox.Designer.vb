Namespace SaveControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RASaveCheckBox
  Inherits System.Windows.Forms.UserControl

  'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
    Me.PicSave = New System.Windows.Forms.PictureBox()
    Me.XPchecker = New GalvoLin.UI.XPCheckButton()
    Me.LblText = New System.Windows.Forms.Label()
    Me.ChkLabel = New System.Windows.Forms.CheckBox()
    CType(Me.PicSave, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'PicSave
    '
    Me.PicSave.Location = New System.Drawing.Point(26, 0)
    Me.PicSave.Margin = New System.Windows.Forms.Padding(4)
    Me.PicSave.Name = "PicSave"
    Me.PicSave.Size = New System.Drawing.Size(25, 25)
    Me.PicSave.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
    Me.PicSave.TabIndex = 2
    Me.PicSave.TabStop = False
    '
    'XPchecker
    '
    Me.XPchecker.Font = New System.Drawing.Font("Segoe UI", 10.0!)
    Me.XPchecker.Location = New System.Drawing.Point(0, 0)
    Me.XPchecker.Name = "XPchecker"
    Me.XPchecker.Size = New System.Drawing.Size(20, 25)
    Me.XPchecker.TabIndex = 1
    Me.XPchecker.UseVisualStyleBackColor = True
    '
    'LblText
    '
    Me.LblText.AutoSize = True
    Me.LblText.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.LblText.Location = New System.Drawing.Point(51, 4)
    Me.LblText.Name = "LblText"
    Me.LblText.Size = New System.Drawing.Size(68, 17)
    Me.LblText.TabIndex = 0
    Me.LblText.Text = "unbekannt"
    '
    'ChkLabel
    '
    Me.ChkLabel.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.ChkLabel.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.ChkLabel.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
    Me.ChkLabel.Location = New System.Drawing.Point(69, 18)
    Me.ChkLabel.Name = "ChkLabel"
    Me.ChkLabel.Size = New System.Drawing.Size(104, 24)
    Me.ChkLabel.TabIndex = 3
    Me.ChkLabel.Text = "unbekannt"
    Me.ChkLabel.UseVisualStyleBackColor = True
    Me.ChkLabel.Visible = False
    '
    'RASaveCheckBox
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Controls.Add(Me.ChkLabel)
    Me.Controls.Add(Me.LblText)
    Me.Controls.Add(Me.XPchecker)
    Me.Controls.Add(Me.PicSave)
    Me.MinimumSize = New System.Drawing.Size(80, 25)
    Me.Name = "RASaveCheckBox"
    Me.Size = New System.Drawing.Size(130, 25)
    CType(Me.PicSave, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Private WithEvents PicSave As System.Windows.Forms.PictureBox
  Private WithEvents XPchecker As galvolin.ui.XPCheckButton
  Private WithEvents LblText As System.Windows.Forms.Label
  Private WithEvents ChkLabel As System.Windows.Forms.CheckBox

End Class
End Namespace
