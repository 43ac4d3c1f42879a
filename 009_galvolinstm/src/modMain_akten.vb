Imports galvolin.common.ramain
Imports SELVOLIO.Vertrauensstellungen.Datenhaltung

''' <summary>
''' Shared state and helpers of the case file routines: the log of the master data, splitting of case file numbers,
''' the internal year of sub files and the licence's file limit.
''' </summary>
Public Module modMain_akten

    Public Enum LogDateien
        Stammdaten
        AdressenDLL
    End Enum

    Public Enum AktionLog
        keine
        null
        Notanwendbar
        Neuanlegen
        Ändern
        Löschen
        Kopieren
    End Enum

    Public Enum StatusLog
        test
        Gestartet
        Erfolgreich
        Abbruch
        Fehler
    End Enum

    ''' <summary>File limit of the licence (0 = none), set by clsAktenroutinen.New.</summary>
    Public glAktenBegrenzung As Integer
    Public gbVolumenLizenz As Boolean
    Public gSonderJura As Boolean
    Friend VertrauensstellungenFunc As VertrauensstellungenFunktionen
    Friend AufbewahrungsdauerReferateGelesen As Boolean

    ''' <summary>Retention period (years) per Referat 1..99 from GLOBAL.INI [AKTENVERWALTUNG] AUFBEWAHRUNG_REFERAT_n; 0 = none.</summary>
    Friend AufbewahrungsdauerReferate(99) As Integer

    Friend Sub AufbewahrungsdauerReferateLesen()
        For i As Integer = 1 To 99
            AufbewahrungsdauerReferate(i) = CInt(Val(RARuntime.Instance.RAGetProfile("AKTENVERWALTUNG", "AUFBEWAHRUNG_REFERAT_" & i, "0", "GLOBAL.INI")))
        Next
        AufbewahrungsdauerReferateGelesen = True
    End Sub

    ''' <summary>Appends to the protocol of the subject numbers (LOGFILES\Betreffnummern.log of the central log folder).</summary>
    Friend Sub BetreffProtokollSchreiben(text As String)
        WriteLogFile(text, System.IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePathCentral, "Betreffnummern.log"))
    End Sub

    ''' <summary>Writes one line to the master data log (LOGFILES\~STM.LOG.TMP under the DAT path).</summary>
    Public Sub LogDatei(text As String, datei As LogDateien, aktion As AktionLog, status As StatusLog, Optional zusatz As Object = Nothing)
        Dim line As String = datei.ToString() & " " & aktion.ToString() & " " & status.ToString() & ": " & text
        If zusatz IsNot Nothing Then line &= " " & zusatz.ToString()
        Logger.Append(line, status = StatusLog.Fehler)
    End Sub

    ''' <summary>Appends a line to the given log file, or to the master data log.</summary>
    Public Sub WriteLogFile(text As String, Optional datei As String = Nothing)
        If String.IsNullOrEmpty(datei) Then
            Logger.Append(text, False)
        Else
            System.IO.File.AppendAllText(datei, text & Environment.NewLine)
        End If
    End Sub

    Friend Sub LogAktenBeteiligter(akte As clsAkte, beteiligter As clsAktenbeteiligter)
        LogDatei("Akte " & akte.sAktennummer & " Beteiligter " & beteiligter.lAdressnummer & " Art " & beteiligter.lBeteiligtenArt, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Erfolgreich)
    End Sub

    ''' <summary>
    ''' Splits a case file number "laufende Nummer/Jahrgang[-Unterakte]" (Jahrgang two or four digits). The year comes
    ''' back with four digits unless jahrgang_zweistellig is set.
    ''' </summary>
    Public Sub trenneAkte(lsAkte As String, ByRef llfdNummer As Integer, ByRef iJahr As Integer, ByRef yUnterakte As Byte, Optional ByVal jahrgang_zweistellig As Boolean = False, Optional ByVal bMitMessage As Boolean = True)
        Dim s As String = If(lsAkte, String.Empty).Trim()
        llfdNummer = 0 : iJahr = 0 : yUnterakte = 0
        Dim slash As Integer = s.IndexOf("/"c)
        If slash <= 0 Then
            If bMitMessage Then MsgBox("Die Aktennummer " & s & " ist fehlerhaft.", MsgBoxStyle.Exclamation, "Aktennummer")
            Return
        End If
        llfdNummer = CInt(Val(s.Substring(0, slash)))
        Dim rest As String = s.Substring(slash + 1)
        Dim minus As Integer = rest.IndexOf("-"c)
        If minus >= 0 Then
            yUnterakte = CByte(Math.Min(255, Val(rest.Substring(minus + 1))))
            rest = rest.Substring(0, minus)
        End If
        Dim jahr As Integer = CInt(Val(rest))
        If jahrgang_zweistellig Then
            iJahr = jahr Mod 100
        ElseIf rest.Length <= 2 Then
            iJahr = If(jahr > (Date.Today.Year Mod 100) + 10, 1900 + jahr, 2000 + jahr)
        Else
            iJahr = jahr
        End If
    End Sub

    ''' <summary>True for a sub file number ("123/21-1"); slashIndex is the 1-based position of its "-".</summary>
    Public Function IsUnterAktenNummer(aktenNr As String, Optional ByRef slashIndex As Integer = 0) As Boolean
        Dim s As String = If(aktenNr, String.Empty).Trim()
        slashIndex = InStr(s, "-")
        Return InStr(s, "/") > 0 AndAlso slashIndex > InStr(s, "/") AndAlso slashIndex < s.Length AndAlso IsNumeric(s.Substring(slashIndex))
    End Function

    ''' <summary>Sub files keep their year in a ten-year cycle: the internal year of 2021 is 2011 (see InternerUnteraktenJahrgang).</summary>
    Public Function SubtractYearOffset(jahr As Integer, Optional ersteStelle As Integer = 0) As Integer
        Return jahr - 10
    End Function

    Public Function AddYearOffset(jahr As Integer, Optional ersteStelle As Integer = 0) As Integer
        Return jahr + 10
    End Function

    ''' <summary>Drops a trailing tag "path|tag" or "path;tag" from a path setting.</summary>
    Public Function RemoveTagFromString(s As String) As String
        If s Is Nothing Then Return String.Empty
        Dim i As Integer = s.IndexOfAny(New Char() {"|"c, ";"c})
        Return If(i >= 0, s.Substring(0, i), s)
    End Function

    Public Function ToByte_SetZeroIfOutOfRange(value As Long) As Byte
        Return If(value < 0 OrElse value > 255, CByte(0), CByte(value))
    End Function

    Public Function ProgrammNamen() As String
        Return System.IO.Path.GetFileName(Environment.GetCommandLineArgs()(0))
    End Function
End Module
