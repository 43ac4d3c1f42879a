' Exception type derived from RABaseException, whose three constructors only forward to the base
' class.
Imports galvolin.common.contracts.Exceptions

Namespace Exceptions
    Public Class NoEMailClientAvailableException
        Inherits RABaseException

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub

        Public Sub New()
        End Sub

    End Class
End Namespace
