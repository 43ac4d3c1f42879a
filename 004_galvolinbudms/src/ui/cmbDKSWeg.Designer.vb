Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class cmbDKSWeg
    Inherits System.Windows.Forms.UserControl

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
        Me.cmbDKSValue = New galvolin.ui.XPComfo()
        Me.SuspendLayout()
        '
        'cmbDKSValue
        '
        Me.cmbDKSValue.AfterEditFindOldEntryInColNr = 0
        Me.cmbDKSValue.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbDKSValue.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbDKSValue.DropDownHeight = 0
        Me.cmbDKSValue.DropDownWidth = 0
        Me.cmbDKSValue.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDKSValue.Location = New System.Drawing.Point(0, 0)
        Me.cmbDKSValue.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDKSValue.Name = "cmbDKSValue"
        Me.cmbDKSValue.Size = New System.Drawing.Size(150, 21)
        Me.cmbDKSValue.TabIndex = 0
        Me.cmbDKSValue.TabStop = False
        Me.cmbDKSValue.TabStopButton = False
        '
        'cmbDKSWeg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.cmbDKSValue)
        Me.Name = "cmbDKSWeg"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmbDKSValue As galvolin.ui.XPComfo


End Class
End Namespace
