Imports System.Runtime.Serialization
Imports galvolin.common.contracts.Exceptions

Namespace Exceptions

    ''' <summary>Wird geworfen falls der Outputserver nicht rechtzeitig auf die Anfrage antwortet</summary>
    <Serializable()>
    Public Class OutputServerBusyException
        Inherits RAOutputException

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerBusyException"/>   </summary>
        Public Sub New()
        End Sub

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerBusyException"/>   </summary>
        ''' <param name="message">Die message </param>
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerBusyException"/>   </summary>
        ''' <param name="message">Die message </param>
        ''' <param name="innerException">Die innere Exception </param>
        Public Sub New(message As String, innerException As Exception)
            ' Pass the underlying exception here so its stack trace stays reachable through
            ' InnerException.
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerBusyException"/>   </summary>
        ''' <param name="info">Die Serialization Info </param>
        ''' <param name="context">Der Context </param>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            ' Required for deserialization. Without this constructor the exception cannot be
            ' reconstructed on the receiving side, and serialization-based transport of it fails.
            MyBase.New(info, context)
        End Sub

    End Class
End Namespace
