' Event data carrying a source file path and a settable PDF path.
Namespace View

    Public Class PdfFileRequiredEventArgs
        Inherits EventArgs

        Friend Sub New(ByVal srcFile As String)
            _SourceFile = srcFile
        End Sub

        Public ReadOnly Property SourceFile As String
        Public Property PdfFile As String

    End Class
End Namespace
