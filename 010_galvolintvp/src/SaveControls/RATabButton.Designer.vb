Namespace SaveControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RATabButton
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
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.panBorder = New System.Windows.Forms.Panel()
    Me.panFiller = New System.Windows.Forms.Panel()
    Me.lblText = New System.Windows.Forms.Label()
    Me.panBorder.SuspendLayout()
    Me.panFiller.SuspendLayout()
    Me.SuspendLayout()
    '
    'panBorder
    '
    Me.panBorder.BackColor = System.Drawing.Color.Gray
    Me.panBorder.Controls.Add(Me.panFiller)
    Me.panBorder.Dock = System.Windows.Forms.DockStyle.Fill
    Me.panBorder.Location = New System.Drawing.Point(0, 0)
    Me.panBorder.Margin = New System.Windows.Forms.Padding(0)
    Me.panBorder.Name = "panBorder"
    Me.panBorder.Size = New System.Drawing.Size(152, 85)
    Me.panBorder.TabIndex = 0
    '
    'panFiller
    '
    Me.panFiller.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.panFiller.BackColor = System.Drawing.Color.White
    Me.panFiller.Controls.Add(Me.lblText)
    Me.panFiller.Location = New System.Drawing.Point(1, 1)
    Me.panFiller.Margin = New System.Windows.Forms.Padding(0)
    Me.panFiller.Name = "panFiller"
    Me.panFiller.Size = New System.Drawing.Size(150, 83)
    Me.panFiller.TabIndex = 0
    '
    'lblText
    '
    Me.lblText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.lblText.AutoSize = True
    Me.lblText.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblText.Location = New System.Drawing.Point(26, 28)
    Me.lblText.Name = "lblText"
    Me.lblText.Size = New System.Drawing.Size(87, 17)
    Me.lblText.TabIndex = 0
    Me.lblText.Text = "RAButton.Text"
    '
    'RATabButton
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.panBorder)
    Me.Name = "RATabButton"
    Me.Size = New System.Drawing.Size(152, 85)
    Me.panBorder.ResumeLayout(False)
    Me.panFiller.ResumeLayout(False)
    Me.panFiller.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
    Friend WithEvents panBorder As System.Windows.Forms.Panel
    Friend WithEvents panFiller As System.Windows.Forms.Panel
    Friend WithEvents lblText As System.Windows.Forms.Label

End Class
End Namespace
