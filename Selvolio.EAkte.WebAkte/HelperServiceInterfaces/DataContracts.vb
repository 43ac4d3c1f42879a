' Selvolio.EAkte.WebAkte (no part holds it): the data the WebAkte helper service exchanges with the DMS.
Imports System.Runtime.Serialization

Namespace HelperServiceInterfaces.DataContracts

    ''' <summary>The caller's WebAkte state that travels with each call and comes back changed.</summary>
    <DataContract>
    Public Class WebAkteAttributes
        <DataMember> Public Property bCreateArchivCopy As Boolean
        <DataMember> Public Property bForceMail As Boolean
        <DataMember> Public Property sEmpfaenger As String
        <DataMember> Public Property lEingangAusgangPic As Integer
    End Class

    ''' <summary>The state of a send without a case file (E-Akte).</summary>
    <DataContract>
    Public Class WebAkteOhneEAkteAttributes
        <DataMember> Public Property sWebCaption As String
    End Class

    ''' <summary>A call's answer: the attributes as the service left them and the call's data.</summary>
    <DataContract>
    Public Class WebAkteResult(Of TAttributes, TData)
        <DataMember> Public Property Attributes As TAttributes
        <DataMember> Public Property Data As TData
    End Class

    ''' <summary>A document sent to or received from the WebAkte.</summary>
    <DataContract>
    Public Class File
        <DataMember> Public Property bSeleted As Boolean
        <DataMember> Public Property Caption As String
        <DataMember> Public Property Creation As Date
        <DataMember> Public Property DescriptionID As String
        <DataMember> Public Property dtDate As Date
        <DataMember> Public Property ID As Integer
        <DataMember> Public Property lIconIndex As Integer
        <DataMember> Public Property Name As String
        <DataMember> Public Property NodeID As Integer
        <DataMember> Public Property sAkte As String
        <DataMember> Public Property sSchlagwort As String

        Friend Function Copy() As File
            Return DirectCast(MemberwiseClone(), File)
        End Function
    End Class

    <CollectionDataContract>
    Public Class Files
        Inherits List(Of File)
        Implements ICloneable

        ''' <summary>A list of copies of the files, so the service never holds the caller's objects.</summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim result As New Files
            For Each f In Me
                result.Add(If(f Is Nothing, Nothing, f.Copy()))
            Next
            Return result
        End Function
    End Class

    ''' <summary>The presets of the send dialog and what the user chose in it.</summary>
    <DataContract>
    Public Class ShowSendToParameters
        <DataMember> Public Property bAlleAktenMitLangbez As Boolean
        <DataMember> Public Property bForceMail As Boolean
        <DataMember> Public Property bNurEineAkte As Boolean
        <DataMember> Public Property eAllowedFormats As Integer
        <DataMember> Public Property Mode As Integer
        <DataMember> Public Property Files As Files
        <DataMember> Public Property lEingangAusgangPic As Integer
        <DataMember> Public Property lVorschlagEmpaengerAdresse As Integer
        <DataMember> Public Property sAktenLangBezeichnung As String
        <DataMember> Public Property sAktennummer As String
        <DataMember> Public Property sEmpfaenger As String
        <DataMember> Public Property sReturnBemerkung As String
        <DataMember> Public Property sReturnEAkteBemerkung As String
        <DataMember> Public Property sReturnNachricht As String
        ''' <summary>The formats to send; 0 when the user cancelled.</summary>
        <DataMember> Public Property ReturnSendFormat As Integer
    End Class

    ''' <summary>An error of an asynchronous call, handed back through the callback.</summary>
    <DataContract>
    Public Class Fault
        <DataMember> Public Property Message As String
    End Class
End Namespace
