' Provides shared helpers for the ZV code. They find an already open ZV window by the caption of
' its function, and they lock and unlock an Aktennummer through two lock services held under one
' SyncLock. They also build interest texts, interest codes and Geschäftszeichen. KodiereZinsart
' writes the compact interest code that DekodiereZinsart reads back, and the letters L, Z, W, V, H
' and J tested by IsZinsartLaufenderForderung are the ones DeleteHfZyklus and FormatZinstext strip
' before formatting. A maximum rate of 1000 means no maximum: the decoder fills it in and the
' formatters print 'max.' only below it. Shared state is the RARuntime instance, one cached print
' setting and one registry value.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Win32
Imports talrevik.business.stammdaten
Imports Selvolio.ZV.Akten
Imports Selvolio.ZV.Settings.Factory
Imports talrevik.business.math.financial
Imports selvolio.definitionen
Imports galvolin.common.constants
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm
Imports selvolio.math

Namespace Core

Public Class ZvUtils

    Private Shared _LockFokos As IDictionary(Of String, FileStream) = New Dictionary(Of String, FileStream)
    ''' <summary>
    ''' Serves twice: as the first lock service and as the SyncLock object. This keeps the two-step
    ''' lock and unlock sequences below from interleaving between threads of this process.
    ''' </summary>
    Private Shared _SperrenClass As New SperrenClass
    ''' <summary>
    ''' Second lock service. LockAktennummer writes its record only after _SperrenClass has granted
    ''' the lock, and UnlockAktennummer deletes that record again.
    ''' </summary>
    Private Shared _RaClsSperren As New RAclsSperren
    Private Shared ReadOnly _config As Configuration = Configuration.Instance
    ''' <summary>
    ''' Passed to both SchreibLock and LoeschLock, so unlocking removes the record under the same
    ''' kennung that locking wrote. Changing it on one side only would leave records behind.
    ''' </summary>
    Private Const ZV_KENNUNG_FUER_AKTENSPERRE As Short = 11
    ''' <summary>
    ''' Shared runtime instance used for paths, the current user and the last Aktennummer. Some
    ''' methods below fetch RARuntime.Instance again locally instead.
    ''' </summary>
    Private Shared _RaRuntime As RARuntime = RARuntime.Instance
    Private Const ZvAktennummerLeer As String = "Dateiname für Forderungskonto kann nicht ermittelt werden, da die übergebene ZV-Aktennummer leer ist."
    ''' <summary>
    ''' Key under HKEY_CURRENT_USER where SaveLastZvAktennummer stores the last Unterkonto with a
    ''' leading '-'. GetUnterkontoFromRegistry reads it there and strips the '-'.
    ''' </summary>
    Private Const RegKeySelvoLioGlobal As String = "Software\SELVOLIO\SELVOLIO\Global"
    Private Const RegKeyLetztesUnterkonto As String = "letztes Unterkonto"

    ''' <summary>
    ''' Matches an existing '(Zinsen ab ' or '(Zinsen ab dem ' clause. P1 is all text before it: at
    ''' least one character, and greedy, so the last such clause wins. Datum is a dd.dd. date with a
    ''' two- to four-digit year, the closing parenthesis is optional, and P3 is whatever follows.
    ''' </summary>
    Private Const Zinspattern As String = "(?<P1>.+)(?<P2>\(Zinsen ab( dem)? )(?<Datum>\d{2}\.\d{2}\.\d{2,4})\)?(?<P3>.*)"
    ''' <summary>
    ''' Looser variant that accepts anything after '(Zinsen ab ' up to the last ')' in the text. It
    ''' only detects or replaces an existing clause and never reads its date.
    ''' </summary>
    Private Const ZinsAbPattern As String = "(?<P1>.+)(?<P2>\(Zinsen ab( dem)? )(.+)\)"
    Private Shared ReadOnly _zinsRegEx As New Regex(Zinspattern)
    Private Shared ReadOnly _zinsAbRegEx As New Regex(ZinsAbPattern)

    ''' <summary>
    ''' Cache for PrintZvAktenKennzeichnen; it stays Nothing until the first read.
    ''' </summary>
    Private Shared _printZvAktenKennzeichnenXX As Boolean?
    Private Const NonBreakingWS As Char = ChrW(&HA0) ' non breaking white space
    Private Const NonBreakingHyphen As Char = ChrW(&H2212)

    Private Shared ReadOnly Property PrintZvAktenKennzeichnen As Boolean
        Get
            ' The setting is loaded once per process and then kept, so a change to the ZV settings
            ' after the first call is not seen here.
            If Not _printZvAktenKennzeichnenXX.HasValue Then
                _printZvAktenKennzeichnenXX = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings.Values.PrintZvOptionsZvAktenGesondert
            End If
            Return _printZvAktenKennzeichnenXX.Value
        End Get
    End Property

    ''' <summary>
    ''' Caption map for the ZvTypes.ZvFunktionen enum. Obsolete with the error flag set to True
    ''' makes any call a compile error. It has no case for Z28P, Z229 or Z230, which the ZvFunktion
    ''' overload does map.
    ''' </summary>
    <Obsolete("Use overload taking ZvFunktion as parameter", True)>
    Public Shared Function GetProgramCaptionByZvFunktion(funktion As ZvTypes.ZvFunktionen) As String
        Select Case funktion
            Case ZvTypes.ZvFunktionen.Z11
                Return "Foko Fenster (AltGr + h)" ' Achtung: "Foko Eingabefenster (AltGr + h)"
            Case ZvTypes.ZvFunktionen.Z12
                Return "Foko buchen"
            Case ZvTypes.ZvFunktionen.Z13
                Return "Foko drucken"
            Case ZvTypes.ZvFunktionen.Z14
                Return "Foko exportieren"
            Case ZvTypes.ZvFunktionen.Z15
                Return "Foko anlegen / Stammdaten"
            Case ZvTypes.ZvFunktionen.Z16
                Return "Foko Saldenliste"
            Case ZvTypes.ZvFunktionen.Z17
                Return "Foko löschen"
            Case ZvTypes.ZvFunktionen.Z17W
                Return "Foko wiederherstellen"
            Case ZvTypes.ZvFunktionen.Z21
                Return "Pfändungs- und Überweisungsbeschluss"
            Case ZvTypes.ZvFunktionen.Z21P
                Return "Pfändungs- und Überweisungsbeschluss drucken"
            Case ZvTypes.ZvFunktionen.Z23
                Return "Protokoll Foko löschen / bearbeiten"
            Case ZvTypes.ZvFunktionen.Z24
                Return "Tilgungsplan"
            Case ZvTypes.ZvFunktionen.Z28
                Return "ZV-Auftrag Formular"
            Case ZvTypes.ZvFunktionen.Z228
                Return "ZV-Auftrag Formular"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Obsolete counterpart of the ZvFunktion overload below. It uses the same window search but
    ''' the older caption map.
    ''' </summary>
    <Obsolete("Use overload taking ZvFunktion as parameter", True)>
    Public Shared Function ZvAppIsRunning(funktion As ZvTypes.ZvFunktionen, appActivate As Boolean, handleCallingWindow As Integer) As Boolean
        Dim windowCaption As String = GetProgramCaptionByZvFunktion(funktion)
        If String.IsNullOrEmpty(windowCaption) Then Return False
        Dim appIsRunning As New RAclsAppIsRunning With {
            .ClassName = String.Empty,
            .Activate = appActivate,
            .Caption = windowCaption,
            .Handle_FirstWindow = handleCallingWindow
            }
        appIsRunning.vbApp_Is_Running()
        Return appIsRunning.Handle_Window <> 0
    End Function

    ''' <summary>
    ''' Reports whether a window for the given function is open by searching for its caption.
    ''' appActivate is passed through to the search's Activate flag, and handleCallingWindow goes
    ''' into Handle_FirstWindow.
    ''' </summary>
    Public Shared Function ZvAppIsRunning(funktion As ZvFunktion, appActivate As Boolean, handleCallingWindow As Integer) As Boolean
        Dim windowCaption As String = GetProgramCaptionByZvFunktion(funktion)
        ' Functions without a caption return False without any window search.
        If String.IsNullOrEmpty(windowCaption) Then Return False
        Dim appIsRunning As New RAclsAppIsRunning With {
            .ClassName = String.Empty,
            .Activate = appActivate,
            .Caption = windowCaption,
            .Handle_FirstWindow = handleCallingWindow
            }
        ' The search fills Handle_Window; a value of zero means no matching window was found.
        appIsRunning.vbApp_Is_Running()
        Return appIsRunning.Handle_Window <> 0
    End Function

    ''' <summary>
    ''' Window captions looked up by ZvAppIsRunning. Z28, Z28P and Z228 share 'ZV-Auftrag Formular',
    ''' so a window opened for any one of them is reported as running for all three. Unlisted
    ''' functions give an empty string, which ZvAppIsRunning treats as not running.
    ''' </summary>
    Public Shared Function GetProgramCaptionByZvFunktion(funktion As ZvFunktion) As String
        Select Case funktion
            Case ZvFunktion.Z11
                Return "Foko Fenster (AltGr + h)" ' Achtung: "Foko Eingabefenster (AltGr + h)"
            Case ZvFunktion.Z12
                Return "Foko buchen"
            Case ZvFunktion.Z13
                Return "Foko drucken"
            Case ZvFunktion.Z14
                Return "Foko exportieren"
            Case ZvFunktion.Z15
                Return "Foko anlegen / Stammdaten"
            Case ZvFunktion.Z16
                Return "Foko Saldenliste"
            Case ZvFunktion.Z17
                Return "Foko löschen"
            Case ZvFunktion.Z17W
                Return "Foko wiederherstellen"
            Case ZvFunktion.Z21
                Return "Pfändungs- und Überweisungsbeschluss"
            Case ZvFunktion.Z21P
                Return "Pfändungs- und Überweisungsbeschluss drucken"
            Case ZvFunktion.Z23
                Return "Protokoll Foko löschen / bearbeiten"
            Case ZvFunktion.Z24
                Return "Tilgungsplan"
            Case ZvFunktion.Z28
                Return "ZV-Auftrag Formular"
            Case ZvFunktion.Z28P
                Return "ZV-Auftrag Formular"
            Case ZvFunktion.Z228
                Return "ZV-Auftrag Formular"
            Case ZvFunktion.Z229
                Return "Durchsuchungsanordnung Formular"
            Case ZvFunktion.Z230
                Return "Pfändungs- und Überweisungsbeschluss Formular"
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>Gibt an, ob sich die ZV im Kanzleidaten- oder Datenpoolmodus befindet.
    ''' </summary>
    Public Shared Function IsPoolActive() As Boolean
        ' Pool mode is simply the opposite of IsDatPathActive.
        Return Not IsDatPathActive()
    End Function

    ''' <summary>Gibt an, ob sich die ZV im Kanzleidatenmodus befindet.
    ''' </summary>
    Public Shared Function IsDatPathActive() As Boolean
        ' Kanzleidaten mode holds when the pool path and the data path are the same string,
        ' compared case-insensitively. Any other difference, even a trailing backslash on one
        ' side, counts as pool mode.
        Return StrComp(_RaRuntime.RAPlatz.sPoolPath, _RaRuntime.RAPlatz.sDatPath, CompareMethod.Text) = 0
    End Function

    ''' <summary>Gibt an, ob Datapool ohne DB arbeitet
    ''' </summary>
    Public Shared Function IsDataPoolPlus() As Boolean
        Return _RaRuntime.RAPlatz.IsDataPoolPlus()
    End Function

    ''' <summary>Sperrt die übergebene ZV-Aktennuummer.
    ''' </summary>
    Public Shared Function LockAktennummer(
            aktennummer As Aktennummer,
            ByRef errorText As String) _
        As Boolean

        ' errorText is reset first, so a stale message from the caller is never taken for a
        ' failure of SchreibLock below.
        errorText = String.Empty
        Dim result = False

        ' Both lock services are called inside one SyncLock. Another thread of this process
        ' therefore can't slip in between granting the lock and writing the lock record.
        SyncLock _SperrenClass
            If _SperrenClass.Sperren(aktennummer.ToString(), errorText) Then
                ' The record is written only after Sperren succeeded. Success is then judged
                ' solely by whether SchreibLock left a message in errorText.
                _RaClsSperren.SchreibLock(aktennummer.ToString(), ZV_KENNUNG_FUER_AKTENSPERRE, 0, errorText)
                result = Not (errorText.Length > 0)
            Else
                ' When Sperren refuses, the message is searched for the current user's number
                ' followed by ' seit '. If it is found, the refusal counts as success. Example:
                ' user number 7 and a message containing ' 7 seit ' give True.
                Dim prefix As String = $" {_RaRuntime.RABenutzer.lNummer} seit "
                If errorText.Contains(prefix) Then
                    result = True
                Else
                    result = False
                End If
            End If
        End SyncLock

        ' On success errorText is cleared, so a caller only sees text when the lock was not
        ' obtained.
        If result Then
            errorText = String.Empty
        End If

        Return result
    End Function

    ''' <summary>
    ''' Obsolete string overload that parses with Aktennummer.Parse and forwards. Because the error
    ''' flag is True, no code can compile against it.
    ''' </summary>
    <Obsolete("Überladung mit Aktennummern-Klasse verwenden", True)>
    Public Shared Function LockAktennummer(
        aktennummer As String,
        ByRef errorText As String) _
    As Boolean
        Return LockAktennummer(Selvolio.ZV.Akten.Aktennummer.Parse(aktennummer), errorText)
    End Function

    ''' <summary>
    ''' Locks the Aktennummer part of a ZV-Aktennummer; the Unterkonto plays no part in the lock
    ''' key.
    ''' </summary>
    Public Shared Function LockAktennummer(zvakte As ZvAktennummer, ByRef errorText As String) As Boolean
        Return LockAktennummer(zvakte.Aktennummer, errorText)
    End Function

    ''' <summary>
    ''' Obsolete string overload of the unlock; it forwards after Aktennummer.Parse.
    ''' </summary>
    <Obsolete("Überladung mit Aktennummern-Klasse verwenden", True)>
    Public Shared Function UnlockAktennummer(
            aktennummer As String,
            ByRef errorText As String) _
        As Boolean
        Return UnlockAktennummer(Selvolio.ZV.Akten.Aktennummer.Parse(aktennummer), errorText)
    End Function

    ''' <summary>
    ''' Unlocks the Aktennummer part only, matching the key that LockAktennummer(ZvAktennummer)
    ''' used.
    ''' </summary>
    Public Shared Function UnlockAktennummer(zvakte As ZvAktennummer, ByRef errorText As String) As Boolean
        Return UnlockAktennummer(zvakte.Aktennummer, errorText)
    End Function

    ''' <summary>
    ''' Releases both locks taken by LockAktennummer: the Sperren entry first, then the lock record
    ''' under the same kennung. Only LoeschLock can report a failure, because Entsperren takes no
    ''' error text.
    ''' </summary>
    Public Shared Function UnlockAktennummer(
            aktennummer As Aktennummer,
            ByRef errorText As String) _
        As Boolean
        errorText = String.Empty

        SyncLock _SperrenClass
            _SperrenClass.Entsperren(aktennummer.ToString())
            _RaClsSperren.LoeschLock(aktennummer.ToString(), ZV_KENNUNG_FUER_AKTENSPERRE, errorText)
        End SyncLock

        ' True when LoeschLock left no message.
        Return String.IsNullOrEmpty(errorText)
    End Function

    ''' <summary>Gibt den Produktnamen (z. B. "SelvoLio) abhängig von der verwendeten Produktversion zurück.
    ''' </summary>
    Public Shared Function GetProduktname() As String
        ' Returns upper case 'SELVOLIO ' when the runtime status is RAStart and lower case
        ' otherwise. The trailing space stays in both results.
        If RARuntime.Instance.RARMXStatus = galvolin.common.ramain.RARMXStatus.RAStart Then
            Return "selvolio ".ToUpper()
        Else
            Return "selvolio ".ToLower()
        End If
    End Function

    ''' <summary>
    ''' Writes the interest period into the text in place. Without a zinsbeginn the text is left
    ''' untouched, even if zinsende is set.
    ''' </summary>
    Public Shared Sub PatchZinsdatumIntoText(
        ByRef text As String,
        zinsbeginn As Date?,
        zinsende As Date?)
        If Not zinsbeginn.HasValue Then Return
        Dim result As New StringBuilder()

        ' With an existing clause, P1 and P2 are kept, while the old date and anything after it
        ' are left out, so the result ends with the new closing parenthesis. Example: 'Miete
        ' (Zinsen ab dem <old date>) Rest' with a new begin only becomes 'Miete (Zinsen ab dem
        ' <begin>)'.
        Dim m As Match = _zinsRegEx.Match(text)
        If m.Success Then
            result.Append(m.Groups("P1"))
            result.Append(m.Groups("P2"))
        Else
            ' Without a clause, a new one is appended after a space: 'Miete' becomes 'Miete
            ' (Zinsen ab <begin>)'.
            result.Append(text)
            result.Append(" (Zinsen ab ")
        End If

        ' Dates are written as dd.MM.yyyy. An end date adds ' bis ' and its date before the
        ' closing parenthesis.
        result.Append(zinsbeginn.Value.ToString("dd.MM.yyyy"))

        If zinsende.HasValue Then
            result.AppendFormat(" bis {0}", zinsende.Value.ToString("dd.MM.yyyy"))
        End If

        result.Append(")")
        text = result.ToString()
    End Sub

    ''' <summary>
    ''' Sets the interest start to a Zustell date, or marks it as running from delivery of the MB
    ''' when no date is known.
    ''' </summary>
    Public Shared Sub PatchZustelldatumIntoText(
            ByRef text As String,
            zustelldatum As Date?)
        Dim m = _zinsAbRegEx.Match(text)

        ' An existing clause is replaced only when a date is given. With a clause present and no
        ' date, the text is left as it is.
        If m.Success Then
            If zustelldatum.HasValue Then
                ' The text before the clause (P1) is kept, and everything from '(Zinsen ab'
                ' through the last ')' is replaced by the new clause. The new clause follows P1
                ' directly, with no added space.
                text = m.Groups("P1").Value
                text = text & $"(Zinsen ab {zustelldatum.Value.ToString("dd.MM.yyyy")})"
                text = text & m.Groups("P3").Value
            End If
        Else
            ' With no clause yet, the date clause is appended, or ' (Zinsen ab Zustellung MB)'
            ' when there is no date.
            If zustelldatum.HasValue Then
                text = text & $" (Zinsen ab {zustelldatum.Value.ToString("dd.MM.yyyy")})"
            Else
                text = text & " (Zinsen ab Zustellung MB)"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends the MB-Antrag marker only to texts that have no '(Zinsen ab …)' clause, so an
    ''' existing start of any kind is never doubled.
    ''' </summary>
    Public Shared Sub PatchZustellungAbMbAntragIntoText(ByRef text As String)
        Dim m = _zinsAbRegEx.Match(text)

        If Not m.Success Then
            ' Nur anhängen, falls noch kein ZinsAb-Datum im Text
            text = text & " (Zinsen ab MB-Antrag)"
        End If
    End Sub

    ''' <summary>
    ''' Maps Diskont to Basiszins and Korrentzins to Korrentzins. Every other Zinsart, Sonderzins
    ''' included, gives Unbekannt.
    ''' </summary>
    Public Shared Function GetSonderzinsType(
            kennung As Zinsart) _
        As ZvTypes.SonderzinsEnum

        Select Case kennung
            Case Zinsart.Diskont
                Return ZvTypes.SonderzinsEnum.Basiszins

            Case Zinsart.Korrentzins
                Return ZvTypes.SonderzinsEnum.Korrentzins

            Case Else
                Return ZvTypes.SonderzinsEnum.Unbekannt

        End Select
    End Function

    ''' <summary>
    ''' Formats a rate with at most three decimals. A value with no more than three decimals goes
    ''' through the implicit Double-to-String conversion in the current culture, so 5 gives '5'. A
    ''' longer one is rounded by '#0.0##', so 5.12345 gives '5,123' under German settings.
    ''' </summary>
    Public Shared Function FormatSonderzins(
            zinssatz As Double) _
        As String
        If zinssatz = System.Math.Round(zinssatz, 3) Then
            Return zinssatz
        Else
            Return zinssatz.ToString("#0.0##")
        End If
    End Function

    ''' <summary>
    ''' Unit suffix that ZinsartTostring joins directly after the rate. The leading non-breaking
    ''' space keeps the rate and its unit on one printed line.
    ''' </summary>
    Private Shared _prozentPunkte As String =
        String.Format("{0}%{1}Punkte", NonBreakingWS, NonBreakingHyphen)

    Private Shared ReadOnly Property ProzentPunkte As String
        Get
            Return _prozentPunkte
        End Get
    End Property

    ''' <summary>
    ''' Formats an existing rate without the placeholder form.
    ''' </summary>
    Public Shared Function VerzinsungToString(hfSatz As ClsFokoHfSatz) As String
        Return ZinsartTostring(hfSatz, False)

    End Function

    ''' <summary>
    ''' Builds the rate text for a booking. A booking that is not interest-bearing gives an empty
    ''' string without building a ClsFokoHfSatz.
    ''' </summary>
    Public Shared Function VerzinsungToString(buchung As ClsFokoBuchung) As String

        If Not buchung.IsVerzinslich Then Return String.Empty

        Dim hfSatz As New ClsFokoHfSatz(buchung)

        Return ZinsartTostring(hfSatz, False)

    End Function

    ''' <summary>
    ''' Same as VerzinsungToString(ClsFokoBuchung) but in the placeholder form. That form starts
    ''' from 'nebst Zinsen ' and appends the start event: Zustellung MB, Antrag MB or a ' seit'
    ''' date.
    ''' </summary>
    Public Shared Function VerzinsungToStringEx(buchung As ClsFokoBuchung) As String

        If Not buchung.IsVerzinslich Then Return String.Empty

        Dim hfSatz As New ClsFokoHfSatz(buchung)

        Return ZinsartTostring(hfSatz, True)

    End Function


    ''' <summary>Ermittelt den Zinstext zur Zinsart.
    ''' </summary>
    ''' <param name="hfSatz">Hauptforderungszinssatz, der formatiert werden soll.
    ''' </param>
    ''' <param name="platzhalter">Ersetzt <paramref name="hfSatz"/>-Zinsdatum durch Platzhalter ("Antrag MB oder "Zustellung MB")</param>
    Private Shared Function ZinsartTostring(hfSatz As ClsFokoHfSatz,
                             platzhalter As Boolean) As String

        ' The cycle and value-date letters are stripped first, so codes such as 'LD' or 'WK' are
        ' formatted like 'D' and 'K'.
        Dim zinskennung As String = DeleteHfZyklus(hfSatz.Zinsart)

        Dim curZinssatz As Double = hfSatz.Zinssatz
        Dim curMindestzins As Double = hfSatz.Mindestzins
        Dim curMaximalzins As Double = hfSatz.Maximalzins
        Dim curZinsbeginn As Zinsbeginn = hfSatz.Zinsbeginn

        ' A whitespace-only kennung is treated like an empty one, which selects the p.a. wording
        ' below.
        If String.IsNullOrWhiteSpace(zinskennung) Then zinskennung = String.Empty

        ' The 'nebst Zinsen ' start survives only when the rate is zero and the kennung is not D,
        ' K or S; every other path below overwrites it.
        Dim platzhalterText As String = If(platzhalter, "nebst Zinsen ", String.Empty),
            sonderzinsname As String = GetSonderzinsname(zinskennung)

        ' Zinstext
        If curZinssatz > 0 Then
            ' Rates relative to a reference rate. A minimum wins over a maximum: with both set,
            ' only 'mind.' is printed, and 'max.' appears only below 1000. Example: 5 over D with
            ' min 0 and max 1000 gives '5' + ProzentPunkte + ' über Basiszins'.
            Select Case zinskennung
                Case "D", "K", "S"
                    platzhalterText = $"{FormatSonderzins(curZinssatz)}{ProzentPunkte} über {sonderzinsname}"
                    If curMindestzins > 0 Then
                        platzhalterText = $"{platzhalterText} mind. {Format(curMindestzins, "#0.00")}{NonBreakingWS}% Zinsen"
                    ElseIf curMaximalzins < 1000 Then
                        platzhalterText = $"{platzhalterText} max. {Format(curMaximalzins, "#0.00")}{NonBreakingWS}% Zinsen"
                    End If
                Case Else
                    ' Plain rates: T is read as per mille per day, an empty kennung as percent per
                    ' year and M as percent per month. Any other kennung leaves just the number.
                    platzhalterText = FormatSonderzins(curZinssatz)
                    Select Case zinskennung
                        Case "T"
                            platzhalterText = $"{platzhalterText}{NonBreakingWS}Promille Tageszinsen"
                        Case ""
                            platzhalterText = $"{platzhalterText}{NonBreakingWS}% Zinsen (p.a.)"
                        Case "M"
                            platzhalterText = $"{platzhalterText}{NonBreakingWS}% Zinsen (p.m.)"
                    End Select
            End Select
        ElseIf curZinssatz < 0 Then
            ' A negative rate is always written as points below the reference name, whatever the
            ' kennung. The sign stays in the number, so -1 gives '-1' + ProzentPunkte + ' unter
            ' …'.
            platzhalterText = $"{FormatSonderzins(curZinssatz)}{ProzentPunkte} unter {sonderzinsname}"
            If curMindestzins > 0 Then
                platzhalterText = $"{platzhalterText} mind. {Format(curMindestzins, "#0.00")}{NonBreakingWS}% Zinsen"
            ElseIf curMaximalzins < 1000 Then
                platzhalterText = $"{platzhalterText} max. {Format(curMaximalzins, "#0.00")}{NonBreakingWS}% Zinsen"
            End If
        ElseIf zinskennung = "D" OrElse zinskennung = "K" OrElse zinskennung = "S" Then
            ' A zero rate on a reference kind reads 'gemäß' plus the name. For S,
            ' GetSonderzinsname returns an empty name.
            platzhalterText = $"gemäß {sonderzinsname}"
        End If

        ' Ereignis platzieren
        If platzhalter Then
            ' The placeholder form names the start event. AbDatum adds ' seit' and the date as
            ' dd.MM.yy only when a Zinsdatum is set.
            Select Case curZinsbeginn
                Case Zinsbeginn.AbZustellungMB
                    platzhalterText &= " ab Zustellung MB"
                Case Zinsbeginn.AbAntragMB
                    platzhalterText &= " ab Antrag MB"
                Case Zinsbeginn.AbDatum
                    If hfSatz.Zinsdatum.HasValue Then platzhalterText &= $" seit {hfSatz.Zinsdatum.Value:dd.MM.yy}"
            End Select
        Else
            ' Without the placeholder form, only a start on delivery of the MB is mentioned;
            ' Antrag MB and date starts add nothing.
            If curZinsbeginn = Zinsbeginn.AbZustellungMB Then platzhalterText &= " ab Zustellung MB"
        End If
        Return platzhalterText

    End Function

    ''' <summary>
    ''' Converts the stored rate to a yearly percent figure. A Monatszins is multiplied by 12. A
    ''' Tageszins is per mille per day, so multiplying by 36 (360-day year under the bank method) or
    ''' 36.5 (365 days) gives percent per year: 0.5 yields 18 or 18.25. Diskont, Korrentzins and
    ''' Unverzinslich return the stored value, while Sonderzins and any unlisted kennung return 0.
    ''' </summary>
    Public Shared Function GetHfZinssatz(hf As ClsFokoHfSatz, zinsenNachBankenmethode As Boolean) As Double

        With hf
            Select Case .Zinskennung
                Case Zinsart.Diskont
                    GetHfZinssatz = .Zinssatz

                Case Zinsart.Korrentzins
                    GetHfZinssatz = .Zinssatz

                Case Zinsart.Monatszins
                    GetHfZinssatz = 12 * .Zinssatz

                Case Zinsart.Unverzinslich
                    GetHfZinssatz = .Zinssatz

                Case Zinsart.Tageszins
                    If zinsenNachBankenmethode Then
                        GetHfZinssatz = 36 * .Zinssatz
                    Else
                        GetHfZinssatz = 36.5 * .Zinssatz
                    End If

                Case Zinsart.Sonderzins
                    'bei Sonderzinsarten enthält das Zinsfeld den Sonderzins
                    GetHfZinssatz = 0
            End Select
        End With

    End Function

    ''' <summary>
    ''' Reads the Zinsart from the last letter of a code, so prefixed codes such as 'LD' or 'WT'
    ''' resolve to Diskont and Tageszins. The checks run D, K, T, M; any other ending, S and the
    ''' empty string included, gives Unverzinslich.
    ''' </summary>
    Public Shared Function GetZinskennungFromZinsart(
            zinsart As String) _
        As Zinsart

        If zinsart.EndsWith("D") Then
            Return Core.Zinsart.Diskont

        ElseIf zinsart.EndsWith("K") Then
            Return Core.Zinsart.Korrentzins

        ElseIf zinsart.EndsWith("T") Then
            Return Core.Zinsart.Tageszins

        ElseIf zinsart.EndsWith("M") Then
            Return Core.Zinsart.Monatszins
        Else

            ' Wenn keines zutrifft, soll unverzinslich angenommen werden
            Return Core.Zinsart.Unverzinslich

        End If


    End Function

    ''' <summary>
    ''' Inverse letter map for the four lettered kinds. Unverzinslich, Sonderzins and any other
    ''' value return the empty string set at the start.
    ''' </summary>
    Public Shared Function GetZinskennungFromZinsart(zinsart As Zinsart) As String

        GetZinskennungFromZinsart = String.Empty

        Select Case zinsart

            Case Zinsart.Diskont
                Return "D"

            Case Zinsart.Korrentzins
                Return "K"

            Case Zinsart.Tageszins
                Return "T"


            Case Zinsart.Monatszins
                Return "M"


        End Select

    End Function

    ' ----------------------------------------------------------------------------
    ' Procedure : IsZinsartLaufenderForderung
    ' DateTime  : 08.10.2008
    ' ----------------------------------------------------------------------------
    ' Purpose   : Pruefen, ob es sich um einen objektiven Hauptforderungssatz bzw.
    '             Objektive Titelzinsen handelt
    ' ----------------------------------------------------------------------------
    Public Shared Function IsZinsartLaufenderForderung(
            sZinsart As String) _
        As Boolean

        ' Empty or Nothing codes are not running-claim kinds.
        If String.IsNullOrEmpty(sZinsart) Then Return False


        If sZinsart.Contains("L") Then Return True            ' L fuer Lastschrift indiziert die Zinsberechnung bei Lastschriften (Vorla vorfall zvo)
        If sZinsart.Contains("W") Then Return True            ' HF-Werktag
        If sZinsart.Contains("Z") Then Return True            ' Zinssatz > 100 %
        If sZinsart.Contains("V") Then Return True            ' Verzinsung gemäß Vorfall
        ' H and J count like L, W, Z and V. These six are exactly the letters that DeleteHfZyklus
        ' and FormatZinstext remove before formatting.
        If sZinsart.Contains("H") Then Return True
        If sZinsart.Contains("J") Then Return True

        Return False


    End Function

    ''' <summary>Ermittelt die Zinsart (intern) durch angabe der Zinsart des Prg. (externe Darstellung)</summary>
    Public Shared Function GetZinsartString(
            zyklus As Zinszyklusart,
            zinsart As ZvTypes.ZinsartType) _
        As String

        ' Builds the internal code in two steps: the cycle gives 'T', 'M' or '' (yearly), then the
        ' kind appends 'D', 'K' or 'S'. Unverzinzlich replaces the whole result with '', dropping
        ' the cycle letter. Example: Monatlich with Diskont gives 'MD', and Taeglich with
        ' Unverzinzlich gives ''.
        GetZinsartString = String.Empty

        Select Case zyklus
            Case Zinszyklusart.Taeglich
                GetZinsartString = "T"
            Case Zinszyklusart.Monatlich
                GetZinsartString = "M"
            Case Zinszyklusart.Jaehrlich
                GetZinsartString = ""
        End Select

        Select Case zinsart
            Case ZvTypes.ZinsartType.Unverzinzlich
                GetZinsartString = ""
            Case ZvTypes.ZinsartType.Diskont
                GetZinsartString &= "D"
            Case ZvTypes.ZinsartType.Korrent
                GetZinsartString &= "K"
            Case ZvTypes.ZinsartType.Sonderzins
                GetZinsartString &= "S"
        End Select

    End Function

    ''' <summary>
    ''' Formatter that takes an explicit reference name. The six running-claim letters are removed
    ''' first, so 'LD' formats like 'D'.
    ''' </summary>
    Public Shared Function FormatZinstext(
            zinssatz As Double,
            zinskennung As String,
            minzins As Double,
            maxzins As Double,
            sonderzinsbezeichnung As String) _
        As String

        FormatZinstext = ""

        zinskennung = Replace(zinskennung, "L", String.Empty)
        zinskennung = Replace(zinskennung, "Z", String.Empty)
        zinskennung = Replace(zinskennung, "W", String.Empty)
        zinskennung = Replace(zinskennung, "V", String.Empty)
        zinskennung = Replace(zinskennung, "H", String.Empty)
        zinskennung = Replace(zinskennung, "J", String.Empty)

        ' A blank name is replaced by a default per kind. Each default starts with a space because
        ' the texts below join it directly after 'über', 'unter' or 'gemäß'.
        If Len(Trim(sonderzinsbezeichnung)) = 0 Then
            Select Case zinskennung
                Case "D"
                    sonderzinsbezeichnung = " Basiszins"
                Case "K"
                    sonderzinsbezeichnung = " Korrent"
                Case "S"
                    sonderzinsbezeichnung = " Sonderzins"
            End Select
        End If

        ' Zinstext
        If zinssatz > 0 Then

            ' Same layout as ZinsartTostring, but with ordinary spaces and ' %-Punkte'. Example:
            ' rate 2, kennung 'K', min 0, max 1000 and a blank name give '2 %-Punkte über
            ' Korrent'.
            Select Case zinskennung
                Case "D", "K", "S"
                    FormatZinstext = FormatSonderzins(zinssatz) & " %-Punkte über" & sonderzinsbezeichnung
                    If minzins > 0 Then
                        FormatZinstext = FormatZinstext & " mind. " & Format(minzins, "#0.00") & " % Zinsen"
                    ElseIf maxzins < 1000 Then
                        FormatZinstext = FormatZinstext & " max. " & Format(maxzins, "#0.00") & " % Zinsen"
                    End If
                Case Else

                    FormatZinstext = FormatSonderzins(zinssatz)
                    Select Case zinskennung
                        Case "T"
                            FormatZinstext = FormatZinstext & " Promille Tageszinsen"
                        Case ""
                            ' An empty kennung prints ' % Zinsen' without the '(p.a.)' that
                            ' ZinsartTostring adds.
                            FormatZinstext = FormatZinstext & " % Zinsen"
                        Case "M"
                            FormatZinstext = FormatZinstext & " % Zinsen (p.m.)"
                    End Select
            End Select

        ElseIf zinssatz < 0 Then
            ' Negative rates get their minus from the number itself; for D, -1 gives '-1 %-Punkte
            ' unter Basiszins'.
            FormatZinstext = FormatSonderzins(zinssatz) & " %-Punkte unter" & sonderzinsbezeichnung
            If minzins > 0 Then
                FormatZinstext = FormatZinstext & " mind. " & Format(minzins, "#0.00") & " % Zinsen"
            ElseIf maxzins < 1000 Then
                FormatZinstext = FormatZinstext & " max. " & Format(maxzins, "#0.00") & " % Zinsen"
            End If

        ElseIf zinskennung = "D" Or zinskennung = "K" Or zinskennung = "S" Then
            ' Zero rate on a reference kind. Zero rates for other kennungen return the empty
            ' string set at the start.
            FormatZinstext = "Zinsen gemäß" & sonderzinsbezeichnung
        End If

    End Function

    ''' <summary>
    ''' Converts the enum to its letter and calls the string overload below. Unverzinslich and
    ''' Sonderzins therefore arrive there as an empty kennung and are worded as a plain yearly rate.
    ''' </summary>
    Public Shared Function FormatZinstext(
            zinssatz As Double,
            zinsart As Zinsart,
            minzins As Double,
            maxzins As Double) _
        As String
        Dim zinskennung As String = GetZinskennungFromZinsart(zinsart)

        Return FormatZinstext(zinssatz, zinskennung, minzins, maxzins)
    End Function

    ''' <summary>
    ''' Formatter that takes the reference name from GetSonderzinsname, so K uses the configured
    ''' Korrent name and S gets no name.
    ''' </summary>
    Public Shared Function FormatZinstext(
            zinssatz As Double,
            zinsart As String,
            minzins As Double,
            maxzins As Double) _
        As String
        FormatZinstext = String.Empty

        ' Running-claim letters are removed before any comparison.
        zinsart = DeleteHfZyklus(zinsart)

        Dim sonderzinsname As String = GetSonderzinsname(zinsart),
            ueberUnter As String = "über"


        ' Zinstext
        If zinssatz > 0 Then
            ' Only the sign decides ueberUnter; a zero rate exits early below.
            ueberUnter = "über"
        ElseIf zinssatz < 0 Then
            ueberUnter = "unter"
        Else
            'zinssatz ist 0 
            If zinsart = "D" OrElse zinsart = "K" OrElse zinsart = "S" Then
                ' With a zero rate, only the reference kinds produce text; all other kinds return
                ' the empty string.
                FormatZinstext = $"Zinsen gemäß {sonderzinsname}"
            End If
            Exit Function
        End If

        ' Example: rate 3, 'D', min 4 and max 10 give '3 %-Punkte über Basiszins mind. 4,00 %
        ' Zinsen' under German settings. The maximum is ignored because a positive minimum is
        ' present.
        Select Case zinsart
            Case "D", "K", "S"

                'Die Zinssätze sind bei Sonderzinsarten, als Hundeterstel einzugeben, daher nicht anpassen und deshalb nur drei Nachkommastellen erlaubt!
                FormatZinstext = $"{FormatSonderzins(zinssatz)} %-Punkte {ueberUnter} {sonderzinsname}"
                If minzins > 0 Then
                    FormatZinstext &= $" mind. {minzins:#0.00} % Zinsen"
                ElseIf maxzins < 1000 Then
                    FormatZinstext &= $" max. {maxzins:#0.00} % Zinsen"
                End If
            Case Else

                ' Other kinds print the number with its unit; a kennung other than T, '' or M gets
                ' the bare number.
                FormatZinstext = FormatSonderzins(zinssatz)
                Select Case zinsart
                    Case "T"
                        FormatZinstext &= " Promille Tageszinsen"
                    Case String.Empty
                        FormatZinstext &= " % Zinsen"
                    Case "M"
                        FormatZinstext &= " % Zinsen (p.m.)"
                End Select
        End Select

    End Function

    ''' <summary>
    ''' Removes L, Z, W, V, H and J wherever they occur and leaves the kind letter, so 'LD' becomes
    ''' 'D' and 'W' becomes ''.
    ''' </summary>
    Private Shared Function DeleteHfZyklus(
            zinsart As String) _
        As String
        'Zyklen und Werttagsangaben löschen
        zinsart = Replace(zinsart, "L", "")
        zinsart = Replace(zinsart, "Z", "")
        zinsart = Replace(zinsart, "W", "")
        zinsart = Replace(zinsart, "V", "")
        zinsart = Replace(zinsart, "H", "")
        zinsart = Replace(zinsart, "J", "")

        Return zinsart
    End Function

    ''' <summary>
    ''' Heading for the creditor: 'Gläubiger:' unless the Rechtsabteilung setting is on and the
    ''' runtime field RADat(155) starts with '*'. In that case the rest of the field, right-trimmed,
    ''' is used instead. Example: '*Mandant ' gives 'Mandant:', while '*' or '* ' keeps
    ''' 'Gläubiger:'.
    ''' </summary>
    Public Shared Function GetGläubigerüberschrift() As String
        Dim result As String = "Gläubiger"

        If Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings.Values.Rechtsabteilung Then
            Dim feldbez041 As String = _RaRuntime.RADat(155)
            If feldbez041.StartsWith("*") Then
                Dim feldbez041WithoutAsterisk As String = feldbez041.Substring(1).TrimEnd()
                If Not String.IsNullOrWhiteSpace(feldbez041WithoutAsterisk) Then result = feldbez041WithoutAsterisk
            End If
        End If

        result &= ":"

        Return result
    End Function

    ''' <summary>
    ''' Reference name used in text: 'Basiszins' for D, and the configured Korrent name for K, or
    ''' 'Korrent' when that setting is empty. Everything else, including S and blank codes, gives an
    ''' empty name. The running-claim letters are removed first, so 'LK' is named like 'K'.
    ''' </summary>
    Private Shared Function GetSonderzinsname(zinsart As String) As String
        If String.IsNullOrWhiteSpace(zinsart) Then Return String.Empty

        zinsart = DeleteHfZyklus(zinsart)
        If String.IsNullOrWhiteSpace(zinsart) Then Return String.Empty

        Select Case zinsart
            Case "D"
                Return "Basiszins"
            Case "K"
                Dim korrentText As String = Selvolio.ZV.Settings.Factory.LibFactory.GetZvSettings.Values.FokoZinsenKorrentname
                If String.IsNullOrEmpty(korrentText) Then
                    korrentText = "Korrent"
                End If
                Return korrentText
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Encodes rate settings into the compact string that DekodiereZinsart reads. The order is the
    ''' kind letter, a sign for D and K, the rate with three decimals, then optionally '&gt;'
    ''' minimum or '&lt;' maximum, '#W' working day and '#E' end date. Example: Diskont 5.12, min 3,
    ''' werktag 3 and a valid end date give 'D+5.120&gt;3.000#W3#E' plus the date as dd.MM.yy. The
    ''' decimal separator comes from the current culture.
    ''' </summary>
    Public Shared Function KodiereZinsart(endDatum As String, werktag As Byte, zinsart As Zinsart,
                                          zinssatz As Decimal?,
                                          minZins As Decimal?,
                                          maxZins As Decimal?,
                                          Optional aufPromilleAnpassen As Boolean = False) As String

        Dim zinsMindestSet As Boolean = False, t As String = String.Empty

        If zinsart = Zinsart.Diskont Then
            t = "D"
            ' The sign records only whether zinssatz is at least zero; the formatted number after
            ' it carries its own minus.
            t &= If(zinssatz >= 0.0, "+", "-")
            zinsMindestSet = True
        ElseIf zinsart = Zinsart.Korrentzins Then
            t = "K"
            t &= If(zinssatz >= 0.0, "+", "-")
            zinsMindestSet = True
        ElseIf zinsart = Zinsart.Tageszins Then
            t = "T"
            ' With aufPromilleAnpassen a Tageszins is multiplied by 10 before encoding, so 0.05
            ' becomes 0.500.
            If aufPromilleAnpassen Then zinssatz *= 10
        ElseIf zinsart = Zinsart.Monatszins Then
            t = "M"
        ElseIf zinsart = Zinsart.Unverzinslich Then
            ' Unverzinslich adds no letter, so the code starts directly with the rate. Sonderzins
            ' matches none of the branches and is written the same way.
            t = ""
        End If

        t &= String.Format("{0:0.000}", System.Math.Round(zinssatz.GetValueOrDefault(), 3))

        ' Bounds are written only for D and K, and a positive minimum is written in preference to
        ' a maximum. A maximum of 1000 with no minimum is still written, as '<1000.000'.
        If zinsMindestSet Then
            If minZins.HasValue AndAlso minZins.Value > 0 Then
                t &= ">" & String.Format("{0:0.000}", System.Math.Round(minZins.Value, 3))
            ElseIf maxZins.HasValue AndAlso maxZins.Value > 0 Then
                t &= "<" & String.Format("{0:0.000}", System.Math.Round(maxZins.Value, 3))
            End If
        End If

        ' A working day is written only for 1 to 21, as Utils.Between judges that range, or for
        ' 31. Other values leave out '#W'.
        If selvolio.math.Utils.Between(CInt(werktag), 1, 21) OrElse werktag = 31 Then
            t &= "#W" & CStr(werktag)
        End If

        ' The end date is added only when the string passes IsDate; an empty or unreadable string
        ' leaves out '#E'.
        If IsDate(endDatum) Then
            t &= "#E" & String.Format("{0:dd.MM.yy}", CDate(endDatum))
        End If

        KodiereZinsart = t

    End Function

    ''' <summary>
    ''' String-kind variant of the encoder. 'D' and 'K' get a sign and bounds, 'T' may be scaled to
    ''' per mille, and 'M' and '0' are written as given. Any other kind, S included, writes no
    ''' letter before the rate.
    ''' </summary>
    Public Shared Function KodiereZinsart(
                endDatum As String,
                werktag As Byte,
                zinsart As String,
                zinssatz As Double,
                minZins As Double,
                maxZins As Double,
                Optional aufPromilleAnpassen As Boolean = False) As String

        Dim zinsMindestSet As Boolean = False, t As String = String.Empty

        If zinsart = "D" OrElse zinsart = "K" Then
            t = zinsart
            t = t & If(CDbl(zinssatz) >= 0, "+", "-")
            zinsMindestSet = True
        ElseIf zinsart = "T" Then
            t = zinsart
            If aufPromilleAnpassen Then zinssatz = zinssatz * 10
        ElseIf zinsart = "M" Or zinsart = "0" Then
            t = zinsart
        End If

        t = t & String.Format("{0:0.000}", System.Math.Round(CDbl(zinssatz), 3))

        If zinsMindestSet Then
            If minZins > 0 Then
                t = t & ">" & String.Format("{0:0.000}", System.Math.Round(minZins, 3))
            ElseIf maxZins > 0 Then
                t = t & "<" & String.Format("{0:0.000}", System.Math.Round(maxZins, 3))
            End If
        End If

        If selvolio.math.Utils.Between(CInt(werktag), 1, 21) OrElse werktag = 31 Then
            t = t & "#W" & CStr(werktag)
        End If

        If IsDate(endDatum) Then t = t & "#E" & String.Format("{0:dd.MM.yy}", CDate(endDatum))

        KodiereZinsart = t

    End Function

    ''' <summary>
    ''' Splits a stored code into end date, working day, kind, rate and bounds, all returned ByRef.
    ''' The end date is read first, then the '#W' part. The kind comes from a two-letter prefix
    ''' (running-claim letter plus kind) or, failing that, from a single letter. Minimum and maximum
    ''' are assigned only on the D, K and S paths; elsewhere they keep the caller's values until the
    ''' final defaulting.
    ''' </summary>
    Public Shared Sub DekodiereZinsart(
            t As String,
            ByRef enddatum As Date?,
            ByRef werktag As Byte,
            ByRef sZinsart As String,
            ByRef curZinssatz As Double,
            ByRef curMindestzins As Double,
            ByRef curMaximalzins As Double)
        Dim v As RARuntime = RARuntime.Instance
        Dim t1 As String = String.Empty
        ' enddatum stays Nothing unless a readable date follows '#E'.
        enddatum = Nothing

        ' As used here, the text after the '#E' marker arrives in t1 and is then checked for a
        ' date.
        If Not String.IsNullOrEmpty(t) AndAlso t.Contains("#E") Then
            v.RASplitABC(t, t1, "#E")

            'Versuch, Datum von "42688,00000" datum zu generieren
            Dim f As Integer, l As Integer = t1.Length - 1
            ' Counts the leading characters that are digits or dots. If at least seven of them are
            ' followed by other text, t1 is cut to that prefix, so 'dd.mm.yy' plus trailing text
            ' keeps only the eight date characters. A fully valid string, where f equals its
            ' length, is left whole.
            For f = 0 To l
                'gültiges Datum oder Datum mit Nachkommastellen
                If "0123456789.".Contains(t1.Substring(f, 1)) = False Then Exit For
            Next

            If f >= 7 AndAlso f < t1.Length Then
                t1 = t1.Substring(0, f)
            End If

            'Hier muss das Datum noch entsprechend umgewandelt werden
            If IsDate(t1) Then
                enddatum = CDate(t1)
            End If
        End If

        'Wertstellung
        v.RASplitABC(t, t1, "#W")
        ' Val turns the text after '#W' into the working day; CByte throws an overflow exception
        ' for values above 255.
        werktag = CByte(Val(t1))

        ' Two-letter prefixes are tested first, so 'ZD' is not read as the single letter Z. The Z
        ' and W prefixes force the working day to 0, while the L, V, H and J prefixes keep the
        ' value read from '#W'.
        Select Case Left(t, 2)
            ' Reference kinds: the rate is read from the text before '>', the minimum after it.
            ' With no '>', the minimum is 0 and a maximum is looked for after '<'; the maximum
            ' stays 1000 unless a positive one is found. Example: 'ZD+2.000<9.000' yields kind
            ' 'ZD', minimum 0 and maximum 9.
            Case "ZD", "ZK", "ZS"
                werktag = 0
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                v.RASplitABC(t, t1, ">")
                curZinssatz = Utils.ConvertStrToVal(t)
                curMindestzins = Val(t1)
                curMaximalzins = 1000
                If t1 = vbNullString Then
                    curMindestzins = 0
                    v.RASplitABC(t, t1, "<")
                    If Val(t1) > 0 Then curMaximalzins = Val(t1)
                End If
            ' For Z and W with M or T, only the rate is read and the bounds are left untouched.
            Case "ZM", "ZT"
                werktag = 0
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                curZinssatz = Utils.ConvertStrToVal(t)
            Case "WD", "WK", "WS"
                werktag = 0
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                v.RASplitABC(t, t1, ">")
                curZinssatz = Utils.ConvertStrToVal(t)
                curMindestzins = Val(t1)
                curMaximalzins = 1000
                If t1 = vbNullString Then
                    curMindestzins = 0
                    v.RASplitABC(t, t1, "<")
                    If Val(t1) > 0 Then curMaximalzins = Val(t1)
                End If
            Case "WM", "WT"
                werktag = 0
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                curZinssatz = Utils.ConvertStrToVal(t)
            ' Lastschrift prefixes are parsed like the Z and W ones but keep the working day from
            ' '#W'.
            Case "LD", "LK", "LS" 'Lastschrifthauptforderungen
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                v.RASplitABC(t, t1, ">")
                curZinssatz = Utils.ConvertStrToVal(t)
                curMindestzins = Val(t1)
                curMaximalzins = 1000
                If t1 = vbNullString Then
                    curMindestzins = 0
                    v.RASplitABC(t, t1, "<")
                    If Val(t1) > 0 Then curMaximalzins = Val(t1)
                End If
            Case "LM", "LT"
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                curZinssatz = Utils.ConvertStrToVal(t)
            Case "VD", "VK", "VS"
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                v.RASplitABC(t, t1, ">")
                curZinssatz = Utils.ConvertStrToVal(t)
                curMindestzins = Val(t1)
                curMaximalzins = 1000
                If t1 = vbNullString Then
                    curMindestzins = 0
                    v.RASplitABC(t, t1, "<")
                    If Val(t1) > 0 Then curMaximalzins = Val(t1)
                End If
            Case "VM", "VT"
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                curZinssatz = Utils.ConvertStrToVal(t)
            Case "HD", "HK", "HS"
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                v.RASplitABC(t, t1, ">")
                curZinssatz = Utils.ConvertStrToVal(t)
                curMindestzins = Val(t1)
                curMaximalzins = 1000
                If t1 = vbNullString Then
                    curMindestzins = 0
                    v.RASplitABC(t, t1, "<")
                    If Val(t1) > 0 Then curMaximalzins = Val(t1)
                End If
            Case "HM", "HT"
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                curZinssatz = Utils.ConvertStrToVal(t)
            Case "JD", "JK", "JS"
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                v.RASplitABC(t, t1, ">")
                curZinssatz = Utils.ConvertStrToVal(t)
                curMindestzins = Val(t1)
                curMaximalzins = 1000
                If t1 = vbNullString Then
                    curMindestzins = 0
                    v.RASplitABC(t, t1, "<")
                    If Val(t1) > 0 Then curMaximalzins = Val(t1)
                End If
            Case "JM", "JT"
                sZinsart = Left(t, 2)
                t = t.Substring(2)
                curZinssatz = Utils.ConvertStrToVal(t)
            Case Else

                ' Single-letter codes: D and K read bounds as above, and every other listed letter
                ' reads only the rate.
                Select Case Left(t, 1)
                    Case "D"
                        sZinsart = "D"
                        t = t.Substring(1)
                        v.RASplitABC(t, t1, ">")
                        curZinssatz = Utils.ConvertStrToVal(t)
                        curMindestzins = Val(t1)
                        curMaximalzins = 1000
                        If t1 = vbNullString Then
                            curMindestzins = 0
                            v.RASplitABC(t, t1, "<")
                            If Val(t1) > 0 Then curMaximalzins = Val(t1)
                        End If
                    Case "K"
                        sZinsart = "K"
                        t = t.Substring(1)
                        v.RASplitABC(t, t1, ">")
                        curZinssatz = Utils.ConvertStrToVal(t)
                        curMindestzins = Val(t1)
                        curMaximalzins = 1000
                        If t1 = vbNullString Then
                            curMindestzins = 0
                            v.RASplitABC(t, t1, "<")
                            If Val(t1) > 0 Then curMaximalzins = Val(t1)
                        End If
                    Case "Z"
                        sZinsart = "Z"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "W"
                        sZinsart = "W"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "L"
                        sZinsart = "L"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "V"
                        sZinsart = "V"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "H"
                        sZinsart = "H"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "J"
                        sZinsart = "J"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "T"
                        sZinsart = "T"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "M"
                        sZinsart = "M"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case "S" 'Verzicht auf Sonderzins bleibt als Zinssatz 0 erhalten
                        sZinsart = "S"
                        t = t.Substring(1)
                        curZinssatz = Utils.ConvertStrToVal(t)
                    Case Else

                        'Nur Zinssatz gesetzt
                        sZinsart = Nothing
                        ' No kind letter: the whole remaining text is read as a plain rate and
                        ' sZinsart is Nothing.
                        curZinssatz = Utils.ConvertStrToVal(t)

                End Select
        End Select

        ' A zero maximum is normalised to 1000, the value the formatters treat as no maximum.
        If curMaximalzins = 0 Then curMaximalzins = 1000
        ' Rates above 100 are divided by 100, so 550 becomes 5.5.
        If (CDbl(curZinssatz) > 100) Then curZinssatz /= 100

    End Sub

    ''' <summary>
    ''' Rebuilds the last used ZV-Aktennummer from the Aktennummer stored in the runtime. An
    ''' Unterakte is used as it is; otherwise the Unterkonto remembered in the registry is attached,
    ''' which may be empty. An unparsable stored value returns Nothing.
    ''' </summary>
    Public Shared Function GetLastZvAktennummer() As ZvAktennummer
        Dim aktennummerStr = _RaRuntime.RALetzte_Aktennummer_holen
        Dim letzteAktennummer As Aktennummer = Nothing
        If Aktennummer.TryParse(aktennummerStr, letzteAktennummer) Then
            If letzteAktennummer.IsUnterakte Then
                Return New ZvAktennummer(letzteAktennummer)
            Else
                Dim letztesUnterkonto As String = GetUnterkontoFromRegistry()
                Return New ZvAktennummer(letzteAktennummer, letztesUnterkonto)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reads the remembered Unterkonto. Any failure, including a missing key for which OpenSubKey
    ''' returns Nothing, is logged and yields the empty string. The leading '-' written by
    ''' SaveLastZvAktennummer is removed, so '-A1' gives 'A1'.
    ''' </summary>
    Private Shared Function GetUnterkontoFromRegistry() As String
        Dim result As String = String.Empty

        Try
            Using rmaKey = Registry.CurrentUser.OpenSubKey(RegKeySelvoLioGlobal)
                ' A missing value also gives the empty string, through the null-conditional
                ' ToString.
                result = If(rmaKey.GetValue(RegKeyLetztesUnterkonto)?.ToString(), "")
            End Using
        Catch ex As Exception
            LibFactory.GetLogger().Error(ex.Message, ex)
        End Try

        If result.StartsWith("-") Then Return result.Substring(1)
        Return result
    End Function

    ''' <summary>
    ''' Stores the Aktennummer through the runtime, then the Unterkonto in the registry as '-' plus
    ''' its name, or as empty when there is none, so GetLastZvAktennummer can restore both. Nothing
    ''' is ignored. Errors are logged, not thrown, so a failed registry write leaves only the
    ''' Aktennummer saved.
    ''' </summary>
    Public Shared Sub SaveLastZvAktennummer(zvakte As ZvAktennummer)
        If zvakte Is Nothing Then Return

        Try
            _RaRuntime.RALetzte_Aktennummer_schreiben(zvakte.AsAktennummer)

            'und merken ob unterkonto gewählt wurde
            Using rmaKey = Registry.CurrentUser.OpenSubKey(RegKeySelvoLioGlobal, True)
                Using unterkontoKey = rmaKey.CreateSubKey(RegKeyLetztesUnterkonto, True)
                    ' The value is set on the Global key itself, which is where
                    ' GetUnterkontoFromRegistry reads it.
                    rmaKey.SetValue(
                            RegKeyLetztesUnterkonto,
                            If(zvakte.IsUnterkonto, $"-{zvakte.Unterkonto}", ""))
                End Using
            End Using
        Catch ex As Exception
            LibFactory.GetLogger().Error(ex.Message, ex)
        End Try

    End Sub

    ''' <summary>Ermittelt einen vollständigen Geschäftszeichen-String. Dieser String besteht 
    ''' standardmäßig aus dem Feld A32x des rechten Benutzers.
    ''' </summary>
    ''' <param name="zvAktennummer">ZV-Aktennummer der aktuellen Akte</param>
    ''' <param name="sachbearbeiter">Kürzel des Sachbearbeiters</param>
    ''' <param name="referat">Referat der aktuellen Akte</param>
    Public Shared Function KodiereGeschäftszeichen(zvAktennummer As ZvAktennummer, sachbearbeiter As String,
                                                   referat As String) As String
        ' Composes a Geschäftszeichen by plain concatenation: the Aktennummer, the trimmed
        ' Sachbearbeiter, the referat and the Unterkonto, then an optional pool prefix, ' / ' and
        ' the user's Diktatzeichen without '?'.
        Dim findet_raus_ob_ra_wie_alt_ist As RARuntime = RARuntime.Instance, db_prefix As String = String.Empty

        ' The ' DP/<pool folder>/' prefix is added only when the data and pool paths differ. The
        ' folder comes from RAStripPath, trimmed and upper-cased.
        If findet_raus_ob_ra_wie_alt_ist.RAPlatz.sDatPath <> findet_raus_ob_ra_wie_alt_ist.RAPlatz.sPoolPath Then
            db_prefix = " DP/" & Trim(UCase(findet_raus_ob_ra_wie_alt_ist.RAStripPath(findet_raus_ob_ra_wie_alt_ist.RAPlatz.sPoolPath))) & "/"
        End If

        Dim sGeschZeichen As String
        ' Until the runtime reports the VereinheitlichungAkteUkto conversion state, the Unterkonto
        ' is inserted as it is. After that, each '-' in it becomes ' Ukto.-'.
        If Not findet_raus_ob_ra_wie_alt_ist.RAbWelcherKonvertierungsStand(Konvertierungsstand._4_1_16_VereinheitlichungAkteUkto) Then
            'Achtung: kopiert aus ra_abt.basMain!!!!
            sGeschZeichen = zvAktennummer.AsAktennummer &
                Trim(sachbearbeiter) &
                referat &
                zvAktennummer.Unterkonto &
                db_prefix &
                " / " &
                Trim(
                    Replace(findet_raus_ob_ra_wie_alt_ist.RABenutzer.sDiktatzeichen,
                            "?", String.Empty))
        Else
            sGeschZeichen = zvAktennummer.AsAktennummer &
                Trim(sachbearbeiter) &
                referat &
                Replace(zvAktennummer.Unterkonto, "-", " Ukto.-") &
                db_prefix &
                " / " &
                Trim(
                    Replace(findet_raus_ob_ra_wie_alt_ist.RABenutzer.sDiktatzeichen,
                            "?", String.Empty))
        End If

        Return sGeschZeichen

    End Function  'KodiereGeschäftszeichen

    ''' <summary>
    ''' Builds the Geschäftszeichen from the ZV-Aktennummer, the Sachbearbeiter, a two-digit
    ''' referat, the Unterkonto, an optional pool prefix and the Diktatzeichen, plus an optional
    ''' extra word at the end. No separators are inserted between the first parts. Example:
    ''' Aktennummer '100', a letterhead with the 'z' mark, Sachbearbeiter 'Si', referat 11,
    ''' Unterkonto 'A1', pool folder 'POOL', Diktatzeichen 'SO' and the conversion done give
    ''' '100zSi11 Ukto.-A1 DP/POOL/ / SO'.
    ''' </summary>
    Public Shared Function GetGeschäftszeichen(
            zvAktennummer As ZvAktennummer,
            sachbearbeiter As String,
            referat As Integer,
            max35chars As Boolean,
            forLetterHead As Boolean,
            Optional zusatzbezeichnung As String = "") _
        As String

        If zvAktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(zvAktennummer))

        Dim ra As RARuntime = RARuntime.Instance
        Dim dpPrefix As String = String.Empty

        ' The pool prefix appears only when the data and pool paths differ, compared
        ' case-insensitively. Its folder name is the last path segment, upper-cased.
        If StrComp(ra.RAPlatz.sDatPath, ra.RAPlatz.sPoolPath, CompareMethod.Text) <> 0 Then
            dpPrefix = Path.GetFileName(ra.RAPlatz.sPoolPath).ToUpper()
            dpPrefix = $" DP/{dpPrefix}/"
        End If

        ' The referat is zero-padded to two digits, so 5 gives '05'; three-digit values keep all
        ' three digits.
        Dim sActen As String = $"{referat:00}"
        ' A Nothing Sachbearbeiter becomes empty; unlike in KodiereGeschäftszeichen, it is not
        ' trimmed.
        Dim sSBZK As String = If(sachbearbeiter, "")
        ' The 'z' mark is added only for letterheads, and only when the cached
        ' PrintZvAktenKennzeichnen setting is on.
        Dim zvAktSuffix As String = If(PrintZvAktenKennzeichnen, "z", String.Empty)

        Dim builder As New StringBuilder
        builder.Append(zvAktennummer.AsAktennummer) 'Bla; unte: bla
        If forLetterHead Then builder.Append(zvAktSuffix) 'Bla z; unten bla
        builder.Append(sSBZK) 'Bla z Si: bla
        builder.Append(sActen) 'Bla z Si 11; unten bla
        ' The Unterkonto gets a leading '-' here; an empty or Nothing Unterkonto adds no part at
        ' all.
        Dim ukto As String = If(String.IsNullOrEmpty(zvAktennummer.Unterkonto), String.Empty, $"-{zvAktennummer.Unterkonto}")

        Dim diktatzeichen As String = If(ra.RABenutzer.sDiktatzeichen Is Nothing, String.Empty, ra.RABenutzer.sDiktatzeichen)
        diktatzeichen = diktatzeichen.Replace("?", String.Empty)
        ' Once the conversion state is reached, '-' becomes ' Ukto.-'; before that, the '-' form
        ' stays.
        If ra.RAbWelcherKonvertierungsStand(Konvertierungsstand._4_1_16_VereinheitlichungAkteUkto) Then
            builder.Append(ukto.Replace("-", " Ukto.-")) 'Bla z Si: 11 Ukto.-A1
        Else
            builder.Append(ukto) 'Bla z Si: 11-A1
        End If
        builder.Append(dpPrefix) '-Bla z Si: 11-A1 DP/BONN/
        builder.AppendFormat(" / {0}", diktatzeichen) 'Bla z Si: 11-A1 DP/BONN/ / SO
        If Not String.IsNullOrEmpty(zusatzbezeichnung) Then
            builder.AppendFormat(" {0}", zusatzbezeichnung.Trim())
        End If

        Dim geschäftszeichen As String = builder.ToString()
        ' With max35chars the result is cut hard at 35 characters, which can remove the
        ' Diktatzeichen or the extra word.
        If (max35chars AndAlso geschäftszeichen.Length > 35) Then geschäftszeichen = geschäftszeichen.Substring(0, 35)
        Return geschäftszeichen

    End Function

