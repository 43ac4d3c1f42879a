<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ButtonTab
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ControlContainer = New System.Windows.Forms.SplitContainer()
        Me.ContentContainer = New System.Windows.Forms.Panel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.ControlContainer.Panel1.SuspendLayout()
        Me.ControlContainer.Panel2.SuspendLayout()
        Me.ControlContainer.SuspendLayout()
        Me.SuspendLayout()
        '
        'ControlContainer
        '
        Me.ControlContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ControlContainer.IsSplitterFixed = True
        Me.ControlContainer.Location = New System.Drawing.Point(0, 0)
        Me.ControlContainer.Name = "ControlContainer"
        Me.ControlContainer.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'ControlContainer.Panel1
        '
        Me.ControlContainer.Panel1.Controls.Add(Me.FlowLayoutPanel1)
        '
        'ControlContainer.Panel2
        '
        Me.ControlContainer.Panel2.Controls.Add(Me.ContentContainer)
        Me.ControlContainer.Size = New System.Drawing.Size(356, 241)
        Me.ControlContainer.SplitterDistance = 53
        Me.ControlContainer.TabIndex = 0
        '
        'ContentContainer
        '
        Me.ContentContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ContentContainer.Location = New System.Drawing.Point(0, 0)
        Me.ContentContainer.Name = "ContentContainer"
        Me.ContentContainer.Size = New System.Drawing.Size(356, 184)
        Me.ContentContainer.TabIndex = 0
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(356, 53)
        Me.FlowLayoutPanel1.TabIndex = 0
        '
        'ButtonTab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.ControlContainer)
        Me.Name = "ButtonTab"
        Me.Size = New System.Drawing.Size(356, 241)
        Me.ControlContainer.Panel1.ResumeLayout(False)
        Me.ControlContainer.Panel2.ResumeLayout(False)
        Me.ControlContainer.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ControlContainer As Windows.Forms.SplitContainer
    Friend WithEvents ContentContainer As Windows.Forms.Panel
    Friend WithEvents FlowLayoutPanel1 As Windows.Forms.FlowLayoutPanel
End Class
