Imports System.Runtime.Serialization
Imports galvolin.common.contracts.Exceptions

Namespace Exceptions

    ''' <summary>Wird geworfen falls der Outputserver nicht rechtzeitig auf die Anfrage antwortet</summary>
    <Serializable()>
    Public Class OutputServerTimeoutException
        Inherits RAOutputException

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerTimeoutException"/>   </summary>
        Public Sub New()
        End Sub

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerTimeoutException"/>   </summary>
        ''' <param name="message">Die message </param>
        Public Sub New(message As String)
            ' Callers catching RAOutputException also receive this exception. Catch it first to
            ' handle timeouts separately.
            MyBase.New(message)
        End Sub

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerTimeoutException"/>   </summary>
        ''' <param name="message">Die message </param>
        ''' <param name="innerException">Die innere Exception </param>
        Public Sub New(message As String, innerException As Exception)
            ' Keep the original cause attached so it can still be read from InnerException.
            MyBase.New(message, innerException)
        End Sub

        ''' <summary>Erzeugt eine neue Instanz von <see cref="OutputServerTimeoutException"/>   </summary>
        ''' <param name="info">Die Serialization Info </param>
        ''' <param name="context">Der Context </param>
        Public Sub New(info As SerializationInfo, context As StreamingContext)
            ' Required so the exception can be reconstructed after deserialization. Fields added
            ' later must also be restored here.
            MyBase.New(info, context)
        End Sub

    End Class
End Namespace
