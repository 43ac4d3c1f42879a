' Manages Wiedervorlage entries in an Akte's colWiedervorlagen: removing all entries with a given
' reason, adding entries whose date is computed from a reference date, converting between rhythm
' enums and the one-letter turnus code stored on each entry, and reading working-day handling from
' global.ini. DeleteWv is the only member that loads and saves an Akte itself; the Add functions
' change the passed Akte in memory only, so the caller must save it. In both Add paths a computed
' date earlier than tomorrow is replaced by DateUtils.GetNextWerktag of tomorrow. The maximum
' entry count is read once and cached in _WvMaxCount for the rest of the process.
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Settings.Mahnverfahren
Imports galvolin.stm
Imports galvolin.common
Imports galvolin.common.ramain

Namespace Akten

    Public Module WiedervorlagenUtils

        ''' <summary>
        ''' Section and keys in global.ini read by GetWiedervorlageNichtAufWerktag.
        ''' </summary>
        Private Const _globalIni As String = "global.ini"
        Private Const _sectionWiedervorlagen As String = "Wiedervorlagen"
        Private Const _keyWvVor As String = "VortragAufWerktag"
        Private Const _keyWvZurueck As String = "VortragAufVorWerktag"

        ''' <summary>
        ''' Filled on the first GetWvMaxCount call and never reset, so a later change of the
        ''' conversion level is not seen until the process restarts.
        ''' </summary>
        Private _WvMaxCount As Integer? = Nothing

        ''' <summary>
        ''' löscht alle Wiedervorlagen einer bestimmten Aktennummer, die einen bestimmten WV-Grund haben
        ''' </summary>
        ''' <remarks>
        ''' als optimistisches Sperrverfahren wird verwendet:
        ''' die Akte wird geladen, die WV gelöscht, dann wird die akte gespeichert.
        ''' </remarks>
        Public Function DeleteWv(zvakte As ZvAktennummer, wvGrund As Integer) As OperationResult

            ' Loads the Akte fresh, changes it and saves it at once, as the remarks describe;
            ' nothing is saved when no entry was removed.
            Dim akte As clsAkte = AktenUtils.LoadAkte(zvakte.Aktennummer)
            Dim result As OperationResult = DeleteWvFromColWiedervorlagen(akte, wvGrund)

            If (result.State = ResultState.Ok) Then
                Try
                    ' SaveAkte returning 0 counts as success, any other value becomes an Error
                    ' result. AktennummerEmptyException becomes an Error result with its message;
                    ' other exceptions propagate.
                    If (AktenUtils.SaveAkte(akte) = 0) Then
                        Return result
                    Else
                        Dim msg As String = String.Format("Akte {0} konnte nicht gespeichert werden.", akte.sAktennummer)
                        Return New OperationResult(ResultState.Error, msg)
                    End If
                Catch err As Exceptions.AktennummerEmptyException
                    Return New OperationResult(ResultState.Error, err.Message)
                End Try
            Else
                Return result
            End If
        End Function

        ''' <summary>
        ''' löscht alle Wiedervorlagen für einen bestimmten WV-Grund
        ''' </summary>
        ''' <param name="akte">wird modifiziert.</param>
        Public Function DeleteWvFromColWiedervorlagen(akte As clsAkte, wvGrund As Integer) As OperationResult

            ' A missing or empty collection gives Failed, not Error, so DeleteWv returns it
            ' without saving.
            If (akte.colWiedervorlagen Is Nothing) _
               OrElse (akte.colWiedervorlagen.Count = 0) Then

                Dim msg As String = String.Format("Zur Akte {0} sind keine Wiedervorlagen gespeichert.", akte.sAktennummer)
                Return New OperationResult(ResultState.Failed, msg)
            Else

                Dim wvRemoved As Boolean = False
                ' Liste rückwärts durchgehen!
                For i As Integer = akte.colWiedervorlagen.Count To 1 Step -1

                    Dim wv As clsWiedervorlagen = akte.colWiedervorlagen(i - 1)
                    If (wv.lWiedervorlageGrund = wvGrund) Then
                        akte.colWiedervorlagen.Remove(wv)
                        wvRemoved = True
                    End If
                Next

                ' Failed when entries exist but none matched, which callers can tell apart from a
                ' save Error.
                If (wvRemoved) Then
                    Return New OperationResult(ResultState.Ok, "")
                Else
                    Dim msg As String = String.Format(
                        "Zur Akte {0} war keine Wiedervorlage mit WV-Grund {1} gespeichert.", akte.sAktennummer, wvGrund)
                    Return New OperationResult(ResultState.Failed, msg)
                End If
            End If
        End Function

        Public Function GetWiedervorlagenSachbearbeiter(settings As MahnverfahrenSettings, akte As clsAkte) As String
            ' The settings flag picks the Akte's own Sachbearbeiter; otherwise the configured
            ' general one's WiedervorlagenSachbearbeiter is used.
            If (settings.Values.WvAllgemeinSbWieAktenSb) Then
                Return akte.sAktensachbearbeiter
            Else
                Return settings.Values.WvAllgemeinSb.WiedervorlagenSachbearbeiter
            End If
        End Function

        Public Enum WvZeitraumEnum
            Tage
            Wochen
            Monate
        End Enum

        Public Function GetWiedervorlagenZeitraum(zr As Zeitraum) As WvZeitraumEnum
            ' Only Monate and Wochen map across; every other Zeitraum falls back to Tage.
            Select Case zr
                Case Zeitraum.Monate
                    Return WvZeitraumEnum.Monate
                Case Zeitraum.Wochen
                    Return WvZeitraumEnum.Wochen
                Case Else
                    Return WvZeitraumEnum.Tage
            End Select
        End Function

        Public Enum WvRhythmusEnum
            NichtFestgelegt = 0
            Einmalig
            Täglich
            Wöchentlich
            ZweiWöchentlich
            Monatlich
            Vierteljährlich
            Halbjährlich
            Jährlich
        End Enum

        Public Function GetWiedervorlagenRhythmus(rh As WiedervorlageRhythmus) As WvRhythmusEnum
            ' One-to-one mapping; any value not listed becomes NichtFestgelegt.
            Select Case rh
                Case WiedervorlageRhythmus.Einmalig : Return WvRhythmusEnum.Einmalig
                Case WiedervorlageRhythmus.Täglich : Return WvRhythmusEnum.Täglich
                Case WiedervorlageRhythmus.Wöchentlich : Return WvRhythmusEnum.Wöchentlich
                Case WiedervorlageRhythmus.ZweiWöchentlich : Return WvRhythmusEnum.ZweiWöchentlich
                Case WiedervorlageRhythmus.Monatlich : Return WvRhythmusEnum.Monatlich
                Case WiedervorlageRhythmus.Vierteljährlich : Return WvRhythmusEnum.Vierteljährlich
                Case WiedervorlageRhythmus.Halbjährlich : Return WvRhythmusEnum.Halbjährlich
                Case WiedervorlageRhythmus.Jährlich : Return WvRhythmusEnum.Jährlich
                Case Else : Return WvRhythmusEnum.NichtFestgelegt
            End Select
        End Function

        Public Function GetWvRhythmusFromString(text As String) As WvRhythmusEnum
            ' Only the first character decides, case-insensitively: "Zweiwöchentlich" gives
            ' ZweiWöchentlich, "  monatlich" gives Monatlich after trimming, and empty or
            ' unmatched text gives NichtFestgelegt. The text must not be Nothing, since Trim is
            ' called on it.
            text = text.Trim
            If (text.StartsWith("e", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.Einmalig
            ElseIf (text.StartsWith("t", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.Täglich
            ElseIf (text.StartsWith("w", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.Wöchentlich
            ElseIf (text.StartsWith("z", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.ZweiWöchentlich
            ElseIf (text.StartsWith("m", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.Monatlich
            ElseIf (text.StartsWith("v", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.Vierteljährlich
            ElseIf (text.StartsWith("h", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.Halbjährlich
            ElseIf (text.StartsWith("j", StringComparison.InvariantCultureIgnoreCase)) Then
                Return WvRhythmusEnum.Jährlich
            Else
                Return WvRhythmusEnum.NichtFestgelegt
            End If
        End Function

        Public Function GetWvTurnus(wvrhythmus As WvRhythmusEnum) As String
            ' Produces the letters GetWvRhythmusFromString reads back. Einmalig and
            ' NichtFestgelegt both become "e", so NichtFestgelegt comes back as Einmalig after a
            ' round trip.
            Select Case wvrhythmus
                Case WvRhythmusEnum.Halbjährlich : Return "h"
                Case WvRhythmusEnum.Jährlich : Return "j"
                Case WvRhythmusEnum.Monatlich : Return "m"
                Case WvRhythmusEnum.Täglich : Return "t"
                Case WvRhythmusEnum.Vierteljährlich : Return "v"
                Case WvRhythmusEnum.Wöchentlich : Return "w"
                Case WvRhythmusEnum.ZweiWöchentlich : Return "z"
                Case Else : Return "e"
            End Select
        End Function

        ''' <summary>
        ''' fügt einen Eintrag für Akte.colWv hinzu
        ''' </summary>
        ''' <returns>
        ''' es wird geprüft, ob max. Anzahl erreicht wurde.
        ''' wird intern durch GetWvMaxCount ermittelt
        ''' </returns>
        Public Function AddWiedervorlage(akte As clsAkte, wvSachbearbeiter As String,
                                         grund As Integer, rhythmus As WvRhythmusEnum,
                                         referenzDatum As Date?,
                                         zeitraumAbReferenzdatum As WvZeitraumEnum, anzahlZeiträume As Integer) As OperationResult

            ' The limit is checked before anything else: with a limit of 2 and two stored entries
            ' the call returns Error and the Akte is unchanged. colWiedervorlagen must not be
            ' Nothing here.
            Dim maxCount As Integer = GetWvMaxCount()
            If (akte.colWiedervorlagen.Count >= maxCount) Then
                Dim msg As String = String.Format("Zur Akte {0} ist bereits die maximale Anzahl von {1} Wiedervorlagen gespeichert.",
                                                  akte.sAktennummer, maxCount)
                Return New OperationResult(ResultState.Error, msg)
            End If

            If (Not referenzDatum.HasValue) Then
                referenzDatum = Date.Today
            End If

            ' GetWvDatum already moves any non-zero offset to the previous working day.
            Dim wvDatum As Date = GetWvDatum(referenzDatum, zeitraumAbReferenzdatum, anzahlZeiträume)

            Dim tomorrow As Date = Today.AddDays(1)
            ' A date before tomorrow, such as today from a zero offset or a past reference date,
            ' is replaced by DateUtils.GetNextWerktag(tomorrow).
            If (wvDatum < (tomorrow)) Then
                wvDatum = DateUtils.GetNextWerktag(tomorrow)
            End If

            Dim wv As clsWiedervorlagen = CreateClsWiedervorlage(wvSachbearbeiter, grund,
                                                                          rhythmus, wvDatum)

            ' Only the in-memory Akte changes; saving it is the caller's job.
            akte.colWiedervorlagen.Add(wv)

            Return New OperationResult(ResultState.Ok, "")
        End Function

        Public Function CreateClsWiedervorlage(wvSachbearbeiter As String, grund As Integer,
                                               rhythmus As WvRhythmusEnum, wvDatum As Date) As clsWiedervorlagen
            ' The rhythm is stored as its turnus letter from GetWvTurnus; fields not set here keep
            ' their defaults.
            Return New clsWiedervorlagen With
                       {
                           .lWiedervorlageGrund = grund,
                           .sWiedervorlageSB = wvSachbearbeiter,
                           .sWiedervorlageturnus = GetWvTurnus(rhythmus),
                           .dtWiedervorlagedatum = wvDatum
                       }
        End Function

        Public Function GetWvDatum(referenzDatum As Date?, zeitraumAbReferenzdatum As WvZeitraumEnum, anzahlZeiträume As Integer) As Date

            If (Not referenzDatum.HasValue) Then
                referenzDatum = Date.Today
            End If

            Dim result As Date = referenzDatum.Value

            ' A zero count returns the reference date as is, with no working-day shift.
            If (anzahlZeiträume = 0) Then
                Return result
            Else
                Select Case zeitraumAbReferenzdatum
                    Case WvZeitraumEnum.Wochen
                        ' Weeks count as seven days each, so 2 Wochen adds 14 days. Months use
                        ' AddMonths, which clamps to the last day of a shorter month. Negative
                        ' counts move backwards.
                        result = referenzDatum.Value.AddDays(anzahlZeiträume * 7)
                    Case WvZeitraumEnum.Monate
                        result = referenzDatum.Value.AddMonths(anzahlZeiträume)
                    Case Else
                        result = referenzDatum.Value.AddDays(CDbl(anzahlZeiträume))
                End Select

                ' Any non-zero offset is moved with DateUtils.GetPreviousWerktag.
                Return DateUtils.GetPreviousWerktag(result)
            End If
        End Function

        ''' <summary>
        ''' fügt einen Eintrag für Akte.colWv hinzu
        ''' </summary>
        ''' <remarks>
        ''' es wird nicht geprüft, ob max. Anzahl erreicht wurde
        ''' </remarks>
        Public Function AddWiedervorlage701ZPO(akte As clsAkte, wvSachbearbeiter As String,
                                         grund As Integer, rhythmus As WvRhythmusEnum,
                                         datumDerZustellungDesMb As Date) As OperationResult

            ' No maximum-count check here; the date rules, including the lower bound of tomorrow,
            ' live in GetWvDatum701ZPO.
            Dim wvDatum As Date = GetWvDatum701ZPO(datumDerZustellungDesMb)

            Dim wv As clsWiedervorlagen = CreateClsWiedervorlage(wvSachbearbeiter, grund,
                                                                          rhythmus, wvDatum)

            akte.colWiedervorlagen.Add(wv)

            Return New OperationResult(ResultState.Ok, "")
        End Function

        Public Function GetWvMaxCount() As Integer
            If Not (_WvMaxCount.HasValue) Then
                ' 9 entries once the WvFelderErweitert conversion level is reached, otherwise 2.
                If (RARuntime.Instance.RAbWelcherKonvertierungsStand(contracts.Konvertierungsstand.WvFelderErweitert)) Then
                    _WvMaxCount = 9
                Else
                    _WvMaxCount = 2
                End If
            End If
            Return _WvMaxCount.Value
        End Function

        ''' <summary>
        ''' 6 Monate ab Ausgangsdatum - 5 Tage, auf den vorherigen Werktag gelegt
        ''' </summary>
        ''' <param name="ausgangsdatum">
        ''' bei Mahnanträge: MB-Datum;
        ''' bei Vollstreckungsaufträge: Klauselerteilung-Datum
        ''' </param>
        Private Function GetWvDatum701ZPO(ausgangsdatum As Date) As Date
            ' Six months minus five days, e.g. a start on the 10th gives the 5th six months later,
            ' then moved to the previous working day. A result before tomorrow becomes the next
            ' working day from tomorrow, as in AddWiedervorlage.
            Dim result As Date = ausgangsdatum.AddMonths(6).AddDays(-5)
            result = DateUtils.GetPreviousWerktag(result)

            If (result < Date.Today.AddDays(1)) Then
                result = DateUtils.GetNextWerktag(Date.Today.AddDays(1))
            End If
            Return result
        End Function

        Public Function GetWiedervorlageNichtAufWerktag() As WiedervorlageNichtAufWerktag

            ' VortragAufWerktag is checked first and wins when both keys are True; missing keys
            ' read as False, giving Unverändert.
            If (RARuntime.Instance.RAGetProfileBoolean(_sectionWiedervorlagen, _keyWvVor, False, _globalIni)) Then
                Return WiedervorlageNichtAufWerktag.VortragAufWerktag
            ElseIf (RARuntime.Instance.RAGetProfileBoolean(_sectionWiedervorlagen, _keyWvZurueck, False, _globalIni)) Then
                Return WiedervorlageNichtAufWerktag.VortragAufVorwerktag
            Else
                Return WiedervorlageNichtAufWerktag.Unverändert
            End If
        End Function

        Public Function CreateWiedervorlage(rawDate As Date, grund As Wiedervorlagegrund, _
                                            sb As galvolin.stm.Sachbearbeiter.clsSachbearbeiter, turnus As WiedervorlageRhythmus, _
                                            nichtAufWerktagHandling As WiedervorlageNichtAufWerktag) As clsWiedervorlagen

            Dim result As New clsWiedervorlagen()

            ' Unlike AddWiedervorlage, this adds the entry to no Akte and applies no tomorrow
            ' bound; the date is only adjusted as nichtAufWerktagHandling says.
            result.dtWiedervorlagedatum = GetWiedervorlagenDatum(rawDate, nichtAufWerktagHandling)
            ' The reason is stored as grund.Zauberindex; the rhythm passes through two conversions
            ' to reach its turnus letter.
            result.lWiedervorlageGrund = grund.Zauberindex
            result.lWiedervorlagezeitaufwand = 0
            result.sWiedervorlageturnus = GetWvTurnus(GetWiedervorlagenRhythmus(turnus))
            result.sWiedervorlageSB = sb.WiedervorlagenSachbearbeiter

            Return result
        End Function

        Public Function GetWiedervorlagenDatum(rawDate As Date, nichtAufWerktagHandling As WiedervorlageNichtAufWerktag) As Date

            Select Case nichtAufWerktagHandling
                Case selvolio.zv.Core.WiedervorlageNichtAufWerktag.Unverändert
                    Return rawDate
                Case selvolio.zv.Core.WiedervorlageNichtAufWerktag.VortragAufWerktag
                    Return DateUtils.GetNextWerktag(rawDate)
                Case selvolio.zv.Core.WiedervorlageNichtAufWerktag.VortragAufVorwerktag
                    Return DateUtils.GetPreviousWerktag(rawDate)
                Case Else
                    ' Any other value throws NotSupportedException naming the parameter and its
                    ' value.
                    Throw New NotSupportedException(String.Format("{0}={1}.", NameOf(nichtAufWerktagHandling), nichtAufWerktagHandling))
            End Select

        End Function
    End Module

End Namespace
