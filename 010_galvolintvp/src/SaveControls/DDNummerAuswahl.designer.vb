Namespace SaveControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DDNummerAuswahl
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
        Me.cboDDNummer = New System.Windows.Forms.ComboBox()
        Me.cboFormat = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'cboDDNummer
        '
        Me.cboDDNummer.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboDDNummer.FormattingEnabled = True
        Me.cboDDNummer.Location = New System.Drawing.Point(0, 0)
        Me.cboDDNummer.Name = "cboDDNummer"
        Me.cboDDNummer.Size = New System.Drawing.Size(121, 25)
        Me.cboDDNummer.TabIndex = 0
        '
        'cboFormat
        '
        Me.cboFormat.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboFormat.FormattingEnabled = True
        Me.cboFormat.Items.AddRange(New Object() {"DOCX", "DOC", "RTF"})
        Me.cboFormat.Location = New System.Drawing.Point(127, 0)
        Me.cboFormat.Name = "cboFormat"
        Me.cboFormat.Size = New System.Drawing.Size(65, 25)
        Me.cboFormat.TabIndex = 1
        '
        'DDNummerAuswahl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.cboFormat)
        Me.Controls.Add(Me.cboDDNummer)
        Me.Name = "DDNummerAuswahl"
        Me.Size = New System.Drawing.Size(191, 29)
        Me.ResumeLayout(False)

    End Sub

    Private WithEvents cboDDNummer As System.Windows.Forms.ComboBox
    Private WithEvents cboFormat As System.Windows.Forms.ComboBox
End Class
End Namespace
