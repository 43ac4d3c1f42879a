Imports System.Runtime.Serialization

Namespace Exceptions
    ''' <summary>
    ''' Derives from Exception directly, outside the RA exception hierarchy, so handlers catching
    ''' RAOutputException or RABaseException never see it.
    ''' </summary>
    <Serializable()>
    Public Class ApplicationAlreadyStartetException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(message As String, inner As Exception)
            MyBase.New(message, inner)
        End Sub

        ' A constructor is needed for serialization when an
        ' exception propagates from a remoting server to the client.  
        Public Sub New(ByVal info As SerializationInfo,
        ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
    End Class

End Namespace
