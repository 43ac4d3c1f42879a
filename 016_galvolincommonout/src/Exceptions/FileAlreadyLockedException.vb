Imports System.Runtime.Serialization
Namespace Exceptions

    ''' <summary>
    ''' Serializable together with the info/context constructor lets this exception be rebuilt after
    ''' crossing a remoting or serialization boundary.
    ''' </summary>
    <Serializable()>
    Public Class FileAlreadyLockedException
        Inherits System.Exception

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