#Region " Pka "

    ''' <summary>
    ''' German labels for the PkaEnum values. Unlisted values give the empty string, which never
    ''' contains a non-blank Rechtsform in IsPkaRechtsform.
    ''' </summary>
    Public Shared Function PkaIndexToString(index As ZvTypes.PkaEnum) As String

        Select Case index
            Case ZvTypes.PkaEnum.Gesamtvollstreckungsverwalter
                Return "Gesamtvollstreckungsverwalter"
            Case ZvTypes.PkaEnum.Insolvenzverwalter
                Return "Insolvenzverwalter"
            Case ZvTypes.PkaEnum.Konkursverwalter
                Return "Konkursverwalter"
            Case ZvTypes.PkaEnum.Nachlasskonkursverwalter
                Return "Nachlasskonkursverwalter"
            Case ZvTypes.PkaEnum.Nachlasspfleger
                Return "Nachlasspfleger"
            Case ZvTypes.PkaEnum.Nachlassverwalter
                Return "Nachlassverwalter"
            Case ZvTypes.PkaEnum.Niessbrauchsverwalter
                Return "Nießbrauchsverwalter"
            Case ZvTypes.PkaEnum.PflegerfuerSammelvermoegen
                Return "Pfleger für Sammelvermögen"
            Case ZvTypes.PkaEnum.Sequester
                Return "Sequester"
            Case ZvTypes.PkaEnum.Sequesterin
                Return "Sequesterin"
            Case ZvTypes.PkaEnum.Sicherungsverwalter
                Return "Sicherungsverwalter"
            Case ZvTypes.PkaEnum.Sonderverwalter
                Return "Sonderverwalter"
            Case ZvTypes.PkaEnum.Testamentsvollstrecker
                Return "Testamentsvollstrecker"
            Case ZvTypes.PkaEnum.Vergleichsverwalter
                Return "Vergleichsverwalter"
            Case ZvTypes.PkaEnum.VorlaeufigeInsolvenzverwalterin
                Return "Vorläufige Insolvenzverwalterin"
            Case ZvTypes.PkaEnum.VorlaeufigerInsolvenzverwalter
                Return "Vorläufiger Insolvenzverwalter"
            Case ZvTypes.PkaEnum.Zwangsverwalter
                Return "Zwangsverwalter"
            Case ZvTypes.PkaEnum.TreuhaenderGem313InsO
                Return "Treuhänder gem. § 313 InsO"
            Case ZvTypes.PkaEnum.Sachwalter
                Return "Sachwalter"
            Case Else
                Return String.Empty
        End Select

    End Function

    ''' <summary>
    ''' Checks whether the label of any enum value from 1 to 19 contains the trimmed Rechtsform as a
    ''' substring. String.Contains compares ordinally, so 'verwalter' matches 'Konkursverwalter' but
    ''' 'VERWALTER' does not. Blank input gives False.
    ''' </summary>
    Public Shared Function IsPkaRechtsform(
            rechtsform As String) _
        As Boolean
        Dim res As Boolean = False

        If String.IsNullOrEmpty(rechtsform) Then Return res

        If String.IsNullOrEmpty(rechtsform.Trim()) Then Return res

        Dim i As Integer = 1
        Do
            res = PkaIndexToString(CType(i, ZvTypes.PkaEnum)).Contains(rechtsform.Trim())
            If res Then Exit Do
            i += 1
        Loop While i <= 19

        Return res
    End Function

#End Region ' Pka


    ''' <summary>
    ''' Groups an IBAN into blocks of four separated by non-breaking spaces, after removing all
    ''' spaces. Example: 22 characters give five blocks of four, each followed by a non-breaking
    ''' space, and a final block of two. A length that is an exact multiple of four ends with a
    ''' non-breaking space, because the last pass appends an empty remainder.
    ''' </summary>
    Public Shared Function GetIbanFormatted(
        x As String
    ) As String
        If String.IsNullOrWhiteSpace(x) Then Return String.Empty

        x = x.ReplaceAll(" ", "")
        If String.IsNullOrWhiteSpace(x) Then Return String.Empty

        Dim tiesHalfBlocks As Integer = x.Length \ 4
        Dim builder As New StringBuilder

        Dim nonBreakingSpace As String = Chr(160)
        Dim i As Integer

        For i = 0 To tiesHalfBlocks
            If i = tiesHalfBlocks Then
                builder.AppendFormat("{0}", x.Substring(4 * i))
            Else
                builder.AppendFormat("{0}{1}", x.Substring(4 * i, 4), nonBreakingSpace)
            End If
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Picks the Kostenart from keywords in the booking text, and the first match in this order
    ''' wins, so 'Inkasso Porto' is Inkasso. Trim turns Nothing into an empty string, which matches
    ''' nothing and gives kaUnbekannt. Checks without vbTextCompare follow the file's Option Compare
    ''' setting; the others ignore case.
    ''' </summary>
    Public Shared Function GetKostenartFromBuchungstext(
            buchungstext As String) _
        As ZvTypes.KostenartEnum
        buchungstext = Trim(buchungstext)

        'Benötigt nurnoch Benutzer zuordnungen
        If InStr(buchungstext, "Inkasso") > 0 Then
            Return ZvTypes.KostenartEnum.kaInkasso
        ElseIf InStr(buchungstext, "Bankr") > 0 Then
            Return ZvTypes.KostenartEnum.kaBankruecklast
        ElseIf InStr(buchungstext, "Porto") > 0 Then
            Return ZvTypes.KostenartEnum.kaPorto
        ElseIf InStr(buchungstext, "Mahn") > 0 Then
            Return ZvTypes.KostenartEnum.kaMahnkosten
        ElseIf InStr(1, buchungstext, "Schuldnerreg", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(1, buchungstext, "Handelsreg", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(1, buchungstext, "CEG", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(1, buchungstext, "recherche", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(1, buchungstext, "ausk", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(buchungstext, "EMA") > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(1, buchungstext, "online", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(buchungstext, "R-Auslagen", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaAuskunft
        ElseIf InStr(buchungstext, "Ratenzahlung", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaRatenzahlungsgebuehr
        ElseIf InStr(buchungstext, "Teilzahlung", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaRatenzahlungsgebuehr
        ElseIf InStr(buchungstext, "MB Auslagen", vbTextCompare) > 0 OrElse
                InStr(buchungstext, "MB Auslagen".Replace(" ", ""), vbTextCompare) > 0 Then
            ' Matches 'MB Auslagen' both with the space and written together as 'MBAuslagen'.
            Return ZvTypes.KostenartEnum.kaRatenzahlungsgebuehr
        ElseIf InStr(buchungstext, "titulierte vorgerichtl", vbTextCompare) > 0 Then
            Return ZvTypes.KostenartEnum.kaTitulierteVorgerichtlicheAnwaltskosten
        Else
            Return ZvTypes.KostenartEnum.kaUnbekannt
        End If

    End Function

    ''' <summary>
    ''' Ermittelt die Katalognummern für die Abwicklung einer Rechnung
    ''' </summary>
    Public Shared Function GetKatalogNrRechnung() As IEnumerable(Of Integer)
        ' Each call builds a new array of these catalogue numbers.
        Return {
               KatalogNummer.AnzeigenInZeitungen,
               KatalogNummer.AerztlicheLeistung,
               KatalogNummer.Dienstleistung,
               KatalogNummer.Frachtkosten,
               KatalogNummer.GeschaeftsbesorgungDurchSelbstaendige,
               KatalogNummer.Handwerkerleistung,
               KatalogNummer.Heimunterbringung,
               KatalogNummer.Hotelkosten,
               KatalogNummer.Kaufvertrag,
               KatalogNummer.Krankenhauskosten,
               KatalogNummer.Lagerkosten,
               KatalogNummer.LeasingMietkauf,
               KatalogNummer.LehrgangsUnterrichtskosten,
               KatalogNummer.MieteFuerKraftfahrzeug,
               KatalogNummer.Mietnebenkosten,
               KatalogNummer.Miete,
               KatalogNummer.Pacht,
               KatalogNummer.RechtsanwaltsRechtsbeistandshonorar,
               KatalogNummer.Reparaturleistung,
               KatalogNummer.RueckgriffAusVersicherungsvertrag,
               KatalogNummer.Schuldanerkenntnis,
               KatalogNummer.Speditionskosten,
               KatalogNummer.TilgungsZinsraten,
               KatalogNummer.VermittlungsMaklerprovision,
               KatalogNummer.VersicherungspraemieBeitrag,
               KatalogNummer.VersorgungsleistungStrom,
               KatalogNummer.Warenlieferungen,
               KatalogNummer.WerkvertragWerklieferungsvertrag,
               KatalogNummer.ZeitungsZeitschriftenbezug,
               KatalogNummer.ZinsrueckstaendeVerzugszinsen,
               KatalogNummer.NichtEingehalteneAbnahmeverpflichtungen,
               KatalogNummer.FahrgeldOhneGueltigenFahrausweis,
               KatalogNummer.ErhoehtesEntgeltFahrtOhneGueltigenFahrausweis,
               KatalogNummer.InkassokostenVergleichAbzahlungsvereinbarung,
               KatalogNummer.Darlehensrueckzahlung52,
               KatalogNummer.Geschaeftsgebuehr,
               KatalogNummer.RueckzahlungVonHandelsvertreterprovisionen,
               KatalogNummer.ZahlungKassierterUndNichtAbgefuehrterInkassogelder,
               KatalogNummer.UnerlaubteNutzung,
               KatalogNummer.GesetzlicherVerguetungsanspruchNach,
               KatalogNummer.FaelligePauschaleUrheberrechtlicherNutzungsrechte,
               KatalogNummer.RueckzahlungDesFamiliengruendungsdarlehen,
               KatalogNummer.Versorgungsleistung,
               KatalogNummer.WahlleistungenBeiStationaererBehandlung,
               KatalogNummer.FolgebeitragZurVersicherung,
               KatalogNummer.ZwischenbeitragZurVersicherung,
               KatalogNummer.BeitragLautVersicherungsschein,
               KatalogNummer.NachtragZurVersicherung,
               KatalogNummer.BeitragsrueckstandZurVersicherung,
               KatalogNummer.ScheckruecklaufZurVersicherung,
               KatalogNummer.RestforderungAbzueglichGutschriften,
               KatalogNummer.EntgeltforderungGemaeßTelekomRechnung,
               KatalogNummer.Kindertagesstaettenbeitrag,
               KatalogNummer.RueckzahlungBausparkassengesetz,
               KatalogNummer.GesetzlicherVerguetungsanspruch,
               KatalogNummer.Kreditkartenvertrag,
               KatalogNummer.Reisevertrag,
               KatalogNummer.Telekommunikationsleistungen,
               KatalogNummer.Krankentransportkosten,
               KatalogNummer.TieraerztlicheLeistung,
               KatalogNummer.Verpflegungskosten,
               KatalogNummer.RueckgriffAusBuergschaftOderGarantie,
               KatalogNummer.EntschaedigungDesSortenschutzinhabersFuerNachbau,
               KatalogNummer.PraemienzuschlagKvWegenNichtversicherung,
               KatalogNummer.PraemienrueckstandFuerKrankheitskostenversicherung,
               KatalogNummer.SaeumniszuschlagPraemienrueckstandKv,
               KatalogNummer.GueterrechtlicherAusgleichsanspruch,
               KatalogNummer.SonstigerFamilienrechtlicherAnspruch,
               KatalogNummer.WohngeldHausgeldWohnungseigentuemergemeinschaft,
               KatalogNummer.BeitraegePrivatenPflegeversicherung
           }
    End Function

    ''' <summary>
    ''' Ermittelt den benutzerbezogenen Exportordner im Pool-Verzeichnis
    ''' </summary>
    Public Shared Function GetExportPath() As String
        ' The folder name is the first two characters of the Diktatzeichen, with invalid path and
        ' file-name characters removed, followed by today's date as yyMMdd. A blank Diktatzeichen
        ' leaves only the date. Example: Diktatzeichen 'SO?' gives 'SO' plus the date under
        ' '<pool>\export\'.
        Dim _ra As RARuntime = RARuntime.Instance
        Dim userChars As String = _ra.RABenutzer.sDiktatzeichen
        If String.IsNullOrWhiteSpace(userChars) Then
            userChars = String.Empty
        Else
            For Each ch In Path.GetInvalidPathChars().Concat(Path.GetInvalidFileNameChars())
                userChars = userChars.Replace(ch, "")
            Next
            If userChars.Length > 2 Then userChars = userChars.Substring(0, 2)
        End If

        ' The path is joined with literal backslashes and only returned; no folder is created
        ' here.
        Return $"{_ra.RAPlatz.sPoolPath}\export\{userChars}{Date.Today:yyMMdd}"
    End Function

    ''' <summary>
    ''' Ermittelt den Dateisystem Pfad zum ZV-Protokoll-Ordner für DFTRA
    ''' </summary>
    Public Shared Function GetZVProtocolPath() As String
        ' The folder 'zvt' is placed under the data path, so it follows sDatPath even in pool
        ' mode.
        Return Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "zvt")
    End Function

End Class

End Namespace
