''' <summary>
''' Maps a two-letter menu ID to its German caption with one Select Case, and has distinct cases for
''' "MT" and "mt". Any ID that matches no case keeps the default set before the Select, "nicht
''' zugeordnet". This includes Nothing and an empty string. The shared function holds no state, so
''' callers can use it from anywhere without setup.
''' </summary>
Public Class clsMenueHelper
    Public Shared Function GetCaption(sMenueID As String) As String
        GetCaption = "nicht zugeordnet"
        Select Case sMenueID
            Case "EE"
                GetCaption = "Speichern in Entwurfsverwaltung"
            Case "DS"
                GetCaption = "Druckdatei speichern"
            Case "SP"
                GetCaption = "Senden an E-Akte"
            Case "ST"
                GetCaption = "Dokument an Ordner Text"
            Case "MS"
                GetCaption = "Ausschnitt an Ordner Text"
            Case "MT"
                GetCaption = "Ausschnitt/Dokument an Ordner Text"
            Case "mt"
                GetCaption = "Dokument/Ausschnitt an Ordner Text"
            Case "VO"
                GetCaption = "vOffice OneCall"
            Case "P1"
                GetCaption = "Posteingang"
            Case "P2"
                GetCaption = "Postausgang"
            Case "P3"
                GetCaption = "Postkorb"
            Case "P4"
                GetCaption = "Adressfenster"
            Case "P5"
                GetCaption = "Aktenbeteiligte"
        End Select
    End Function
End Class
