' Recomputes a claims account by replaying its bookings in list order up to an optional cut-off
' date. Principal, cost and interest totals build up in a fresh FokoRecalcState, and each step can
' optionally be rendered into a FokoVm view model. For each booking, the recurring principal
' claims are first brought up to that booking by AktualisiereLaufendeForderungen. That method fans
' out to one wrapper per cycle, and each wrapper clears its own bit from a filter mask before
' handing its list, cursor and date delegates to AktualisiereZyklischeHauptforderung. After the
' loop, a virtual booking dated at the cut-off measures the interest accrued since the last real
' booking, the per-day interest totals and the last booking text are built, and interest is
' computed to an end date, with separate rules for notice modes. Small helpers map a Zinsart
' letter to a cycle and back, and format a daily interest amount with the currency.
Imports selvolio.math
Imports selvolio.math.financial
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Extensions
Imports selvolio.zv.Core.ZvTypes
Imports selvolio.zv.Foko.UI
Imports Selvolio.ZV.Settings
Imports Selvolio.ZV.Settings.Mahnverfahren

Namespace Foko
    Partial Public Class Forderungskonto
        Implements ICloneable

        'Sammelhauptforderungen

        Public Function Recalc(ByVal modus As FokoStatusEnum, ByVal maxDatum As Date?, ByRef errorText As String,
                    Optional ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm = Nothing) As Boolean
            ' Pads the per-debtor cost list so it holds at least one entry more than there are
            ' debtors. For example, with 2 debtors it is grown to 3 entries. Existing entries are
            ' kept and the list is never shrunk.
            Dim anzahlSchuldner = Stammdaten.Schuldner.Count
            While Stammdaten.EinzelkostenSchuldner.Count < anzahlSchuldner + 1
                Stammdaten.EinzelkostenSchuldner.Add(New ClsFokoEinzelkostenSchuldner)
            End While

            ' Read again on every run, so a changed parameter takes effect on the next Recalc.
            _ZinsenNichtRunden = Parameter.IsSet(31, CompareMethod.Text)

            Dim logger As log4net.ILog = LibFactory.GetLogger()
            logger.Debug(String.Format("Recalc({0})..", ZvAktennummer))
            ' Resets the per-run outputs, so repeated calls do not accumulate rubrum strings or
            ' payment totals.
            errorText = String.Empty
            _forderungsStringsFuerRubrum.Clear()
            _zahlungsStringsFuerRubrum.Clear()
            _zahlung = 0

            ' The cut-off date is normalised through GetFullYear before it becomes the calculation
            ' date used by the rest of the run.
            If maxDatum IsNot Nothing Then
                maxDatum = maxDatum.Value.GetFullYear
            End If

            _berechnungsdatum = maxDatum
            _letztesBuchungsdatum = ZvConsts.MinBuchungsdatum
            _dmBeträgeAusweisenInternal = True

            Dim lastdatepos = 0

            ' A view model is filled only when one is passed. Without it, Recalc only updates the
            ' account's totals, and every later view step is skipped.
            If fokoView IsNot Nothing Then
                _formatter = CreateFormatter(False)
                Dim databinddate = If(maxDatum, Date.Today)
                fokoView.Clear()
                fokoView.Init(_formatter, Me, databinddate)
            End If

            ' A new state object per run. The daily cursor starts at -1, while the other cycle
            ' cursors keep whatever FokoRecalcState sets them to.
            _recalcState = New FokoRecalcState(_ZvSettings) With {
                .AktuelleHfTäglich = -1
            }
            Clear()


            Dim returnValue = True
            Dim lastBuchung As ClsFokoBuchung = Nothing

            ' lastBuchung is assigned before the cut-off check, so when the loop stops early it
            ' holds the first booking past the cut-off, not the last one processed. It is never
            ' Nothing once the list has at least one entry.
            For index = 0 To _buchungen.Count - 1
                Dim buchung = _buchungen(index)
                lastBuchung = buchung

                ' lastdatepos is the number of days the booking lies after the cut-off. Text lines
                ' and memo items get 0, so they never stop the loop. A dated booking gets booking
                ' date minus cut-off: with the cut-off on the 31st, a booking on the 2nd of the
                ' next month gives a positive value and ends the loop, while one on the 31st gives
                ' 0 and is processed. An undated booking keeps 1 and ends the loop if it has a
                ' Zinsdatum, and gets 0 if it has none.
                If maxDatum IsNot Nothing Then
                    Select Case buchung.Buchungsart
                        Case BuchungsartEnum.Textzeile, BuchungsartEnum.MerkpostenVertrag, BuchungsartEnum.MerkpostenGeschäftsgebühr, BuchungsartEnum.MerkpostenKfUmlage, BuchungsartEnum.MerkpostenMehrvertrag, BuchungsartEnum.MerkpostenSonstigeKosten
                            lastdatepos = 0
                        Case Else
                            lastdatepos = 1

                            If buchung.Buchungsdatum IsNot Nothing Then
                                Dim timespan As TimeSpan = (buchung.Buchungsdatum.Value - maxDatum.Value)
                                lastdatepos = timespan.Days
                            Else
                                If buchung.Zinsdatum Is Nothing Then
                                    lastdatepos = 0
                                End If
                            End If
                    End Select
                Else
                    lastdatepos = 0
                End If


                ' Exit For rather than Continue For, so every booking after the first one past the
                ' cut-off is skipped as well.
                If lastdatepos > 0 Then
                    ' ignore bookings after max date
                    Exit For
                End If

                Select Case buchung.Buchungsart
                    ' A text line is held back as pending instead of being written at once. It is
                    ' flushed only when the next booking of any kind arrives or after the loop,
                    ' and a new text line first flushes the previous pending one.
                    Case BuchungsartEnum.Textzeile
                        If _recalcState.IsTextzwischenzeile Then
                            AddTextzeile(fokoView, _recalcState.TextZwischenzeile)
                        End If
                        _recalcState.IsTextzwischenzeile = True
                        _recalcState.TextZwischenzeile = buchung
                        _recalcState.LfdNummer += 1
                        Continue For
                    ' Memo items flush and clear a pending text line but take no part in the
                    ' calculation, the view rows or the predecessor booking.
                    Case BuchungsartEnum.MerkpostenVertrag, BuchungsartEnum.MerkpostenGeschäftsgebühr, BuchungsartEnum.MerkpostenKfUmlage, BuchungsartEnum.MerkpostenMehrvertrag, BuchungsartEnum.MerkpostenSonstigeKosten
                        If _recalcState.IsTextzwischenzeile Then
                            AddTextzeile(fokoView, _recalcState.TextZwischenzeile)
                        End If
                        _recalcState.IsTextzwischenzeile = False
                        Continue For
                    Case Else
                        If _recalcState.IsTextzwischenzeile Then
                            AddTextzeile(fokoView, _recalcState.TextZwischenzeile)
                        End If

                        _recalcState.IsTextzwischenzeile = False

                        ' Brings every recurring principal cycle up to this booking before the
                        ' booking itself is applied. Filter 0 selects all cycles.
                        AktualisiereLaufendeForderungen(modus, buchung, fokoView, 0)

                        ' For non-cancelled bookings shown in a view, interest may be rendered up
                        ' to the booking date before the booking is applied. For general payments
                        ' this happens when that setting or the alternative layout is on, and for
                        ' the trigger booking types only with the setting.
                        If Not buchung.Storniert AndAlso fokoView IsNot Nothing Then
                            If buchung.Buchungsart = BuchungsartEnum.ZahlungAllgemein Then
                                If _ZinsberechnungVorGutschrift OrElse AlternativeDarstellung Then
                                    BerechneZinsenBisBuchung(modus, buchung, fokoView)
                                End If
                                If AlternativeDarstellung AndAlso buchung.Zahlungsverteilung <> Zahlungsverteilung.VVPauschalvertretung Then
                                    AddInfoVorZahlung(fokoView)
                                End If
                            ElseIf _ZinsberechnungVorGutschrift AndAlso (Zinsberechnungstrigger.Contains(buchung.Buchungsart)) Then
                                BerechneZinsenBisBuchung(modus, buchung, fokoView)
                            End If
                        End If

                        ' The recurring-claim flag is true only for non-cancelled bookings.
                        ' RecalcBuchung runs right after and can read it from the shared state.
                        _recalcState.IsGebuchteZyklischeForderung = buchung.Storniert = False AndAlso buchung.IsZyklischeForderung
                        RecalcBuchung(buchung, fokoView)

                        ' A general payment in the alternative layout (except the VV flat-rate
                        ' distribution) gets a trailing info row instead of the normal booking
                        ' row. Reductions of repaid cost interest get no booking row at all.
                        If fokoView IsNot Nothing Then
                            If buchung.Buchungsart = BuchungsartEnum.ZahlungAllgemein AndAlso buchung.Zahlungsverteilung <> Zahlungsverteilung.VVPauschalvertretung AndAlso AlternativeDarstellung Then
                                AddInfoNachZahlung(fokoView, buchung)
                            ElseIf buchung.Buchungsart <> BuchungsartEnum.ReduzierungGetilgteKostenzinsen Then
                                UpdateBuchungszeile(modus, buchung, fokoView)
                            End If
                            If _ZahlungsverrechnungZeilenweiseAusweisen AndAlso buchung.Buchungsart = BuchungsartEnum.ZahlungAllgemein Then
                                UpdateZahlungszeilen(fokoView)
                            End If
                            If _ZinsberechnungZeilenweiseAusweisen Then UpdateZinszeilen(fokoView)
                        End If

                        ' The predecessor is a clone, so later edits to it do not touch the
                        ' booking in the list. MerkpostenEvGebühr is the one memo type kept here,
                        ' since it is not among the memo types filtered out above.
                        If Not buchung.Buchungsart.IsMerkposten OrElse buchung.Buchungsart = BuchungsartEnum.MerkpostenEvGebühr Then
                            _vorgängerbuchung = DirectCast(buchung.Clone, ClsFokoBuchung)
                        End If

                        If buchung.Buchungsdatum IsNot Nothing AndAlso buchung.Storniert = False Then
                            ' When a payment arrives while principal is outstanding and no
                            ' principal interest has accrued yet, the interest start date moves to
                            ' that payment date.
                            If buchung.Buchungsart = BuchungsartEnum.ZahlungAllgemein AndAlso _summe.SummeHauptforderungAnfangswert > 0 AndAlso _recalcState.HfZinsen = 0 AndAlso _recalcState.Hauptforderung > 0 Then
                                ZinsdatumVon = buchung.Buchungsdatum
                            End If

                            ' The last booking date only moves forward: an earlier-dated booking
                            ' later in the list leaves it unchanged.
                            Dim ts = buchung.Buchungsdatum.Value.Subtract(_letztesBuchungsdatum)

                            if ts.Days > 0 then
                                _letztesBuchungsdatum = buchung.Buchungsdatum.Value
                            end If
                        End If

                        _recalcState.IsTextzwischenzeile = False
                End Select
            Next index

            ' Flushes a text line that was still pending when the loop ended, including one that
            ' came just before the cut-off stop.
            If _recalcState.IsTextzwischenzeile Then
                AddTextzeile(fokoView, _recalcState.TextZwischenzeile)
            End If

            _recalcState.IsTextzwischenzeile = False

            ' Without a cut-off, the end date is taken from DateUtils.MaxByDate applied to today
            ' and to the state date or, if that is empty, the last booking date. From here on
            ' maxDatum has a value.
            If maxDatum Is Nothing Then
                maxDatum = DateUtils.MaxByDate(Today, If(_recalcState.Datum, _letztesBuchungsdatum).Date)
            End If

            ' All end-of-run calculations need at least one booking, since they clone and read
            ' lastBuchung.
            If _buchungen.Count > 0 Then
                Dim vb = DirectCast(lastBuchung.Clone, ClsFokoBuchung)
                Dim tageszinsen As Double
                ' A calculation-only copy of the last booking, dated at the end date, advances the
                ' recurring claims to that date. Interest accrued by this step is the difference
                ' of the interest sums before and after. For example, 120.00 before and 120.37
                ' after gives 0.37. Amounts below 0.005, or any amount when the monthly debit
                ' setting is on, are treated as 0.
                If GetAnzahlLaufendeForderungen() > 0 Then

                    tageszinsen = _recalcState.Kostenzinsen + _recalcState.HfZinsen
                    _zinsenBisDatum = True
                    vb.Buchungsdatum = maxDatum.Value
                    vb.Buchungsart = BuchungsartEnum.VirtuelleZinsberechnung
                    vb.Status = BuchungsstatusEnum.StatusNurBerechnung

                    AktualisiereLaufendeForderungen(modus, vb, fokoView, 0)

                    tageszinsen = _recalcState.Kostenzinsen + _recalcState.HfZinsen - tageszinsen
                    If tageszinsen <= 0.004999999999999 OrElse _SollstellungMonatlich Then
                        tageszinsen = 0
                    End If
                End If

                Dim tageszinsdatum = If(maxDatum, Date.Today)

                ' Principal entries are sorted, using the last booking, before the daily totals
                ' are taken, but only when there is more than one entry.
                If _hfSätze.Count > 1 Then
                    _hfSätze.Sort(lastBuchung)
                End If

                ' Per-day interest over principal entries and dynamic interest claims, and
                ' separately over costs, each rounded commercially to two decimals at the end
                ' date.
                _summe.SummeHauptforderungszinsenProTag = _runder.Runde(RecalcTageszinsen(_hfSätze, tageszinsdatum) + RecalcTageszinsen(_dynamischeZinsforderungen, tageszinsdatum), 2, Financial.TRundungsmethode.kfm)
                _summe.SummeKostenzinsenProTag = _runder.Runde(RecalcTageszinsen(_kosten, tageszinsdatum), 2, Financial.TRundungsmethode.kfm)

                ' The date still at its minimum means no dated, non-cancelled booking was applied,
                ' so today is used instead.
                If _letztesBuchungsdatum = ZvConsts.MinBuchungsdatum Then
                    _letztesBuchungsdatum = Today
                Else
                    If maxDatum IsNot Nothing Then
                        ' Walks backwards to find the latest dated booking on or before the end
                        ' date, skipping text lines and the listed memo types. It then builds the
                        ' "dd.MM.yyyy text" line from that booking.
                        For index = _buchungen.Count - 1 To 0 Step -1
                            Dim buchung = _buchungen(index)
                            Select Case buchung.Buchungsart
                                Case BuchungsartEnum.Textzeile, BuchungsartEnum.MerkpostenVertrag, BuchungsartEnum.MerkpostenGeschäftsgebühr, BuchungsartEnum.MerkpostenKfUmlage, BuchungsartEnum.MerkpostenSonstigeKosten
                                    Continue For
                                Case Else
                            End Select

                            If buchung.Buchungsdatum IsNot Nothing Then
                                Dim ts As TimeSpan = maxDatum.Value - buchung.Buchungsdatum.Value
                                If ts.Days >= 0 Then
                                    _letztesBuchungsdatum = buchung.Buchungsdatum.Value


                                    _vorgängerbuchung = DirectCast(buchung.Clone, ClsFokoBuchung)

                                    _LetzterBuchungstextOhneDatum = _vorgängerbuchung.Buchungstext?.Trim

                                    If CanShowGegenstandswert(_vorgängerbuchung) Then
                                        _LetzterBuchungstextOhneDatum += _recalcState.RenderGegenstandswert(_vorgängerbuchung)
                                    End If

                                    ' While recurring claims are still running and the state holds
                                    ' a date, the last derived event's date and text replace those
                                    ' of the booking found.
                                    If _recalcState.Datum IsNot Nothing AndAlso GetAnzahlLaufendeForderungen() > 0 Then
                                        _vorgängerbuchung.Buchungsdatum = _recalcState.Datum
                                        _letztesBuchungsdatum = _recalcState.Datum.Value
                                        _LetzterBuchungstextOhneDatum = _recalcState.Text?.Trim
                                    End If

                                    ' The "storniert:" prefix is added only if it is not already
                                    ' there, compared case-insensitively, so it is never doubled.
                                    If buchung.Storniert AndAlso Not _LetzterBuchungstextOhneDatum.StartsWith("storniert:", StringComparison.InvariantCultureIgnoreCase) Then
                                        _LetzterBuchungstextOhneDatum = String.Format("storniert: {0}", _LetzterBuchungstextOhneDatum)
                                    End If

                                    If buchung.Buchungsart = BuchungsartEnum.Hauptforderung AndAlso buchung.IsBestritten AndAlso IsBestritteneHfRelevant Then
                                        _LetzterBuchungstextOhneDatum = String.Format("{0}, bestrittene Forderung", _LetzterBuchungstextOhneDatum)
                                    End If

                                    _LetzterBuchungstext = String.Format("{0:dd.MM.yyyy} {1}", _letztesBuchungsdatum, _LetzterBuchungstextOhneDatum?.Trim)
                                    Exit For
                                End If
                            End If
                        Next index
                    End If
                End If

                ' Interest end dates and final interest are worked out in every mode except
                ' booking mode, which keeps only the totals from the replay.
                If modus <> FokoStatusEnum.FokoBuchen Then
                    'NACH Rücknahme_RVG_Reform_ab_112020
                    _summe.MbGebührNachRvg = True

                    If maxDatum IsNot Nothing Then
                        ZinsdatumBis = maxDatum
                    Else
                        If Not lastBuchung.IsMerkposten AndAlso lastBuchung.Buchungsdatum IsNot Nothing AndAlso lastBuchung.Buchungsdatum.Value.Date >= _letztesBuchungsdatum.Date Then
                            ZinsdatumBis = lastBuchung.Buchungsdatum
                        Else
                            ZinsdatumBis = _letztesBuchungsdatum
                        End If
                    End If

                    ' In notice modes without an interest start date, the start becomes the
                    ' earliest Zinsdatum of the principal entries, or their Datum where Zinsdatum
                    ' is empty. The search starts from today, so later dates are ignored, and if
                    ' none is earlier the start is today.
                    If modus.IsBescheid Then
                        If ZinsdatumVon Is Nothing AndAlso _hfSätze.Count > 0 Then
                            Dim min = Today
                            For Each hf In _hfSätze
                                If hf.Zinsdatum Is Nothing Then
                                    If hf.Datum IsNot Nothing AndAlso hf.Datum.Value < min Then
                                        min = hf.Datum.Value
                                    End If
                                Else
                                    If hf.Zinsdatum.Value < min Then
                                        min = hf.Zinsdatum.Value
                                    End If
                                End If
                            Next

                            ZinsdatumVon = min
                        End If

                        ' Interest must run to the end date when a payment has been booked and it
                        ' covered at least 0.005 of principal or of principal interest. The
                        ' setting that ignores the last repayment day forces this on; otherwise a
                        ' booked rate change does.
                        Dim berechneZinsenBis As Boolean = _recalcState.IsZahlungGebucht AndAlso (_summe.SummeHauptforderungenGezahlt > 0.004999999999999 OrElse _summe.SummeHauptforderungszinsenGezahlt > 0.004999999999999)

                        Dim hasZinsrueckstandParameter = _MahnverfahrenSettings.Values.ZinsrueckstandAusweisen IsNot Nothing

                        Dim ignoresLetzterTagTilgung As Boolean =
                            hasZinsrueckstandParameter AndAlso
                            _MahnverfahrenSettings.Values.ZinsrueckstandAusweisen.Value = Core.Berechnungszeitpunkt.IgnoriereLetzterTagTilgung

                        If hasZinsrueckstandParameter AndAlso ignoresLetzterTagTilgung Then
                            berechneZinsenBis = True
                        Else
                            If _recalcState.IsZinsänderungGebucht Then
                                berechneZinsenBis = True
                            End If
                        End If

                        If berechneZinsenBis Then
                            If (maxDatum IsNot Nothing) Then
                                ' With the extra-day setting the end date itself is an interest
                                ' day; without it, interest stops the day before. For example, an
                                ' end date on the 31st gives the 30th.
                                ZinsdatumBis = If(_ZvSettings.Values.FokoZinstagZusaetzlich, maxDatum.Value, maxDatum.Value.AddDays(-1))
                            Else
                                ZinsdatumBis = If(_ZvSettings.Values.FokoZinstagZusaetzlich, Date.Today, Date.Today.AddDays(-1))
                            End If
                        Else
                            ' When interest need not run on but the arrears setting exists,
                            ' interest ends at the last booking date. Otherwise the end date set
                            ' above is kept.
                            If hasZinsrueckstandParameter Then
                                ZinsdatumBis = _letztesBuchungsdatum
                            End If
                        End If

                        ' The notice calculation passes 0 as the accrued amount, unlike the other
                        ' branch, which passes the value measured by the virtual booking.
                        BerechneZinsenBisDatum(modus, lastBuchung, fokoView, ZinsdatumBis, 0)

                        ' The notice interest total is only overwritten when the arrears setting
                        ' exists or interest ran to the end date.
                        If hasZinsrueckstandParameter OrElse berechneZinsenBis Then
                            _summe.SummeMbZinsen = _recalcState.HfZinsen
                        End If
                    Else
                        ' Outside notice modes, interest is extended from the predecessor booking
                        ' to the cut-off date. Afterwards the interest end date is set to the last
                        ' booking's date, replacing the value chosen above.
                        If maxDatum IsNot Nothing Then
                            BerechneZinsenBisDatum(modus, _vorgängerbuchung, fokoView, maxDatum, tageszinsen)
                        Else
                            BerechneZinsenBisDatum(modus, lastBuchung, fokoView, Nothing, tageszinsen)
                        End If

                        ZinsdatumBis = lastBuchung.Buchungsdatum
                    End If
                End If

                _summe.AnzahlHauptforderungen = _hfSätze.Count
            End If

            ' Runs even when there are no bookings.
            KorrigiereKostenAnfangswerte()

            If fokoView IsNot Nothing Then
                ' The asterisk note is shown only for several debtors and never in export mode.
                If _stammdaten.Schuldner.Count > 1 AndAlso modus <> FokoStatusEnum.FokoExport Then AddInfozeile(fokoView, "(Mit * gekennzeichnete Buchungen betreffen nur den jeweiligen Schuldner)")

                fokoview.FillFokoende(_formatter, Me, If(maxDatum, Date.Today), modus)
            End If

            ' The principal start amount is put first among the rubrum claim strings, but only
            ' when it is at least 0.005, so an amount that rounds to 0.00 is left out. The format
            ' uses the current culture's separators, followed by a non-breaking space and the
            ' currency.
            If Summe.SummeHauptforderungAnfangswert > 0.004999999999999 Then
                _forderungsStringsFuerRubrum.Insert(0, String.Format("{0}{1}{2}", Summe.SummeHauptforderungAnfangswert.ToString("#,###,##0.00"), ChrW(160), _stammdaten.Währung))
            End If

            If fokoView IsNot Nothing Then
                FillRubrum(fokoView, If(maxDatum, LetzteÄnderung))
            End If

            ' returnValue starts as True and no step in this method changes it. It is stored in
            ' _wasCalculated and also returned.
            _wasCalculated = returnValue
            logger.Debug(String.Format("Recalc:{0}", returnValue))
            Return returnValue

        End Function


        ''' <summary>
        ''' Bereitet die Strings für Vollstreckungsantrag Rubrum vor
        ''' </summary>
        ''' <param name="fokoView">fokoView</param>
        ''' <param name="anzeigedatum">Anzeigedatum</param>
        Public Sub FillRubrum(ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByVal anzeigedatum As date)
            ' Hands the account to the view model, which builds the rubrum strings for the given
            ' display date.
            fokoview.FillRubrum(Me, anzeigedatum)
        End Sub

        Friend Function FormatTageszins(ByVal value As Double) As String
            ' Math.Round without a mode rounds halves to even, so 0.125 becomes 0.12. The result
            ' is written with group separators and two decimals, followed by a non-breaking space
            ' and the currency.
            value = Math.Round(value, 2)
            Return String.Format("{0}{1}{2}", value.ToString("#,###,##0.00"), ChrW(160), _stammdaten.Währung)
        End Function

#Region "Allgemeine Berechnungsmethoden"

        Private Sub AktualisiereLaufendeForderungen(ByVal modus As FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm,
                    ByVal filter As Integer)

            ' Each cycle has one filter bit: 1 weekly, 2 monthly, 4 quarterly, 8 half-yearly, 16
            ' yearly, 32 daily. Filter 0 selects every cycle, and a cycle with an empty list is
            ' skipped whatever the filter. For example, filter 6 updates only the monthly and
            ' quarterly claims.
            If _hfTäglich.Count > 0 Then
                If (filter And 32) = 32 OrElse filter = 0 Then AktualisiereTäglicheHauptforderung(modus, buchung, fokoView, filter)
            End If

            If _hfWöchentlich.Count > 0 Then
                If (filter And 1) = 1 OrElse filter = 0 Then AktualisiereWöchentlicheHauptforderung(modus, buchung, fokoView, filter)
            End If

            If _hfMonatlich.Count > 0 Then
                If (filter And 2) = 2 OrElse filter = 0 Then AktualisiereMonatlicheHauptforderung(modus, buchung, fokoView, filter)
            End If

            If _hfVierteljährlich.Count > 0 Then
                If (filter And 4) = 4 OrElse filter = 0 Then AktualisiereVierteljährlicheHauptforderung(modus, buchung, fokoView, filter)
            End If

            If _hfHalbjährlich.Count > 0 Then
                If (filter And 8) = 8 OrElse filter = 0 Then AktualisiereHalbjährlicheHauptforderung(modus, buchung, fokoView, filter)
            End If

            If _hfJährlich.Count > 0 Then
                If (filter And 16) = 16 OrElse filter = 0 Then AktualisiereJährlicheHauptforderung(modus, buchung, fokoView, filter)
            End If
        End Sub
#End Region

#Region "Hauptforderungsberechnung Zinszyklen"

#Region "Sammelhauptforderungen"

        Private Sub AktualisiereTäglicheHauptforderung(ByVal modus As FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByVal filter As Integer)
            ' Filter 0 becomes 63, all six bits. The own bit, 32, is then cleared, so 63 becomes
            ' 31, and the remaining bits are passed on with the daily list, its cursor and the
            ' daily date delegates.
            If filter = 0 Then filter = 63
            If (filter And 32) = 32 Then filter = filter Xor 32

            AktualisiereZyklischeHauptforderung(
                modus,
                buchung,
                _hfTäglich,
                False,
                _recalcState.AktuelleHfTäglich,
                filter,
                fokoView,
                AddressOf DateUtils.GetNextDateDaily,
                AddressOf DateUtils.CompareDateDaily)

        End Sub

        Private Sub AktualisiereJährlicheHauptforderung(ByVal modus As FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByVal filter As Integer)
            ' Same mask handling with bit 16: 0 becomes 63 and then 47. The yearly step function
            ' is paired with the monthly date comparison.
            If filter = 0 Then filter = 63
            If (filter And 16) = 16 Then filter = filter Xor 16

            AktualisiereZyklischeHauptforderung(
                modus,
                buchung,
                _hfJährlich,
                False,
                _recalcState.AktuelleHfJährlich,
                filter,
                fokoView,
                AddressOf DateUtils.GetNextDateYearly,
                AddressOf DateUtils.CompareDateMonthly)
        End Sub

        Private Sub AktualisiereHalbjährlicheHauptforderung(ByVal modus As FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByVal filter As Integer)
            ' Same mask handling with bit 8: 0 becomes 63 and then 55. The half-yearly step
            ' function is paired with the monthly comparison.
            If filter = 0 Then filter = 63
            If (filter And 8) = 8 Then filter = filter Xor 8

            AktualisiereZyklischeHauptforderung(
                modus,
                buchung,
                _hfHalbjährlich,
                False,
                _recalcState.AktuelleHfHalbjährlich,
                filter,
                fokoView,
                AddressOf DateUtils.GetNextDateHalfYearly,
                AddressOf DateUtils.CompareDateMonthly)
        End Sub

        Private Sub AktualisiereVierteljährlicheHauptforderung(ByVal modus As FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByVal filter As Integer)
            ' Same mask handling with bit 4: 0 becomes 63 and then 59. The quarterly step function
            ' is paired with the monthly comparison.
            If filter = 0 Then filter = 63
            If (filter And 4) = 4 Then filter = filter Xor 4

            AktualisiereZyklischeHauptforderung(
                modus,
                buchung,
                _hfVierteljährlich,
                False,
                _recalcState.AktuelleHfVierteljährlich,
                filter,
                fokoView,
                AddressOf DateUtils.GetNextDateQuarter,
                AddressOf DateUtils.CompareDateMonthly)
        End Sub

        Private Sub AktualisiereMonatlicheHauptforderung(ByVal modus As FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByVal filter As Integer)
            ' Same mask handling with bit 2: 0 becomes 63 and then 61. The monthly step function
            ' and the monthly comparison are used.
            If filter = 0 Then filter = 63
            If (filter And 2) = 2 Then filter = filter Xor 2

            AktualisiereZyklischeHauptforderung(
                modus,
                buchung,
                _hfMonatlich,
                False,
                _recalcState.AktuelleHfMonatlich,
                filter,
                fokoView,
                AddressOf DateUtils.GetNextDateMonthly,
                AddressOf DateUtils.CompareDateMonthly)
        End Sub

        Private Sub AktualisiereWöchentlicheHauptforderung(ByVal modus As FokoStatusEnum, ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByVal filter As Integer)
            ' Same mask handling with bit 1: 0 becomes 63 and then 62. The weekly step function
            ' and the weekly comparison are used.
            If filter = 0 Then filter = 63
            If (filter And 1) = 1 Then filter = filter Xor 1

            AktualisiereZyklischeHauptforderung(
                modus,
                buchung,
                _hfWöchentlich,
                False,
                _recalcState.AktuelleHfWöchentlich,
                filter,
                fokoView,
                AddressOf DateUtils.GetNextDateWeekly,
                AddressOf DateUtils.CompareDateWeekly)
        End Sub

#End Region

        ''' <summary>
        ''' The letters are tested in a fixed order and the first one found wins, so a Zinsart
        ''' containing both "L" and "Z" counts as monthly. A Zinsart with none of the letters is
        ''' static.
        ''' </summary>
        Private Function GetHfZyklus(ByVal hf As ClsFokoHfSatz) As HfZyklusType
            If hf.Zinsart.Contains("L") Then
                Return HfZyklusType.monatlich
            ElseIf hf.Zinsart.Contains("W") Then
                Return HfZyklusType.wöchentlich
            ElseIf hf.Zinsart.Contains("Z") Then
                Return HfZyklusType.täglich
            ElseIf hf.Zinsart.Contains("V") Then
                Return HfZyklusType.vierteljährlich
            ElseIf hf.Zinsart.Contains("H") Then
                Return HfZyklusType.halbjährlich
            ElseIf hf.Zinsart.Contains("J") Then
                Return HfZyklusType.jährlich
            Else
                Return HfZyklusType.statisch
            End If
        End Function

        ''' <summary>
        ''' Uses the same letter order as the overload for principal entries, applied to a booking's
        ''' Zinsart.
        ''' </summary>
        Private Function GetHfZyklus(ByVal buchung As ClsFokoBuchung) As HfZyklusType
            If buchung.Zinsart.Contains("L") Then
                Return HfZyklusType.monatlich
            ElseIf buchung.Zinsart.Contains("W") Then
                Return HfZyklusType.wöchentlich
            ElseIf buchung.Zinsart.Contains("Z") Then
                Return HfZyklusType.täglich
            ElseIf buchung.Zinsart.Contains("V") Then
                Return HfZyklusType.vierteljährlich
            ElseIf buchung.Zinsart.Contains("H") Then
                Return HfZyklusType.halbjährlich
            ElseIf buchung.Zinsart.Contains("J") Then
                Return HfZyklusType.jährlich
            Else
                Return HfZyklusType.statisch
            End If
        End Function

        ''' <summary>
        ''' Reverse of the letter test. Static, or any other value, gives an empty string, which
        ''' none of the letter tests match.
        ''' </summary>
        Private Function HfZyklusToString(ByVal z As HfZyklusType) As String
            Select Case z
                Case HfZyklusType.monatlich
                    Return "L"
                Case HfZyklusType.wöchentlich
                    Return "W"
                Case HfZyklusType.täglich
                    Return "Z"
                Case HfZyklusType.vierteljährlich
                    Return "V"
                Case HfZyklusType.halbjährlich
                    Return "H"
                Case HfZyklusType.jährlich
                    Return "J"
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' Short German display label for each cycle. Anything not recurring is shown as
        ''' "einmalig".
        ''' </summary>
        Private Function GetHfZyklusAsText(ByVal z As HfZyklusType) As String
            Select Case z
                Case HfZyklusType.monatlich
                    Return "monatl."
                Case HfZyklusType.wöchentlich
                    Return "wöchentl."
                Case HfZyklusType.täglich
                    Return "tägl."
                Case HfZyklusType.vierteljährlich
                    Return "vierteljährl."
                Case HfZyklusType.halbjährlich
                    Return "halbjährl."
                Case HfZyklusType.jährlich
                    Return "jährl."
                Case Else
                    Return "einmalig"
            End Select
        End Function

#End Region

    End Class

End Namespace
