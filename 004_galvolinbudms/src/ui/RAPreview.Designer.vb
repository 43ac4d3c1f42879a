Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class RAPreview
    Inherits System.Windows.Forms.UserControl

    'UserControl1 überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                    If (m_File IsNot Nothing) Then
                        m_File.Dispose()
                        m_File = Nothing
                    End If
                    If (_FileConversion IsNot Nothing) Then
                        _FileConversion.Dispose()
                        _FileConversion = Nothing
                    End If

                    DisposePrintDocument()
                    If (_TextPrintDocument IsNot Nothing) Then
                        _TextPrintDocument.Dispose()
                        _TextPrintDocument = Nothing
                    End If
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'RAPreview
        '
        Me.components = New System.ComponentModel.Container()
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "RAPreview"
        Me.Size = New System.Drawing.Size(300, 300)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
