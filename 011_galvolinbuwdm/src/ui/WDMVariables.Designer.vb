Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Drawing.ToolboxBitmap("D:\SELVOLIO\Main\Source\Grund\Source\wdm\Resources\WDMVariables.bmp")> _
Partial Class WDMVariables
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
        Me.WdmVars1 = New galvolin.bu.wdm.ui.WDMVars()
        Me.SuspendLayout()
        '
        'WdmVars1
        '
        Me.WdmVars1.AllowNewVars = False
        Me.WdmVars1.BackColor = System.Drawing.SystemColors.Control
        Me.WdmVars1.Cursor = System.Windows.Forms.Cursors.Default
        Me.WdmVars1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WdmVars1.Location = New System.Drawing.Point(0, 0)
        Me.WdmVars1.Margin = New System.Windows.Forms.Padding(5)
        Me.WdmVars1.Name = "WdmVars1"
        Me.WdmVars1.Printer = Nothing
        Me.WdmVars1.ShowVarTypes = False
        Me.WdmVars1.Size = New System.Drawing.Size(462, 553)
        Me.WdmVars1.Suche = galvolin.bu.wdm.WDMClass.EnumSuche.Suche_TabUndButton
        Me.WdmVars1.TabIndex = 0
        Me.WdmVars1.VarTypeChangeMode = False
        Me.WdmVars1.WDM = Nothing
        '
        'WDMVariables
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.WdmVars1)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "WDMVariables"
        Me.Size = New System.Drawing.Size(462, 553)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WdmVars1 As WDMVars
End Class
End Namespace
