' Serializable RAOutputException subtype whose four constructors only pass their arguments on to
' the matching base constructors.
Imports System.Runtime.Serialization
Imports galvolin.common.contracts.Exceptions

Namespace Exceptions

    ''' <summary>Gibt an, dass keine Daten von der Printengine gerendert wurden </summary>
    <Serializable()>
    Public Class NoRendererFound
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
        ''' Restores an instance from serialized data, which the Serializable attribute requires.
        ''' </summary>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
