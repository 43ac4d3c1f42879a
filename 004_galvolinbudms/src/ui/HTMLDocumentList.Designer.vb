Namespace ui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HTMLDocumentList
    Inherits System.Windows.Forms.UserControl

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If components IsNot Nothing Then
                    components.Dispose()
                End If
                If _ExtViewDMSDocumentFields IsNot Nothing Then
                    _ExtViewDMSDocumentFields.Clear()
                    _ExtViewDMSDocumentFields = Nothing
                End If
                If _PageViewDMSDocumentList IsNot Nothing Then
                    _PageViewDMSDocumentList.Dispose()
                    _PageViewDMSDocumentList = Nothing
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        WebBrowser = New System.Windows.Forms.WebBrowser()
        Me.SuspendLayout()
        '
        'WebBrowser
        '
        WebBrowser.AllowWebBrowserDrop = False
        WebBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        WebBrowser.IsWebBrowserContextMenuEnabled = False
        WebBrowser.Location = New System.Drawing.Point(0, 0)
        WebBrowser.MinimumSize = New System.Drawing.Size(20, 20)
        WebBrowser.Name = "WebBrowser"
        WebBrowser.Size = New System.Drawing.Size(764, 466)
        WebBrowser.TabIndex = 3
        '
        'HTMLDocumentList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WebBrowser)
        Me.Name = "HTMLDocumentList"
        Me.Size = New System.Drawing.Size(764, 466)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WebBrowser As System.Windows.Forms.WebBrowser

End Class

End Namespace
