' RADMSException subclass with empty, message and message-plus-inner constructors, each forwarding
' straight to the base class.
Namespace Exceptions
Public Class FulltextDataCorrupted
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
