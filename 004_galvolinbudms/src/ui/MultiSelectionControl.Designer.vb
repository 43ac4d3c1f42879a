Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MultiSelectionControl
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
        Me.Combo = New galvolin.ui.XPComfo()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.SuspendLayout()
        '
        'Combo
        '
        Me.Combo.AfterEditFindOldEntryInColNr = 0
        Me.Combo.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.Combo.Dock = System.Windows.Forms.DockStyle.Top
        Me.Combo.DropDownHeight = 0
        Me.Combo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Combo.FilterType = galvolin.ui.ComfoBoxFilterType.UmStart
        Me.Combo.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.Combo.Location = New System.Drawing.Point(0, 0)
        Me.Combo.Margin = New System.Windows.Forms.Padding(0)
        Me.Combo.MultiSelect = True
        Me.Combo.Name = "Combo"
        Me.Combo.Size = New System.Drawing.Size(460, 21)
        Me.Combo.TabIndex = 2
        Me.Combo.UseOnlyFirstCol = True
        Me.Combo.Visible = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 21)
        Me.FlowLayoutPanel1.Margin = New System.Windows.Forms.Padding(0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(460, 20)
        Me.FlowLayoutPanel1.TabIndex = 3
        '
        'MultiSelectionControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.Controls.Add(Me.Combo)
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "MultiSelectionControl"
        Me.Size = New System.Drawing.Size(460, 64)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Combo As galvolin.ui.XPComfo
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel

End Class
End Namespace
