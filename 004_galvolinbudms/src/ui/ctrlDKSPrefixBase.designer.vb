Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctrlDKSPrefixBase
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
        Me.lblDirection = New System.Windows.Forms.Label()
        Me.cmbDKSValue = New galvolin.ui.XPComfo()
        Me.SuspendLayout()
        '
        'lblDirection
        '
        Me.lblDirection.BackColor = System.Drawing.Color.White
        Me.lblDirection.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblDirection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDirection.Location = New System.Drawing.Point(1, 1)
        Me.lblDirection.Margin = New System.Windows.Forms.Padding(0)
        Me.lblDirection.Name = "lblDirection"
        Me.lblDirection.Size = New System.Drawing.Size(39, 21)
        Me.lblDirection.TabIndex = 0
        Me.lblDirection.Text = "X"
        Me.lblDirection.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmbDKSValue
        '
        Me.cmbDKSValue.AfterEditFindOldEntryInColNr = 0
        Me.cmbDKSValue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbDKSValue.DropDownHeight = 0
        Me.cmbDKSValue.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDKSValue.Location = New System.Drawing.Point(15, 120)
        Me.cmbDKSValue.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDKSValue.Name = "cmbDKSValue"
        Me.cmbDKSValue.Size = New System.Drawing.Size(110, 21)
        Me.cmbDKSValue.TabIndex = 1
        Me.cmbDKSValue.TabStop = False
        Me.cmbDKSValue.TabStopButton = False
        '
        'ctrlDKSPrefixBase
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.lblDirection)
        Me.Controls.Add(Me.cmbDKSValue)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Name = "ctrlDKSPrefixBase"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDirection As System.Windows.Forms.Label
    Friend WithEvents cmbDKSValue As galvolin.ui.XPComfo

End Class
End Namespace
