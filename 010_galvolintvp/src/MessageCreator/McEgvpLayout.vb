' Builds a message as XML by loading a template resource, writing the message fields into its
' named elements and appending one Anlage element for each attachment. The constructor joins pool
' and sender reference into AzAbsender before the base class stores it. The matching XSL
' stylesheet is returned from another resource.
Imports System.Xml

Namespace MessageCreator
Public Class McEgvpLayout
    Inherits McBase

    Public Sub New(empfaengername As String, empfaengerkennung As String, betreff As String, azEmpfaenger As String, azAbsender As String, freitext As String, pool As String)
        MyBase.New(empfaengername, empfaengerkennung, betreff, azEmpfaenger, EncodeAktenzeichen(pool, azAbsender), freitext)
    End Sub

    Protected Overrides Function CreateMessage(empfaengername As String, empfaengerkennung As String, betreff As String, azEmpfaenger As String, azAbsender As String, freitext As String, anhaenge As IList(Of Anlage)) As String

        ' Only the local value is replaced, so an empty or null subject gets this default text
        ' while the Betreff property stays unchanged.
        If String.IsNullOrEmpty(betreff) Then betreff = "Elektronische Übersendung von Dokumenten"
        Dim sb As New XmlDocument
        sb.LoadXml(My.Resources.NachrichtXml)

        ' Only the first element with each name is filled, and if the template lacks one, the
        ' indexer returns Nothing and setting InnerText throws.
        sb.GetElementsByTagName("Nachrichtentyp")(0).InnerText = Me.GetNachrichtentyp(Me.NachrichtenTyp)
        sb.GetElementsByTagName("Empfaengerkennung")(0).InnerText = empfaengerkennung
        sb.GetElementsByTagName("Betreff")(0).InnerText = betreff
        sb.GetElementsByTagName("Freitext")(0).InnerText = freitext
        sb.GetElementsByTagName("Aktenzeichen_Empfaenger")(0).InnerText = azEmpfaenger
        sb.GetElementsByTagName("Aktenzeichen_Absender")(0).InnerText = azAbsender

        ' At level Ohne the template's own Signaturniveau content is left as it is.
        If Me.Signaturniveau <> Signaturniveau.Ohne Then
            sb.GetElementsByTagName("Signaturniveau")(0).InnerText = Me.GetSignaturniveau(Me.Signaturniveau)
        End If

        If anhaenge IsNot Nothing Then
            For Each anlage In anhaenge
                Dim element = sb.CreateElement("Anlage")
                ' Each Anlage element goes after the template's existing children, so attachments
                ' appear in list order at the end of the root.
                sb.DocumentElement.AppendChild(element)

                Dim correctAttributes As XmlAttribute
                correctAttributes = sb.CreateAttribute("Art")
                correctAttributes.InnerText = GetArtAsString(anlage.Art)
                element.Attributes.Append(correctAttributes)

                correctAttributes = sb.CreateAttribute("Hinzugefuegt_am")
                ' Uses the round-trip date format, so the offset written depends on the Kind of
                ' Datum.
                correctAttributes.InnerText = GetDateTimeAsUtsTimeString(anlage.Datum)
                element.Attributes.Append(correctAttributes)

                correctAttributes = sb.CreateAttribute("Name")
                correctAttributes.InnerText = anlage.Name
                element.Attributes.Append(correctAttributes)
            Next
        End If

        Return sb.OuterXml
    End Function


    Public Overrides Function CreateStylesheet() As String
        Return My.Resources.NachrichtXsl
    End Function
End Class
End Namespace
