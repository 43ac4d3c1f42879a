' Generates the recurring principal-claim bookings of a claims account up to a cutoff date and
' keeps their description texts in step with each billing period.
' AktualisiereZyklischeHauptforderung first finds the earliest entry whose next due date has been
' reached. It then makes passes over the recurring entries, building one booking per due entry and
' sending it through AktualisiereLaufendeForderungen and RecalcBuchung, and writes it to the view
' when one is given. Between passes it moves a cutoff date forward by the cycle. Progress is kept
' on the entries themselves: LfdHfSollstellung counts bookings already made, and a zeroed Betrag
' marks an entry as finished. AktualisiereForderungsbezeichnung uses GetForderungsZeitraum to put
' the aligned period start and end into a claim's text.
Imports System.Math
Imports talrevik.business.math.financial
Imports selvolio.zv.Definitions
Imports selvolio.zv.Core
Imports Selvolio.ZV.UI
Imports galvolin.common.ramain

Namespace Foko
Partial Public Class Forderungskonto

#Region "Hauptforderung"

    ''' <summary>
    ''' Widens vomDatum to the start of the calendar period that contains it for the given cycle,
    ''' and returns that period's last day in BisDatum. For example, 2023-05-17 with a quarterly
    ''' cycle gives 2023-04-01 to 2023-06-30. A daily cycle leaves vomDatum unchanged and clears
    ''' BisDatum. Any cycle value not listed in the Select changes neither argument.
    ''' </summary>
    Private Sub GetForderungsZeitraum(ByRef vomDatum As Date, ByRef BisDatum As Date?, ByVal Zyklus As ZvTypes.HfZyklusType)
        Dim lYear As Integer = DateAndTime.Year(vomDatum)
        Dim lMonth As Integer = DateAndTime.Month(vomDatum)


        Select Case Zyklus

            Case ZvTypes.HfZyklusType.täglich
                BisDatum = Nothing

            Case ZvTypes.HfZyklusType.jährlich
                vomDatum = DateAndTime.DateSerial(lYear, 1, 1)
                BisDatum = DateAndTime.DateSerial(lYear, 12, 31)

            Case ZvTypes.HfZyklusType.halbjährlich
                If lMonth < 7 Then
                    vomDatum = DateAndTime.DateSerial(lYear, 1, 1)
                    BisDatum = DateAndTime.DateSerial(lYear, 6, 30)
                Else
                    vomDatum = DateAndTime.DateSerial(lYear, 7, 1)
                    BisDatum = DateAndTime.DateSerial(lYear, 12, 31)
                End If

            Case ZvTypes.HfZyklusType.vierteljährlich
                Select Case lMonth
                    Case Is < 4
                        vomDatum = DateAndTime.DateSerial(lYear, 1, 1)
                        BisDatum = DateAndTime.DateSerial(lYear, 3, 31)
                    Case Is < 7
                        vomDatum = DateAndTime.DateSerial(lYear, 4, 1)
                        BisDatum = DateAndTime.DateSerial(lYear, 6, 30)
                    Case Is < 10
                        vomDatum = DateAndTime.DateSerial(lYear, 7, 1)
                        BisDatum = DateAndTime.DateSerial(lYear, 9, 30)
                    Case Else
                        vomDatum = DateAndTime.DateSerial(lYear, 10, 1)
                        BisDatum = DateAndTime.DateSerial(lYear, 12, 31)
                End Select

            Case ZvTypes.HfZyklusType.monatlich
                vomDatum = DateAndTime.DateSerial(lYear, lMonth, 1)
                ' For December, DateSerial carries month 13 over into January of the next year, so
                ' subtracting one day still gives 31 December.
                BisDatum = DateAndTime.DateSerial(lYear, lMonth + 1, 1).AddDays(-1)

            Case ZvTypes.HfZyklusType.wöchentlich
                ' With Monday as the first day, Weekday returns 1 for Monday through 7 for Sunday.
                ' Moving back w-1 days reaches that week's Monday, and BisDatum becomes the
                ' following Sunday.
                Dim w = DateAndTime.Weekday(vomDatum, FirstDayOfWeek.Monday)
                vomDatum = DateAndTime.DateAdd(DateInterval.Day, 1 - w, vomDatum)
                BisDatum = DateAndTime.DateAdd(DateInterval.Day, 6, vomDatum)
        End Select
    End Sub

    ''' <summary>
    ''' Returns the text unchanged when there is no cycle, when the trimmed text is shorter than 4
    ''' characters, when the FOKO_DontRewriteTxt parameter is set, or when the parsed text has no
    ''' catalogue number of at least 1.
    ''' </summary>
    Private Function AktualisiereForderungsbezeichnung(ByVal forderungsbezeichnung As String,
                                                       ByVal fälligkeitsdatum As Date,
                                                       ByVal zyklus As ZvTypes.HfZyklusType) As String

        If zyklus = ZvTypes.HfZyklusType.keiner Then
            Return forderungsbezeichnung
        End If

        ' Bei einem zu kurzen Text aufgeben.
        If forderungsbezeichnung.Trim.Length < 4 Then
            Return forderungsbezeichnung
        End If

        If Parameter.IsSet(ParameterTypes.FOKO_DontRewriteTxt, CompareMethod.Text) Then
            Return forderungsbezeichnung
        End If

        Dim fbz = ClsForderungsbezeichnung.TrenneForderungsbezeichnungFürMb(forderungsbezeichnung)

        ' Ohne Katalognummer bleibt der Text unverändert
        If Not fbz.Katalognummer.HasValue OrElse fbz.Katalognummer.Value < 1 Then
            Return forderungsbezeichnung
        End If

        ' Start- und Enddatum aktualisieren
        Dim bisDatum As Date?
        ' fälligkeitsdatum is passed ByRef here, so this call overwrites the local copy with the
        ' aligned period start, which the next line then stores as VonDatum.
        GetForderungsZeitraum(fälligkeitsdatum, bisDatum, zyklus)
        fbz.VonDatum = fälligkeitsdatum
        fbz.BisDatum = bisDatum

        Return fbz.ToString()
    End Function


    ''' <summary>
    ''' Books every recurring entry that has fallen due up to today or up to the booking date,
    ''' depending on bisHeute. It advances each entry's LfdHfSollstellung and sets Betrag to 0 on
    ''' entries that have ended. aktuelleHf is left with the LfdHfNummer of the last entry examined,
    ''' including entries that were skipped.
    ''' </summary>
    Private Sub AktualisiereZyklischeHauptforderung(
            ByVal modus As ZvTypes.FokoStatusEnum,
            ByVal buchung As ClsFokoBuchung,
            ByVal zyklischeHf As ColFokoHfSatz,
            ByVal bisHeute As Boolean,
            ByRef aktuelleHf As Integer,
            ByVal filter As Integer,
            ByVal fokoView As ViewModel.FokoVm,
            ByVal nextDate As GetNextDate,
            ByVal cmpDate As CompareDate)

        ' Bei Haupforderungen wird das Zinsdatum der Buchung auf
        ' das Sollstellungsdatum umgehauen, obwohl das eigentlich nicht
        ' schlüssig aber Vergleichbar ist.

        '--- Vor feststellen bis wohin gebucht werden soll
        Dim bisDatum As Date?
        If bisHeute Then
            bisDatum = DateAndTime.Today
        Else
            bisDatum = buchung.Buchungsdatum
        End If

        If Not bisDatum.HasValue Then
            ' Die 'Wiederkehrenden Forderungen' sollen nur bis zum aktuellen
            ' Datum gebucht werden. Da die Wiederkehrende Forderung auch in der
            ' Zukunft Sollstellungsdaten hat wird darüber iteriert.
            Exit Sub
        End If

        '--- Herausfinden wann die letzte Sollstellung erfolgte
        Dim dateDiffValue = 0L
        Dim tmpSollDatum As Date
        Dim tmpEndeDatum As Date
        Dim dateDiffInterval As DateInterval

        ' With no recurring entries there is nothing to book.
        Dim sollCount As Integer = zyklischeHf.Count
        If sollCount < 1 Then Exit Sub

        ' Every entry is treated as having the cycle of the first entry.
        Dim interval As ZvTypes.HfZyklusType = GetHfZyklus(zyklischeHf(0))
        Dim cWeekdayRequested = 0
        Dim cWeekdayNoneRequested = 0
        ' Counts the entries that ask for a specific weekday (Werktag not 0) and those that do
        ' not. Daily and weekly cycles always count as "none" because the model has no weekday for
        ' them.
        For Each sollstellung In zyklischeHf
            Select Case interval
                Case ZvTypes.HfZyklusType.täglich, ZvTypes.HfZyklusType.wöchentlich
                    cWeekdayNoneRequested += 1 'Fehlt im Modell.
                Case Else
                    If sollstellung.Werktag = 0 Then
                        cWeekdayNoneRequested += 1
                    Else
                        cWeekdayRequested += 1
                    End If
            End Select
        Next

        ' Only a mix of both kinds makes the list get re-sorted by next date at the start of each
        ' pass.
        Dim hasDifferentWeekdaySettings As Boolean = cWeekdayRequested > 0 AndAlso cWeekdayNoneRequested > 0

        For Each s In zyklischeHf
            ' Amounts below half a cent count as zero, so rounding leftovers never create a
            ' booking.
            If s.Betrag > 0.004999999999999 Then

                '--- Aktuells Ende der Sollstellung ggf. Enddatum übertragen (ist hier aber bisher immer Nothing)
                tmpEndeDatum = If(s.EndDatum, MaxHfDate)

                ' LfdHfSollstellung is the number of bookings already made. A negative value is
                ' treated as 0.
                Dim sollCntr = s.LfdHfSollstellung
                If sollCntr < 0 Then sollCntr = 0

                Select Case interval
                    Case ZvTypes.HfZyklusType.jährlich
                        tmpSollDatum = s.Datum.Value.AddYears(sollCntr)
                    Case ZvTypes.HfZyklusType.halbjährlich
                        tmpSollDatum = s.Datum.Value.AddMonths(6 * sollCntr)
                    Case ZvTypes.HfZyklusType.vierteljährlich
                        tmpSollDatum = s.Datum.Value.AddMonths(3 * sollCntr)
                    Case ZvTypes.HfZyklusType.monatlich
                        tmpSollDatum = s.Datum.Value.AddMonths(sollCntr)
                    Case ZvTypes.HfZyklusType.wöchentlich
                        tmpSollDatum = s.Datum.Value.AddDays(7 * sollCntr)
                    Case ZvTypes.HfZyklusType.täglich
                        tmpSollDatum = s.Datum.Value.AddDays(sollCntr)
                End Select

                ' For monthly and longer cycles, the computed date snaps back to the last day of
                ' the previous month. For example, a monthly entry dated 2023-03-15 with counter 2
                ' gives 2023-05-15, which becomes 2023-04-30.
                If interval <> ZvTypes.HfZyklusType.täglich AndAlso
                    interval <> ZvTypes.HfZyklusType.wöchentlich Then
                    tmpSollDatum = New Date(tmpSollDatum.Year, tmpSollDatum.Month, 1).AddDays(-1)
                End If

                ' The search stops at the first entry whose due date is not after bisDatum. That
                ' leaves tmpSollDatum at that date, which each pass then uses as its cutoff. When
                ' no entry qualifies, dateDiffValue stays negative and no booking loop runs.
                If cmpDate(tmpSollDatum, tmpEndeDatum) > 0 Then
                    dateDiffValue = bisDatum.Value.Subtract(tmpSollDatum).Days
                    If dateDiffValue >= 0 Then
                        'Sollstellung liegt vor oder ist gleich bisDatum => Hauptforderung buchen
                        Exit For
                    End If
                Else
                    ' Sollstellung ist beendet => Nächste Hauptforderung
                    dateDiffValue = -1
                    ' sollCount tracks how many entries can still produce bookings. The outer loop
                    ' ends once it reaches 0.
                    sollCount -= 1
                    s.Betrag = 0
                End If
            Else
                ' Keine Sollstellung (Betrag = 0)
                dateDiffValue = -1  ' Wenn alle zyklischen Forderungen (rückwirkend) ohne Betrag sind, werden nicht Sollgestellt
            End If
        Next

        '--- Hauptforderungen buchen bis die Neuberechnungsfunktion stoppt
        Do While dateDiffValue >= 0

            ' Re-sorting only matters when the entries mix weekday and non-weekday due dates.
            If hasDifferentWeekdaySettings = True Then
                zyklischeHf.SortByNextDate(interval)
            End If

            '--- Die Liste durchlaufen und gebuchte Haupforderungen aussortieren
            For i As Integer = 0 To zyklischeHf.Count - 1

                ' r is the stored entry itself, so the counter and Betrag changes below persist in
                ' the collection for later passes and calls.
                Dim r = zyklischeHf(i)

                '--- Merker welche Haupforderung an der Reihe ist
                aktuelleHf = r.LfdHfNummer

                ' '--Wurde die Hauptforderung schon gebucht?
                If r.Betrag <= 0.004999999999999 Then Continue For

                ' aktuelles Ende Hauptforderung
                Dim tmpFutureSollDate As Date = nextDate(DateUtils.GetFullYear(r.Datum.Value), r.Werktag, r.LfdHfSollstellung, DateUtils.GetNextDateEnum.AktuellerMonat, dateDiffInterval)
                ' This uses one day less than the default end date of the first search.
                tmpEndeDatum = If(r.EndDatum, MaxHfDate.AddDays(-1))

                'Ist die Hauptforderung nicht mehr gültig?
                If DateAndTime.DateDiff(dateDiffInterval, tmpFutureSollDate, tmpEndeDatum) < 0 Then
                    ' The entry's validity has ended, so it is removed from further passes by
                    ' zeroing its amount.
                    sollCount -= 1
                    r.Betrag = 0
                    Continue For
                End If

                'Ist kein Sollstellungsziel überschritten?
                'Gegencheck #1 mit NextDate
                If DateAndTime.DateDiff(DateInterval.Day, tmpFutureSollDate, tmpSollDatum) < 0 Then
                    ' The entry's next due date lies after this pass's cutoff, so it waits for a
                    ' later pass.
                    Continue For
                End If
                'Gegencheck #2 mit NextDate
                If cmpDate(tmpFutureSollDate, tmpEndeDatum) < 0 Then
                    Continue For
                End If

                ' Builds a calculation-only booking at the entry's next due date. DmBetrag is 0
                ' for euro bookings; otherwise it is converted from the amount through _raMain.
                Dim bg As New ClsFokoBuchung With {
                    .Betrag = r.Betrag,
                    .DmBetrag = If(r.EuroBuchung, 0.0R, _raMain.RAdDM_aus_Euro(r.Betrag)),
                    .EuroBuchung = r.EuroBuchung,
                    .Buchungsart = ZvTypes.BuchungsartEnum.Hauptforderung,
                    .Buchungsdatum = tmpFutureSollDate,
                    .Enddatum = Nothing,
                    .Forderungsbezeichnung = AktualisiereForderungsbezeichnung(r.TextZwischenZeileFuerMb, tmpFutureSollDate, interval),  ' HF beinhaltet schon die Katalognummer etc..
                    .HfNummer = aktuelleHf,
                    .IsBestritten = r.IsBestritten,
                    .LaufendeNummer = r.LfdBuchungsnummer,
                    .Mindestzins = r.Mindestzins,
                    .Maximalzins = r.Maximalzins,
                    .Rechnungsnummer = Nothing,
                    .SchuldnerZuordnung = r.SchuldnerZuordnung,
                    .Status = ZvTypes.BuchungsstatusEnum.StatusNurBerechnung,
                    .Storniert = False,
                    .Zinsart = r.Zinsart,
                    .Zinssatz = r.Zinssatz
                }

                If r.Zinsdatum.HasValue Then
                    ' The gap between the entry's original date and its interest date is carried
                    ' over to each new booking. For example, a 14-day gap with a due date of
                    ' 2023-04-30 gives an interest date of 2023-05-14. A gap of zero or less uses
                    ' the due date itself.
                    Dim zinsTage As Long = DateDiff(Microsoft.VisualBasic.DateInterval.Day, r.Datum.Value, r.Zinsdatum.Value)
                    bg.Zinsbeginn = Zinsbeginn.ZinsenbeginnBesonderesDatum
                    bg.Zinsdatum = If(zinsTage > 0, tmpFutureSollDate.AddDays(zinsTage), tmpFutureSollDate)
                Else
                    bg.Zinsdatum = Nothing
                End If

                '#6483 - Hauptforderung soll dmBeträge 1:1 übernehmen
                '=======================================================================================
                If r.LfdHfSollstellung <> 0 AndAlso r.FokoBuchungstext.Contains("Hauptford") Then
                    ' From the second booking on, a stored text containing "Hauptford" is replaced
                    ' by the cycle name plus the interest description. Other texts are kept as
                    ' they are, or replaced by the cycle name plus " Schuld" when empty.
                    bg.Buchungstext = GetHfZyklusAsText(interval) & " Hauptforderung " & ZvUtils.VerzinsungToString(r)
                Else
                    bg.Buchungstext = If(Len(r.FokoBuchungstext.Trim) > 0, r.FokoBuchungstext.Trim, GetHfZyklusAsText(interval) & " Schuld")
                End If

                ' Prüfen, ob für Zeile der Text aus der Hauptforderung als ganze Zeile ausgewertet werden soll.
                If _dmBeträgeAusweisenInternal AndAlso Not r.EuroBuchung AndAlso Len(r.FokoBuchungstext.Trim) > 0 Then
                    ' When DM amounts are being shown, a non-euro entry with its own text always
                    ' uses that text as the whole line.
                    bg.Buchungstext = r.FokoBuchungstext.Trim
                End If

                ' The counter is advanced before the booking is processed, so the entry's next due
                ' date moves on by one cycle.
                r.LfdHfSollstellung = r.LfdHfSollstellung + 1

                AktualisiereLaufendeForderungen(modus, bg, fokoView, filter)

                ' Takes a snapshot of the interest totals before recalculation. The difference
                ' afterwards is the interest added by this one booking.
                Dim hfKostenzinsen As Double = _recalcState.HfZinsen + _recalcState.Kostenzinsen
                RecalcBuchung(bg, fokoView)

                '#7198 - Sollstellungswiederholung während Zinsberechnung löscht offene Forderung für folgende Monate
                '==============================================================================================
                If fokoView IsNot Nothing Then
                    ' View rows are written only when a view model was supplied.
                    If r.Betrag <> 0 Then
                        If _SollstellungMonatlich = True Then
                            UpdateBuchungszeile(modus, bg, fokoView)
                        End If
                    ElseIf Not _ZinsberechnungZeilenweiseAusweisen AndAlso r.Zinssatz > 0R Then

                        ' Berechnete Zinsen werden in eine Zeile geschrieben.
                        bg.Buchungsart = ZvTypes.BuchungsartEnum.VirtuelleZinsberechnung
                        bg.Storniert = False
                        _recalcState.Datum = tmpFutureSollDate
                        ' Only interest accrued by this booking is shown. The row is written only
                        ' if that amount is positive and _zinsenBisDatum is not set.
                        _recalcState.Betrag = _recalcState.HfZinsen + _recalcState.Kostenzinsen - hfKostenzinsen
                        If _recalcState.Betrag > 0R AndAlso Not _zinsenBisDatum Then
                            _recalcState.Text = "Zinsen ab " & _vorgängerbuchung.Buchungsdatum.Value.ToString("dd.MM.yyyy")
                            UpdateBuchungszeile(modus, bg, fokoView)
                        End If

                    End If

                    ' Zinszeilen nur, wenn gesetzt.
                    If _ZinsberechnungZeilenweiseAusweisen Then
                        UpdateZinszeilen(fokoView)
                    End If

                End If

                ' Zinsen mit unterschiedlichem Zinsen-Bis-Datum in einer Ansicht unterdrückern und Zinzeilen als Info ausweisen.
                _vorgängerbuchung = CType(bg.Clone, ClsFokoBuchung)
            Next

            '--- Gibt es noch eine Sollstellung?
            If sollCount <= 0 Then Exit Do

            ' Moves the pass cutoff on to the next month's due date and measures how far it now
            ' lies beyond bisDatum.
            tmpSollDatum = nextDate(tmpSollDatum, 0, 1, DateUtils.GetNextDateEnum.Folgemonat, dateDiffInterval)
            dateDiffValue = bisDatum.Value.Subtract(tmpSollDatum).Days

            'Gegencheck für noch nicht gebuchte Sollstellungen im bisDatum-Monat
            If dateDiffValue < 0 AndAlso DateAndTime.DateDiff(dateDiffInterval, tmpSollDatum, bisDatum.Value) = 0 Then
                ' If the new cutoff has passed bisDatum but lies in the same unit of
                ' dateDiffInterval, it is pulled back to bisDatum. That allows one more pass, so
                ' dues within bisDatum's month are still booked.
                tmpSollDatum = bisDatum.Value
                dateDiffValue = 0
            End If
            If dateDiffValue < 0 Then
                Select Case interval
                    Case ZvTypes.HfZyklusType.monatlich, ZvTypes.HfZyklusType.wöchentlich, ZvTypes.HfZyklusType.täglich
                        'dieser Block nur zur robusten Fallback-Reparatur (auch wenn Gegencheck oben nicht getroffen wird). Optimierung möglich.
                        If DateAndTime.DateDiff(dateDiffInterval, tmpSollDatum, bisDatum.Value) = 0 Then
                            tmpSollDatum = bisDatum.Value
                            dateDiffValue = 0
                        End If

                    Case Else
                        ' x is the cycle length in months for quarterly, half-yearly and yearly
                        ' cycles.
                        Dim x As Integer
                        Select Case interval
                            Case ZvTypes.HfZyklusType.vierteljährlich : x = 3
                            Case ZvTypes.HfZyklusType.halbjährlich : x = 6
                            Case ZvTypes.HfZyklusType.jährlich : x = 12
                        End Select
                        ' Gleichen Monat mit veschiedenen Tagen
                        If Abs(DateAndTime.DateDiff(DateInterval.Month, tmpSollDatum, bisDatum.Value)) < x Then
                            ' A cutoff less than one cycle length away from bisDatum is clamped to
                            ' bisDatum. For example, with a quarterly cycle, a cutoff of
                            ' 2024-04-30 and bisDatum of 2024-03-10 are one month apart, so the
                            ' loop continues with bisDatum as the cutoff.
                            tmpSollDatum = bisDatum.Value
                            dateDiffValue = 0
                        End If
                End Select
            End If

        Loop

    End Sub


#End Region


End Class
End Namespace
