' Selvolio.EAkte.Library.WF (no part holds it): the messages of the Verfügung and Notiz entry.
Imports System.Windows.Forms
Imports galvolin.bu.dms.DMSData

''' <summary>Tells the user why a Verfügung or Notiz cannot be entered or sent.</summary>
Public Class CSliderMeldungen
    Public Shared Sub showAkteNeededForMsg(sWhat As String, sCaption As String)
        Show(String.Format("Für eine {0} muss eine gültige Aktennummer angegeben sein.", sWhat), sCaption)
    End Sub

    Public Shared Sub showVerfNoReferatRight(akte As Aktennummer, userId As Integer, sCaption As String)
        Show(String.Format("Der Benutzer {0} hat keine Rechte für das Referat {1} der Akte {2}.", userId, akte?.Referat, akte?.Akte), sCaption)
    End Sub

    Public Shared Sub showVerfNoAktenSBRightMsg(akte As Aktennummer, userId As Integer, sCaption As String)
        Show(String.Format("Der Benutzer {0} hat keine Rechte für den Sachbearbeiter {1} der Akte {2}.", userId, akte?.AktenSachbearbeiter, akte?.Akte), sCaption)
    End Sub

    Private Shared Sub Show(sText As String, sCaption As String)
        Trace.WriteLine(sCaption & ": " & sText)
        MessageBox.Show(sText, sCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
