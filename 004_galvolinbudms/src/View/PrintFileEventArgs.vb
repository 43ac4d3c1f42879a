' Event data naming files to print and whether to include attachments.
Namespace View

    Public Class PrintFileEventArgs
        Inherits EventArgs

        Public Property FilesToPrint As List(Of String)
        Public Property PrintAttachments As Boolean

    End Class
End Namespace
