''' <summary>
''' Thrown when a PDF is opened with a wrong password (ExistingPDFFileDocument).
''' </summary>
Public Class BadPasswordException
    Inherits Exception

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
End Class
