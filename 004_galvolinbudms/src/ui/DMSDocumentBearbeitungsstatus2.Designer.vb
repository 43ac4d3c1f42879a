Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DMSDocumentBearbeitungsstatus2
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
                If _FileChangeWatcher IsNot Nothing Then
                    _FileChangeWatcher.Dispose()
                End If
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
        Me.cmbDokStatus = New galvolin.ui.XPComfo()
        Me.SuspendLayout()
        '
        'cmbDokStatus
        '
        Me.cmbDokStatus.AfterEditFindOldEntryInColNr = 0
        Me.cmbDokStatus.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.cmbDokStatus.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cmbDokStatus.DropDownHeight = 0
        Me.cmbDokStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDokStatus.DropDownWidth = 300
        Me.cmbDokStatus.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbDokStatus.Location = New System.Drawing.Point(0, 0)
        Me.cmbDokStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.cmbDokStatus.Name = "cmbDokStatus"
        Me.cmbDokStatus.Size = New System.Drawing.Size(175, 26)
        Me.cmbDokStatus.TabIndex = 0
        Me.cmbDokStatus.TabStopButton = False
        '
        'DMSDocumentBearbeitungsstatus2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cmbDokStatus)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "DMSDocumentBearbeitungsstatus2"
        Me.Size = New System.Drawing.Size(175, 196)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents cmbDokStatus As galvolin.ui.XPComfo
End Class
End Namespace
