' RADMSException subclass without a parameterless constructor; both constructors forward the
' message, and optionally an inner exception, to the base.
Imports galvolin.common.contracts.Exceptions

Namespace Exceptions
Public Class InvalidParameterException
    Inherits RADMSException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
End Namespace
