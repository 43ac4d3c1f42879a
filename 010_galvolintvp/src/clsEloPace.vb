Imports galvolin.common.ramain

''' <summary>Klasse nur für die EloPace</summary>
''' <remarks>Da die EloPace keinen Java script debugger zum debuggen unterstützt
''' und nicht mehr auf dem aktuellen Stand ist, bleibt nur, wichtige Function in Sie zu kapseln um hier außerhalb zu entwicklen.
''' Die functionen können über ManageControl aufgerufen werden
''' </remarks>
Public Class clsEloPace

    ''' <summary>
    ''' A user counts as active only with a non-empty BenutzerPfad; Len gives 0 for Nothing too.
    ''' </summary>
    Private BenutzerAktiv As Func(Of IRABenutzer, Boolean) = _
        Function(oBenutzer As IRABenutzer) Len(oBenutzer.BenutzerPfad) <> 0

    ''' <summary>
    ''' Each entry is the number padded to at least three digits (7 gives 007), Chr(1), then the
    ''' name. Entries are tab-separated, with no trailing tab. Any exception returns an empty
    ''' string instead of a partial list.
    ''' </summary>
    Public Function GetUserNrNameString() As String
        Dim sbResult As String = String.Empty
        Try
            For Each oBenutzer As IRABenutzer In New RABenutzerListe(True).Filter(BenutzerAktiv)
                sbResult = sbResult & oBenutzer.Benutzernummer.ToString("000") & Chr(1) & oBenutzer.SName & vbTab
            Next
        Catch
            sbResult = String.Empty
        End Try
        If sbResult.EndsWith(vbTab) Then sbResult = sbResult.Substring(0, sbResult.Length - 1)
        Return sbResult

    End Function


End Class
