' Serializable RAOutputException subtype with no members of its own; each constructor forwards to
' the matching base constructor.
Imports System.Runtime.Serialization
Imports galvolin.common.contracts.Exceptions

Namespace Exceptions

    <Serializable()>
    Public Class OutputServerTerminatedException
        Inherits RAOutputException

        Public Sub New()
        End Sub

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>
        ''' Restores an instance from serialized data.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class
End Namespace
