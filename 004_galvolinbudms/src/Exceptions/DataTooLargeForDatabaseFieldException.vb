' RADMSException subclass whose empty, message and message-plus-inner constructors only forward to
' the base class.
Namespace Exceptions
Public Class DataTooLargeForDatabaseFieldException
    Inherits common.contracts.Exceptions.RADMSException

    Public Sub New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
End Namespace
