''' <summary>
''' Declared in galvolin.bu.dms, not in the Exceptions namespace like the other exception types.
''' </summary>
Public Class FulltextNotActiveException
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
    ''' Needed for deserialization; restores only the state kept by RADMSException.
    ''' </summary>
    Public Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
#Enable Warning CA2240 ' Implement IDeserializationCallback
End Class
