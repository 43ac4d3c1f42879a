' RADMSException subclass whose constructors all forward to the base class, including one that
' takes serialization info and context.
Namespace Exceptions
Public Class EditingSignedDocumentsIsProhibitedException
    Inherits common.contracts.Exceptions.RADMSException

    Public Sub New()
    End Sub
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
#Disable Warning CA2240 ' Implement IDeserializationCallback
    ''' <summary>
    ''' Deserialization constructor that passes info and context to the base; this class adds no
    ''' fields of its own to restore.
    ''' </summary>
    Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#Enable Warning CA2240 ' Implement IDeserializationCallback
End Class
End Namespace
