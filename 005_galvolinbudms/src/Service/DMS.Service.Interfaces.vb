' Transfer types for the service: a request carrying a method name and its parameters as strings,
' a response with result text, exception text and a notification flag, and data-contract copies of
' web-access and pool records built from their interface types.
Imports System.Runtime.Serialization
Imports galvolin.bu.dms.Data

Namespace Service

    <Serializable>
    Public Class RemoteRequest
        Inherits MarshalByRefObject

        Public Property MethodName As String
        Public Property Parameters As String

    End Class

    <Serializable>
    Public Class RemoteResponse

        Public Property Response As String
        Public Property Exception As String
        Public Property IsNotification As Boolean

    End Class

    <DataContract>
    Public Class WebAkteZugang
        <DataMember>
        Public Property DatenPoolCollection As DatenpoolInfo()

        <DataMember>
        Public Property KanzleiID As String

        <DataMember>
        Public Property Login As String

        <DataMember>
        Public Property PWD As String

        <DataMember>
        Public Property Server As String

        <DataMember>
        Public Property SSL As Boolean

        <DataMember>
        Public Property URL As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies the scalar fields and builds a new DatenpoolInfo for each source pool. If the
        ''' source has no pool collection, DatenPoolCollection stays Nothing.
        ''' </summary>
        Public Sub New(waz As IWebAkteZugang)
            Me.KanzleiID = waz.KanzleiID
            Me.Login = waz.Login
            Me.PWD = waz.PWD
            Me.Server = waz.Server
            Me.SSL = waz.SSL
            Me.URL = waz.URL

            If waz.DatenPoolCollection IsNot Nothing Then
                Dim lstDatenpool = New List(Of DatenpoolInfo)(waz.DatenPoolCollection.Length)
                For Each item In waz.DatenPoolCollection
                    lstDatenpool.Add(New DatenpoolInfo(item))
                Next
                Me.DatenPoolCollection = lstDatenpool.ToArray
            End If
        End Sub

    End Class

    <DataContract>
    Public Class DatenpoolInfo
        <DataMember>
        Public Property WebAkteZugang As WebAkteZugang

        <DataMember>
        Public Property sDatenPoolName As String

        <DataMember>
        Public Property sPath As String

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Only the name and path are copied; WebAkteZugang stays Nothing, so pools copied through
        ''' WebAkteZugang do not point back to it.
        ''' </summary>
        Public Sub New(info As IDatenPoolInfo)
            Me.sDatenPoolName = info.sDatenPoolName
            Me.sPath = info.sPath
        End Sub

    End Class

End Namespace
