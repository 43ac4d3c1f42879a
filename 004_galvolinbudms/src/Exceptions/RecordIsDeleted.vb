' RADMSException subclass whose three constructors (empty, message, message with inner exception)
' just call the base.
Namespace Exceptions
Public Class RecordIsDeleted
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
