' Builds an older-form XML message from a separate template, writing recipient name, message type,
' both reference numbers, text and subject into six lowercase elements. Recipient ID, signature
' level and attachments are not written. The message uses ISO-8859-1 encoding, and its stylesheet
' comes from a matching resource.
Imports System.Xml

Namespace MessageCreator
Public Class McHandelsregisterLayout
    Inherits McBase

    Public Overloads Overrides ReadOnly Property Encoding() As System.Text.Encoding
        Get
            ' Characters outside ISO-8859-1 can't be represented when the message is written with
            ' this encoding.
            Return Text.Encoding.GetEncoding("iso-8859-1")
        End Get
    End Property

    Public Sub New(empfaengername As String, empfaengerkennung As String, betreff As String, azEmpfaenger As String, azAbsender As String, freitext As String, pool As String)
        MyBase.New(empfaengername, empfaengerkennung, betreff, azEmpfaenger, EncodeAktenzeichen(pool, azAbsender), freitext)
    End Sub

    ''' <summary>
    ''' The recipient ID and attachment arguments are accepted but never used here.
    ''' </summary>
    Protected Overrides Function CreateMessage(empfaengername As String, empfaengerkennung As String, betreff As String, azEmpfaenger As String, azAbsender As String, freitext As String, anhaenge As IList(Of Anlage)) As String
        If String.IsNullOrEmpty(betreff) Then betreff = "Elektronische Übersendung von Dokumenten"
        Dim sb As New XmlDocument
        sb.LoadXml(My.Resources.NachrichtXmlOld)

        ' The template must contain each of these elements, or the lookup returns Nothing and the
        ' assignment throws.
        sb.GetElementsByTagName("empfaenger")(0).InnerText = empfaengername
        sb.GetElementsByTagName("mitteilungsart")(0).InnerText = Me.GetNachrichtentyp(Me.NachrichtenTyp)
        sb.GetElementsByTagName("aktenzeicheng")(0).InnerText = azEmpfaenger
        sb.GetElementsByTagName("aktenzeichena")(0).InnerText = azAbsender
        sb.GetElementsByTagName("text")(0).InnerText = freitext
        sb.GetElementsByTagName("betreff")(0).InnerText = betreff

        Return sb.OuterXml
    End Function


    Public Overrides Function CreateStylesheet() As String
        Return My.Resources.NachrichtXslOld
    End Function
End Class
End Namespace
