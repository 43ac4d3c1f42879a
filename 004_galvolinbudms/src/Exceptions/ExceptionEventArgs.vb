' Event arguments carrying a single exception, set through the constructor or the property.
Namespace Exceptions
Public Class ExceptionEventArgs
    Inherits EventArgs

    Public Sub New()

    End Sub
    Public Sub New(ex As Exception)
        Exception = ex
    End Sub

    Public Property Exception As Exception

End Class
End Namespace
