' Replays a single booking of a claim account into the running recalculation state held by the
' class: `_recalcState`, the summary record `_summe`, the offset data `_anrechnungsInfo` and the
' collections of main claims, rates, costs and dynamic interest claims. Each call first builds the
' display text, then adds the interest accrued since `_vorgängerbuchung`, and then applies the
' amount effect chosen by the booking's `Buchungsart`. All sums are cumulative, so results depend
' on bookings arriving in sequence, with `_vorgängerbuchung` pointing at the previous one.
' Cancelled bookings and bookings still being edited change only the text, the debtor, the
' interest accrual and the date.
Imports talrevik.business.stammdaten
Imports log4net
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports Selvolio.ZV.Core.ZvTypes
Imports Selvolio.ZV.Definitions
Imports talrevik.business.math.financial
Imports Selvolio.Central.Documents
Imports talrevik.business.documentmanager
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Extensions
Imports talrevik.business.documentmanager.interfaces
Imports talrevik.central.generic.output
Imports Selvolio.ZV.Sachstand

Namespace Foko

    Partial Public Class Forderungskonto
        Implements ICloneable


#Region "Privater Code"


#Region "Konstruktor(en), Init-Methoden"

#End Region

#Region "Private Properties"

#End Region

#Region "Methoden"

#Region "Code zur Initialisierung von internen OBjekten"


#End Region

#Region "Aktuelle Recalculation"

        ''' <summary>
        ''' Rückgängigmachen der alten Verbuchung
        ''' Verbuchen der neuen Buchung
        ''' </summary>
        ''' <param name="buchung"></param>
        ''' <param name="fokoView"></param>
        ''' <remarks></remarks>
        Private Sub RecalcBuchung(ByVal buchung As ClsFokoBuchung, ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm)
            ' The accrued interest amounts are kept as locals because the interest calculation
            ' cases further down reuse them as the booking amount.
            Dim hfZinsen As Double
            Dim kostenZinsen As Double
            ' Holds the cost interest rate as it was before a rate change, so that a drop to zero
            ' can be detected afterwards.
            Dim archiveZinsen As Double = 0
            ' Scratch value that is reused for several purposes: it measures how much a payment
            ' reduced interest plus principal, and it holds the remaining amount during a monthly
            ' reduction.
            Dim tmp_doub As Double
            Dim i As Integer
            ' `zahlung` is passed to `VerbucheZahlung` and `ErhöheReduziereZyklischeHf`. It is set
            ' to -1 only while a monthly reduction without a number is processed, and is reset to
            ' 0 at the end of that case.
            Dim n As Integer, zahlung As Integer

            ' Forderungstext erzeugen
            With buchung
                ' Foko-Buchungstext erzeugen 
                If Not String.IsNullOrWhiteSpace(.Buchungstext) Then
                    ' An explicit booking text always takes precedence over the generated default.
                    ' A cancelled booking gets the prefix "storniert: " in both cases.
                    If .Storniert Then
                        _recalcState.Text = "storniert: " & .Buchungstext
                    Else
                        _recalcState.Text = .Buchungstext
                    End If
                ' If the text is empty or whitespace only, `GetDefaultBuchungstext` supplies the
                ' wording, with the same cancellation prefix.
                ElseIf .Storniert Then
                    _recalcState.Text = "storniert: " + GetDefaultBuchungstext(buchung)
                Else
                    _recalcState.Text = GetDefaultBuchungstext(buchung)
                End If
                ' EURO-Beträge in DM ausweisen nur bei Forderungsliste sowie bei FOKO-Buchungen, wenn globale und Buchungsbezogene Einstellung ebenfalls DM ausweisen
                If .DmBetrag > 0.004999999999999 AndAlso _dmBeträgeAusweisenInternal Then
                    Select Case .Buchungsart
                        Case BuchungsartEnum.Gebühr,
                             BuchungsartEnum.Auslagen,
                             BuchungsartEnum.VorgerichtlicheKosten,
                             BuchungsartEnum.ZahlungAllgemein,
                             BuchungsartEnum.WeitereZinsforderung,
                             BuchungsartEnum.FestgesetzteKosten,
                             BuchungsartEnum.SonstigeKosten,
                             BuchungsartEnum.Hauptforderung,
                             BuchungsartEnum.RückstandKostenzinsen,
                             BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf,
                             BuchungsartEnum.ReduzierungGetilgteKostenzinsen,
                             BuchungsartEnum.VerzinslicheGebühr

                            ' Bookings that are not distributed get no DM suffix. When `HfNummer`
                            ' is -1 the DM amount is shown negated. `ChrW(&HA0)` is a non-breaking
                            ' space, so the amount and "DM" stay on the same line, for example "
                            ' (1.234,56 DM)".
                            If .Zahlungsverteilung <> Zahlungsverteilung.KeinerBuchung Then
                                If .HfNummer = -1 Then
                                    _recalcState.Text += String.Format(" ({0}{1}DM)", (-.DmBetrag).ToString("#,###,##0.00"),
                                                                      ChrW(&HA0))
                                Else
                                    _recalcState.Text += String.Format(" ({0}{1}DM)", (.DmBetrag).ToString("#,###,##0.00"),
                                                                      ChrW(&HA0))
                                End If
                            End If
                    End Select
                End If

                ' Ausweisungszusatz für "regestriertes Inkasso"
                If _ZvSettings.Allgemein.Allgemein.RegestriertesInkassounternehmen.Value Then
                    ' Only fee-type bookings whose basis is a dunning-letter fee get the suffix.
                    Select Case .Buchungsart
                        Case BuchungsartEnum.Gebühr,
                             BuchungsartEnum.VorgerichtlicheKosten,
                             BuchungsartEnum.VerzinslicheGebühr

                            ' The case-insensitive search for "mahnsch" keeps ", Mahnschreiben"
                            ' from being appended when the text already mentions it, for example
                            ' in a user-supplied booking text.
                            If .Berechnungsgrundlage.IsMahnschreibenGebuehr AndAlso _recalcState.Text.IndexOf("mahnsch",
                                                                                                               StringComparison.InvariantCultureIgnoreCase) < 0 Then
                                _recalcState.Text += ", Mahnschreiben"
                            End If
                    End Select
                End If

                ' The cancellation flag is copied into the state so that the display row can mark
                ' it; the amount handling below checks `buchung.Storniert` directly.
                _recalcState.Storniert = .Storniert
            End With

            ' Berechnung bis Buchungsdatum der aktuellen Buchung
            If _vorgängerbuchung IsNot Nothing Then
                ' Interest is accrued only between the previous booking and this one, so the very
                ' first booking accrues nothing. The line-by-line interest display is requested
                ' only when a view exists to receive the rows.
                hfZinsen = BerechneHfZinsbetrag(fokoView, _vorgängerbuchung, buchung,
                                                _ZinsberechnungZeilenweiseAusweisen AndAlso fokoView IsNot Nothing)
                ' Dynamic interest claims are accumulated into the same main-claim interest total
                ' as the fixed-rate main claims.
                hfZinsen += BerechneDynamischenZinsbetrag(fokoView, _vorgängerbuchung, buchung,
                                                          _ZinsberechnungZeilenweiseAusweisen AndAlso fokoView IsNot Nothing)
                ' The argument -1 is passed for the cost interest. The accrued amount is added
                ' both to the running totals and to the initial-value totals, keeping the two in
                ' step.
                kostenZinsen = BerechneSummeKostenzinsen(fokoView, _vorgängerbuchung, buchung, -1,
                                                         _ZinsberechnungZeilenweiseAusweisen AndAlso fokoView IsNot Nothing)
                _recalcState.Kostenzinsen += kostenZinsen
                _recalcState.HfZinsen += hfZinsen
                ' Summensatz Forderungskonto
                _summe.SummeKostenzinsen += kostenZinsen
                _summe.SummeKostenzinsenAnfangswert += kostenZinsen
                _summe.SummeHauptforderungszinsen += hfZinsen
                _summe.SummeHauptforderungszinsenAnfangswert += hfZinsen
            End If

            ' The current debtor is taken over for every booking, including cancelled ones and
            ' ones still being edited.
            _recalcState.AktuellerSchuldner = buchung.SchuldnerZuordnung

            ' This guard is the only gate for amount effects. Note that any `Buchungsart` that
            ' reaches the second Select below without a matching Case throws
            ' `InvalidOperationException`, so a new kind must be added there.
            If Not buchung.Storniert AndAlso Not buchung.Status = BuchungsstatusEnum.StatusInBearbeitung Then
                ' This first Select only collects offset and court-order information; the amounts
                ' themselves are applied in the second Select.
                Select Case buchung.Buchungsart
                    Case BuchungsartEnum.Gebühr, BuchungsartEnum.SonstigeKosten, BuchungsartEnum.VerzinslicheGebühr
                        If buchung.Berechnungsgrundlage.IsMahnschreibenGebuehr Then
                            ' Only a dunning-letter fee makes cancellation possible. Its amount,
                            ' value, basis, date, rate, text, expenses and VAT are stored in
                            ' `_anrechnungsInfo` for offsetting later.
                            StornierungMöglich = True
                            ' Informationen zur späteren Anrechnung 
                            _anrechnungsInfo.FokoGebühr = buchung.Betrag
                            ' Streitwert ermitteln, wichtig: Hauptforderung hier schon vorhanden
                            _anrechnungsInfo.FokoStreitwert = buchung.Gegenstandswert
                            ' A later dunning-letter fee overwrites all of these fields, so the
                            ' offset always refers to the most recent one in booking order.
                            _anrechnungsInfo.Berechnungsgrundlage = buchung.Berechnungsgrundlage
                            ' The tenths rate falls back to 13 when the booking carries zero or a
                            ' negative value. An empty booking text is replaced by
                            ' `GetFokoBuchungstext` for the booking date.
                            _anrechnungsInfo.Datum = buchung.Buchungsdatum
                            ' Ermittle Satz in Zehntel
                            _anrechnungsInfo.ZehntelSatz = If(buchung.Zehntelsatz > 0, buchung.Zehntelsatz, 13)
                            ' Buchungstext ermitteln
                            _anrechnungsInfo.Buchungstext = If(String.IsNullOrEmpty(buchung.Buchungstext),
                                                          GetFokoBuchungstext(118, False,
                                                                              buchung.Buchungsdatum.Value),
                                                          buchung.Buchungstext)
                            ' Expenses and VAT are copied unchanged, along with whether the fee
                            ' was already booked in the file account.
                            _anrechnungsInfo.FokoAuslagen = buchung.Auslagen
                            _anrechnungsInfo.FokoMehrwertsteuerBetrag = buchung.Mehrwertsteuer
                            ' Mahnschreiben mit Mahnbescheid Summe bei MB Erlös jetzt berücksichtigen!
                            _anrechnungsInfo.MahnschreibenGebührGebuchtInAktenkonto = buchung.GebuchtInAktenkonto
                            ' The flag is true only for an interest-bearing fee with a positive
                            ' rate. Only then is the interest start date copied; otherwise the
                            ' previous `Zinsdatum` stays.
                            _anrechnungsInfo.Gebühr2300Verzinslich = (buchung.Buchungsart = BuchungsartEnum.VerzinslicheGebühr AndAlso
                                                                      buchung.Zinssatz > 0)
                            ' When the flag is false, `Zinsdatum` keeps its earlier value and is
                            ' not cleared.
                            If _anrechnungsInfo.Gebühr2300Verzinslich Then
                                _anrechnungsInfo.Zinsdatum = buchung.Zinsdatum
                            End If

                        ElseIf buchung.Berechnungsgrundlage.IsMahnbescheidGebuehr Then
                            ' MB-Gebühr gebucht
                            _anrechnungsInfo.Vollstreckungskosten += buchung.Betrag
                            ' Only the first court-order fee fixes the booking date, the expenses
                            ' and the claim value; later ones only add to `Vollstreckungskosten`.
                            ' If the booking has no value, the value is derived from the main
                            ' claims, for example 1.000,00 main claims minus 50,00 collection
                            ' costs counted as main claim gives 950,00.
                            If Not _summe.MbGebucht Then
                                _summe.MbGebucht = True
                                _summe.MbGebuchtAm = buchung.Buchungsdatum
                                _summe.MbAuslagen = buchung.Auslagen
                                ' Streitwert ermitteln, wichtig: Hauptforderung hier schon vorhanden
                                If buchung.Gegenstandswert > 0.004999999999999 Then
                                    ' A value given on the booking above just under half a cent
                                    ' takes precedence over the derived one.
                                    _summe.StreitwertMahnbescheid = buchung.Gegenstandswert
                                Else
                                    ' This relies on the main claims having been booked before, as
                                    ' `SummeHauptforderungen` is refreshed at the end of each
                                    ' call.
                                    _summe.StreitwertMahnbescheid = _summe.SummeHauptforderungen - SummeInkassokostenAlsHf()
                                End If
                            End If
                            ' These two flags are overwritten by every court-order fee, unlike the
                            ' date and the value. The increase is recognised by a tenths rate
                            ' above 10.
                            _summe.MbErhöht = buchung.Zehntelsatz > 10
                            _summe.MbGebührNachRvg = buchung.Berechnungsgrundlage = BerechnungsartEnum.MbGebührRvg Or
                                                     buchung.Berechnungsgrundlage = BerechnungsartEnum.MbGebührRvg2013

                        ElseIf buchung.Berechnungsgrundlage.IsVollstreckungsbescheidGebuehr Then
                            ' VB-Gebühr gebucht
                            _anrechnungsInfo.Vollstreckungskosten += buchung.Betrag
                            ' Each enforcement-order fee overwrites the booking date, so the last
                            ' one wins.
                            _summe.VbGebucht = True
                            _summe.VbGebuchtAm = buchung.Buchungsdatum
                        End If

                    ' Court-order expenses can also be the first court-order booking. In that case
                    ' the value is derived from the main claims, but `MbAuslagen` is not set here.
                    Case BuchungsartEnum.Auslagen
                        If buchung.Berechnungsgrundlage.IsMahnbescheidGebuehr Then
                            ' MB-Auslagen gebucht --> Bestimmen Streitwert
                            If Not _summe.MbGebucht Then
                                _summe.MbGebucht = True
                                _summe.MbGebuchtAm = buchung.Buchungsdatum
                                _summe.StreitwertMahnbescheid = _summe.SummeHauptforderungen - SummeInkassokostenAlsHf()
                            End If
                            ' The expense amount counts toward enforcement costs whether or not it
                            ' was the first court-order booking.
                            _anrechnungsInfo.Vollstreckungskosten += buchung.Betrag
                        End If

                    ' A memo fee with the dunning-letter basis marks that fee as cancelled for
                    ' offsetting; no amounts change.
                    Case BuchungsartEnum.MerkpostenGebühr, BuchungsartEnum.MerkpostenVerzinslicheGebühr
                        ' MB-Gebühr zur Info gebucht
                        If buchung.Berechnungsgrundlage.IsMahnschreibenGebuehr Then
                            _anrechnungsInfo.MahnschreibenGebührStorniert = True
                        End If
                End Select
                ' The second Select applies the amount effect of the booking on claims, interest,
                ' costs and rates.
                Select Case buchung.Buchungsart
                    ' Memo bookings are deliberately matched with an empty branch, so they neither
                    ' change amounts nor fall into the throwing Case Else.
                    Case BuchungsartEnum.MerkpostenGebühr, BuchungsartEnum.MerkpostenAuslagen, _
                         BuchungsartEnum.MerkpostenVerzinslicheGebühr, BuchungsartEnum.MerkpostenSonstigeKosten, _
                         BuchungsartEnum.MerkpostenEvGebühr

                    Case BuchungsartEnum.Gebühr, BuchungsartEnum.Auslagen, BuchungsartEnum.VorgerichtlicheKosten, _
                         BuchungsartEnum.VerzinslicheGebühr
                        ' Fees, expenses and pre-court costs all go to the cost sums through
                        ' `AddKostenSummen`; fixed and other costs do the same further down.
                        AddKostenSummen(buchung)

                    Case BuchungsartEnum.ZahlungAllgemein
                        ' A payment that is not distributed clears the whole running state instead
                        ' of booking a payment: the state values, the amounts of every main-claim
                        ' collection, the rates, the dynamic interest claims, the costs and the
                        ' per-debtor costs are all reset, and then `DoErlass` is applied to the
                        ' summary.
                        If buchung.Zahlungsverteilung = Zahlungsverteilung.KeinerBuchung Then
                            _recalcState.ClearValuesAusserTextzwischenzeilenkram()
                            ' Marks the running number as static for this row.
                            _recalcState.LfdNummerStatic = True
                            _hfSätze.ResetBeträge()
                            _stammdaten.EinzelkostenSchuldner.ResetValues()
                            _dynamischeZinsforderungen.ResetBeträge()
                            _kosten.ResetBeträge()
                            _hfTäglich.ResetBeträge()
                            _hfWöchentlich.ResetBeträge()
                            _hfMonatlich.ResetBeträge()
                            _hfVierteljährlich.ResetBeträge()
                            _hfHalbjährlich.ResetBeträge()
                            _hfJährlich.ResetBeträge()
                            _summe.DoErlass()
                        Else
                            ' After a court-order booking, each payment is added to the sum up to
                            ' the enforcement order and appended to `ZahlungstextVb` as amount,
                            ' euro sign, " am " and the date in dd.MM.yyyy form, with entries
                            ' separated by "; ".
                            _recalcState.IsZahlungGebucht = True
                            ' Zahlung nach MB-Antrag: VB-Bestimmung
                            If _summe.MbGebucht Then
                                _summe.SummeZahlungMbBisVb += buchung.Betrag
                                If Trim(_recalcState.ZahlungstextVb).Length > 0 Then
                                    _recalcState.ZahlungstextVb += "; "
                                End If
                                _recalcState.ZahlungstextVb += buchung.Betrag.ToString("#,###,##0.00") +
                                                               _raMain.RABenutzer.sEuroZeichen +
                                                               " am " + buchung.Buchungsdatum.Value.ToString("dd.MM.yyyy")
                                ' Once the enforcement order is booked, only the first payment
                                ' sets `VbZahlungAm`; later payments leave it unchanged.
                                If _summe.VbGebucht Then
                                    ' Zahlung nach VB-Zustellung: erste Zahlung = VB-Zahlungsdatum
                                    If _summe.VbZahlungAm Is Nothing Then
                                        _summe.VbZahlungAm = buchung.Buchungsdatum
                                    End If
                                End If
                            ElseIf _summe.VbGebucht Then
                                ' VB zugestellt: Zahlung = VB-Zahlungsdatum
                                If _summe.VbZahlungAm IsNot Nothing Then
                                    ' Without a court-order booking, `VbZahlungAm` is overwritten
                                    ' only when it already holds a date.
                                    _summe.VbZahlungAm = buchung.Buchungsdatum
                                End If
                            End If
                        End If
                        ' Bestimmung HF
                        _recalcState.HfNummerZahlungsverteilung = buchung.HfNummer
                        If buchung.Zahlungsverteilung <> Zahlungsverteilung.KeinerBuchung Then
                            ' Bei Zahlung verteilen auf Zinsen und Hf
                            _summe.SummeZahlungen += buchung.Betrag
                            ' Interest plus principal is taken before and after distribution. The
                            ' rounded difference is the part of the payment absorbed by main-claim
                            ' interest and principal. For example, 1.200,00 before and 900,00
                            ' after gives 300,00.
                            tmp_doub = _recalcState.HfZinsen + _recalcState.Hauptforderung
                            VerbucheZahlung(fokoView, buchung, zahlung)
                            tmp_doub = _raMain.RARundeKaufm(tmp_doub - _recalcState.HfZinsen - _recalcState.Hauptforderung)
                            ' Only a positive part above just under half a cent is added to
                            ' `_zahlung`. When `_ZahlungRubrumEinzel` is set, it also becomes its
                            ' own heading line with date, amount, non-breaking space and currency.
                            If tmp_doub > 0.004999999999999 Then
                                _zahlung += tmp_doub
                                If _ZahlungRubrumEinzel Then
                                    _zahlungsStringsFuerRubrum.Add(String.Format("abzüglich am {0} gezahlter {1}{2}{3}",
                                                                                 buchung.Buchungsdatum.Value.ToString("dd.MM.yyyy"),
                                                                                 tmp_doub.ToString("#,###,##0.00"),
                                                                                 ChrW(&HA0),
                                                                                 _stammdaten.Währung))
                                End If
                            End If
                            ' The rate entries are re-sorted only when there is more than one, as
                            ' their order can depend on the payment just distributed.
                            If _hfSätze.Count > 1 Then
                                _hfSätze.Sort(buchung)
                            End If
                        End If

                        _recalcState.HfNummerZahlungsverteilung = 0

                    Case BuchungsartEnum.ErlassHfPauschal
                        ' All six remission kinds delegate to their own routine, which works on
                        ' `_hfSätze`.
                        VerbucheHfErlassPauschal(buchung, _hfSätze)

                    Case BuchungsartEnum.ErlassHfTeilbetrag
                        VerbucheHfErlassTeilbetrag(buchung, _hfSätze)

                    Case BuchungsartEnum.ErlassHfKomplett
                        VerbucheHfErlassKomplett(buchung, _hfSätze)

                    Case BuchungsartEnum.ErlassHfZinsenPauschal
                        VerbucheHfZinsErlassPauschal(buchung, _hfSätze)

                    Case BuchungsartEnum.ErlassHfZinsenTeilbetrag
                        VerbucheHfZinsErlassTeilbetrag(buchung, _hfSätze)

                    Case BuchungsartEnum.ErlassHfZinsenKomplett
                        VerbucheHfZinsErlassKomplett(buchung, _hfSätze)

                    Case BuchungsartEnum.WeitereZinsforderung
                        ' A further interest claim raises the interest in the running state, both
                        ' summary totals and `GebuchteZinsforderung` by the same amount.
                        _recalcState.HfZinsen += buchung.Betrag
                        _summe.SummeHauptforderungszinsen += buchung.Betrag
                        _summe.SummeHauptforderungszinsenAnfangswert += buchung.Betrag
                        _recalcState.GebuchteZinsforderung += buchung.Betrag
                        ' The earliest interest start is tracked in `ZinsdatumVon`. The first such
                        ' booking takes the start date parsed from its text, prefixed with "99 ",
                        ' and falls back to the booking date. Later bookings only move it earlier,
                        ' when their booking date lies before it.
                        If ZinsdatumVon Is Nothing Then
                            Dim zinsbezeichnung = ClsForderungsbezeichnung.TrenneForderungsbezeichnungFürMb("99 " & buchung.Buchungstext)
                            If zinsbezeichnung.VonDatum IsNot Nothing Then
                                ZinsdatumVon = zinsbezeichnung.VonDatum
                            Else
                                ZinsdatumVon = buchung.Buchungsdatum
                            End If
                        ElseIf (ZinsdatumVon.Value - buchung.Buchungsdatum.Value).Days > 0 Then
                            ZinsdatumVon = buchung.Buchungsdatum
                        End If
                        ' With `NeueStammdaten`, the interest arrears line is inserted at the
                        ' front of the heading list, ahead of the entries already there.
                        If _config.NeueStammdaten Then
                            _forderungsStringsFuerRubrum.Insert(0, String.Format("zzgl. Zinsrückstand in Höhe von {0}{1}{2}",
                                                                                 buchung.Betrag.ToString("#,###,##0.00"),
                                                                                 ChrW(&HA0), _stammdaten.Währung))
                        End If
                    Case BuchungsartEnum.FestgesetzteKosten
                        AddKostenSummen(buchung)

                    Case BuchungsartEnum.SonstigeKosten
                        AddKostenSummen(buchung)

                    Case BuchungsartEnum.ZinssatzänderungAlleHf
                        _recalcState.IsZinsänderungGebucht = True
                        ÄndereZinssatzHf(buchung, -1)

                    Case BuchungsartEnum.DynamischeZinsforderung
                        ' Neue Forderung hinzufügen und Betrag addieren
                        AddNeueDynamischeZinsforderung(buchung)

                    ' A main claim is added when it has no end date, when it has no booking date,
                    ' or when its end month is not before its booking month. For example, an end
                    ' date two months before the booking month gives a `DateDiff` of -2, and the
                    ' claim is skipped entirely.
                    Case BuchungsartEnum.Hauptforderung
                        If buchung.Enddatum Is Nothing Then
                            ' Neue Forderung hinzufügen und Betrag addieren
                            _recalcState.Hauptforderung += buchung.Betrag
                            ' `AddNeueHauptforderung` registers the claim in the collections,
                            ' while the amount was already added to the state total just before.
                            AddNeueHauptforderung(buchung)
                            ' ältester Zinsbeginn = zweitfrüheste Buchungszeitpunkt
                            If ZinsdatumVon Is Nothing Then
                                ' The interest start date is considered only for claims with a
                                ' non-zero rate, or a `Zinsart` containing "D" or "K". The
                                ' interest date takes precedence over the booking date.
                                If buchung.Zinssatz <> 0 Then
                                    If buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                ElseIf buchung.Zinsart.Contains("D") OrElse buchung.Zinsart.Contains("K") Then
                                    If buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                End If
                            ElseIf buchung.Zinssatz <> 0 Then
                                If buchung.Buchungsdatum IsNot Nothing Then
                                    If buchung.Zinsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        End If
                                    ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Buchungsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                End If
                            ElseIf buchung.Zinsart.Contains("D") OrElse buchung.Zinsart.Contains("K") Then
                                If buchung.Buchungsdatum IsNot Nothing Then
                                    If buchung.Zinsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        End If
                                    ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Buchungsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf buchung.Buchungsdatum Is Nothing Then
                            ' A claim without a booking date is added, but it never takes part in
                            ' determining `ZinsdatumVon`.
                            _recalcState.Hauptforderung += buchung.Betrag
                            AddNeueHauptforderung(buchung)
                        ElseIf DateDiff(DateInterval.Month, buchung.Buchungsdatum.Value,
                                        buchung.Enddatum.Value) >= 0 Then
                            ' Neue Forderung hinzufügen und Betrag addieren
                            _recalcState.Hauptforderung += buchung.Betrag
                            ' Same rules as the open-ended branch above: add the amount, register
                            ' the claim, and keep the earliest qualifying start date.
                            AddNeueHauptforderung(buchung)
                            ' ältester Zinsbeginn = zweitfrüheste Buchungszeitpunkt
                            If ZinsdatumVon Is Nothing Then
                                If buchung.Zinssatz <> 0 Then
                                    If buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                ElseIf buchung.Zinsart.Contains("D") OrElse buchung.Zinsart.Contains("K") Then
                                    If buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                End If
                            ElseIf buchung.Zinssatz <> 0 Then
                                If buchung.Buchungsdatum IsNot Nothing Then
                                    If buchung.Zinsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        End If
                                    ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Buchungsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                End If
                            ElseIf buchung.Zinsart.Contains("D") OrElse buchung.Zinsart.Contains("K") Then
                                If buchung.Buchungsdatum IsNot Nothing Then
                                    If buchung.Zinsdatum IsNot Nothing Then
                                        If buchung.Zinsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Zinsdatum
                                        End If
                                    ElseIf buchung.Buchungsdatum IsNot Nothing Then
                                        If buchung.Buchungsdatum < ZinsdatumVon Then
                                            ZinsdatumVon = buchung.Buchungsdatum
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    Case BuchungsartEnum.Zinsberechnung
                        ' The booking amount is overwritten with the interest accrued since the
                        ' previous booking. Each part is rounded separately with `RARundeKaufm`,
                        ' so the total can differ from rounding the sum.
                        buchung.Betrag = _raMain.RARundeKaufm(hfZinsen) + _raMain.RARundeKaufm(kostenZinsen)

                    Case BuchungsartEnum.VirtuelleZinsberechnung
                        ' Only daily virtual calculations are rounded; otherwise the unrounded sum
                        ' of the interest parts is stored.
                        If buchung.Täglich Then
                            ' Betrag richtig nur durch Rundung für Buchungstext sowie rub_zincal
                            buchung.Betrag = _raMain.RARundeKaufm(hfZinsen) + _raMain.RARundeKaufm(kostenZinsen)
                        Else
                            buchung.Betrag = hfZinsen + kostenZinsen
                        End If

                    Case BuchungsartEnum.RückstandKostenzinsen
                        ' Cost interest arrears are added to the state, to both summary totals and
                        ' to the interest-bearing cost interest of the first debtor entry (index
                        ' 0) only.
                        _recalcState.Kostenzinsen += buchung.Betrag
                        _summe.SummeKostenzinsen += buchung.Betrag
                        _summe.SummeKostenzinsenAnfangswert += buchung.Betrag
                        ' Summe Kostenzinsen damit eindeutig Zinsen pro Schuldner
                        _stammdaten.EinzelkostenSchuldner(0).VerzinslicheKostenzinsen += buchung.Betrag

                    Case BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf, _
                         BuchungsartEnum.ReduzierungErhöhungTäglicheHf, _
                         BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf, _
                         BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf, _
                         BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf, _
                         BuchungsartEnum.ReduzierungErhöhungJährlicheHf
                        ' All cyclic increase and reduction kinds share one routine, which also
                        ' receives the current `zahlung` value.
                        ErhöheReduziereZyklischeHf(fokoView, buchung, zahlung)

                    Case BuchungsartEnum.ZinssatzänderungEinzelneHf
                        ' Changing a single claim's rate targets the claim's own `HfNummer`,
                        ' whereas the all-claims variants pass -1. The rate entries are re-sorted
                        ' afterwards when there is more than one.
                        _recalcState.IsZinsänderungGebucht = True
                        ÄndereZinssatzHf(buchung, buchung.HfNummer)
                        If _hfSätze.Count > 1 Then
                            _hfSätze.Sort(buchung)
                        End If

                    Case BuchungsartEnum.ZinsartänderungAlleHf
                        _recalcState.IsZinsänderungGebucht = True
                        ÄndereZinsartHf(buchung, -1)

                    Case BuchungsartEnum.ReduzierungGetilgteKostenzinsen
                        ' The repaid cost interest is clamped at zero. For example, 30,00 repaid
                        ' minus a 50,00 reduction leaves 0, not -20,00.
                        _summe.KostenzinsenGetilgt -= buchung.Betrag
                        If _summe.KostenzinsenGetilgt < 0 Then
                            _summe.KostenzinsenGetilgt = 0
                        End If

                    Case BuchungsartEnum.ReduzierungMonatlicheHfOhneNummer
                        ' The booking itself is switched to month-first distribution, which
                        ' mutates the `buchung` object passed in.
                        zahlung = -1
                        With buchung
                            .Zahlungsverteilung = Zahlungsverteilung.Monatsvorrang
                            tmp_doub = .Betrag
                            ' For a positive amount, the first monthly claim with exactly the same
                            ' amount is zeroed. Because the comparison uses Double equality,
                            ' 250,00 matches only 250,00.
                            If tmp_doub > 0.004999999999999 Then
                                For n = 0 To _hfMonatlich.Count - 1
                                    With _hfMonatlich.Item(n)
                                        If .Betrag = tmp_doub Then
                                            .Betrag = 0
                                            tmp_doub = 0
                                            ' For files whose `AsAktenindex` is above
                                            ' `_config.NVIndex`, the rate entry with the same
                                            ' running number and the booking date is searched from
                                            ' the end. It takes the monthly claim's amount, which
                                            ' has just been set to 0.
                                            If _ZvAktennummer.AsAktenindex > _config.NVIndex Then
                                                For i = _hfSätze.Count - 1 To 0 Step -1
                                                    With _hfSätze.Item(i)
                                                        If .LfdHfNummer = n Then
                                                            If .Datum = buchung.Buchungsdatum Then
                                                                .Betrag = _hfMonatlich.Item(n).Betrag
                                                                Exit For
                                                            End If
                                                        End If
                                                    End With
                                                Next
                                            End If
                                            Exit For
                                        End If
                                    End With
                                Next
                            Else
                                ' For an amount up to just under half a cent, including negative
                                ' ones, the first monthly claim with a positive amount absorbs it.
                                ' Subtracting a negative amount raises that claim.
                                For n = 0 To _hfMonatlich.Count - 1
                                    With _hfMonatlich.Item(n)
                                        If .Betrag > 0.004999999999999 Then
                                            .Betrag -= tmp_doub
                                            tmp_doub = 0
                                            If _dmBeträgeAusweisenInternal AndAlso _
                                               Not .EuroBuchung AndAlso _
                                               Not String.IsNullOrEmpty(.FokoBuchungstext) Then
                                                ' When the text carries a DM suffix, it is rebuilt
                                                ' by keeping everything up to and including the "("
                                                ' before " DM)". The DM value recalculated from the
                                                ' new euro amount is then appended.
                                                Dim ind As Integer = InStr(.FokoBuchungstext, " DM)")
                                                If ind > 0 Then
                                                    Dim intOpenBracketIndex As Integer = InStrRev(.FokoBuchungstext, "(", ind)
                                                    Dim fokoBuchungstextName As String = Left(.FokoBuchungstext, intOpenBracketIndex) &
                                                              _raMain.RAdDM_aus_Euro(.Betrag).ToString("#,###,##0.00") &
                                                              " DM)"
                                                    .FokoBuchungstext = fokoBuchungstextName
                                                End If
                                            End If
                                            ' The matching rate entry, same running number `n` and
                                            ' same date, is reduced by the booking amount for
                                            ' files above `NVIndex` or for negative amounts.
                                            If _ZvAktennummer.AsAktenindex > _config.NVIndex OrElse
                                               buchung.Betrag < 0 Then
                                                For i = _hfSätze.Count - 1 To 0 Step -1
                                                    With _hfSätze.Item(i)
                                                        If .LfdHfNummer = n Then
                                                            If .Datum = buchung.Buchungsdatum Then
                                                                .Betrag -= buchung.Betrag
                                                                Exit For
                                                            End If
                                                        End If
                                                    End With
                                                Next
                                            End If
                                            Exit For
                                        End If
                                    End With
                                Next
                            End If
                            ' Whatever remains unmatched is spread over the monthly claims in
                            ' order, each reduced to no less than zero. For example, 120,00 left
                            ' against claims of 100,00 and 50,00 leaves 0 and 30,00.
                            If tmp_doub <> 0 Then
                                For n = 0 To _hfMonatlich.Count - 1
                                    With _hfMonatlich.Item(n)
                                        .Betrag -= tmp_doub
                                        If .Betrag < 0 Then
                                            ' An overshoot becomes the new remainder for the next
                                            ' claim; otherwise the remainder is used up.
                                            tmp_doub = -.Betrag
                                            .Betrag = 0
                                        Else
                                            If _dmBeträgeAusweisenInternal AndAlso _
                                            Not .EuroBuchung AndAlso _
                                            Not String.IsNullOrEmpty(.FokoBuchungstext) Then
                                                Dim ind As Integer = InStr(.FokoBuchungstext, " DM)")
                                                If ind > 0 Then
                                                    Dim intOpenBracketIndex As Integer = InStrRev(.FokoBuchungstext, "(", ind)
                                                    Dim fokoBuchungstextName As String = .FokoBuchungstext
                                                    ' The `Mid` statement overwrites characters after
                                                    ' the "(" in place without changing the string
                                                    ' length. The following `Left` cuts the result to
                                                    ' the bracket position plus the length of the new DM
                                                    ' text when `ind` exceeds that length.
                                                    Mid(fokoBuchungstextName, intOpenBracketIndex + 1) = _
                                                        _raMain.RAdDM_aus_Euro(.Betrag).ToString("#,###,##0.00") & " DM)"
                                                    If intOpenBracketIndex + ind >
                                                       (intOpenBracketIndex +
                                                        Len(_raMain.RAdDM_aus_Euro(.Betrag).ToString("#,###,##0.00") &
                                                            " DM)")) Then
                                                        fokoBuchungstextName =
                                                            Left(fokoBuchungstextName,
                                                                 intOpenBracketIndex +
                                                                 Len(_raMain.RAdDM_aus_Euro(.Betrag).ToString("#,###,##0.00") &
                                                                     " DM)"))
                                                    End If
                                                    .FokoBuchungstext = fokoBuchungstextName
                                                End If
                                            End If
                                            tmp_doub = 0
                                        End If
                                        ' In this loop, rate entries are matched by the monthly
                                        ' claim's `LfdHfNummer` rather than by the index `n`.
                                        If _ZvAktennummer.AsAktenindex > _config.NVIndex OrElse buchung.Betrag < 0 Then
                                            For i = _hfSätze.Count - 1 To 0 Step -1
                                                With _hfSätze.Item(i)
                                                    If .LfdHfNummer = _hfMonatlich.Item(n).LfdHfNummer Then
                                                        If .Datum = buchung.Buchungsdatum Then
                                                            .Betrag -= buchung.Betrag
                                                            Exit For
                                                        End If
                                                    End If
                                                End With
                                            Next
                                        End If
                                    End With
                                    ' The loop stops as soon as the remainder is used up, so the
                                    ' later monthly claims stay untouched.
                                    If tmp_doub = 0 Then
                                        Exit For
                                    End If
                                Next
                            End If

                            'Anpassung der Hauptforderung bei fehlerhaften negativen Buchungen
                            If _vorgängerbuchung IsNot Nothing Then
                                ' This applies only when the previous booking is a main claim on
                                ' the same date. The initial main-claim value is then reduced by
                                ' the booking amount.
                                If buchung.Buchungsdatum IsNot Nothing AndAlso
                                   _vorgängerbuchung.Buchungsdatum IsNot Nothing AndAlso
                                   buchung.Buchungsdatum.Value.Equals(_vorgängerbuchung.Buchungsdatum.Value) = True AndAlso
                                   _vorgängerbuchung.Buchungsart = BuchungsartEnum.Hauptforderung Then

                                    _summe.SummeHauptforderungAnfangswert -= buchung.Betrag

                                    ' A positive amount is distributed like a payment; a zero or
                                    ' negative amount is subtracted from the principal, so -50,00
                                    ' raises it by 50,00.
                                    If buchung.Betrag > 0.004999999999999 Then
                                        VerbucheZahlung(fokoView, buchung, zahlung)
                                    Else
                                        _recalcState.Hauptforderung -= buchung.Betrag
                                    End If
                                End If
                            End If
                        End With
                        ' Resets the values used only during this reduction, so later cases see
                        ' the normal payment marker and no target claim.
                        zahlung = 0
                        _recalcState.HfNummerZahlungsverteilung = 0

                    Case BuchungsartEnum.ZinsartänderungEinzelneHf
                        _recalcState.IsZinsänderungGebucht = True
                        ÄndereZinsartHf(buchung, buchung.HfNummer)
                        If _hfSätze.Count > 1 Then
                            _hfSätze.Sort(buchung)
                        End If

                    Case BuchungsartEnum.ZinsänderungUnverzinslicherFestgesetzterKosten
                        ' The fixed non-interest-bearing costs are switched to the default-damage
                        ' interest kind. A rate of 0 is replaced by 4, as the per-cost pro rata
                        ' must not use zero.
                        _recalcState.BasisKostenZinsart = Zinsart.Verzugsschaden
                        ' Pro Rata der einzelnen Kosten wird auf Schadensatz geändert, also darf es nie 0 sein
                        If _recalcState.KostenZinssatz = 0 Then
                            _recalcState.KostenZinssatz = 4
                        End If
                        ZinsänderungUnverzinslicherFestgesetzterKosten()
                        ' The joint-debtor totals are computed with index 0 when more than one
                        ' debtor exists and with -1 otherwise. The interest-bearing and
                        ' non-interest-bearing summary totals always use -1.
                        If _stammdaten.EinzelkostenSchuldner.Count > 1 Then
                            _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten = BerechneSummeBasiszinskosten(0)
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = BerechneSummeFestVerzinslicherKosten(0)
                        Else
                            _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten = BerechneSummeBasiszinskosten(-1)
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = BerechneSummeFestVerzinslicherKosten(-1)
                        End If
                        _summe.SummeUnverzinslicheKosten = BerechneSummeUnverzinslicheKosten(-1)
                        _summe.SummeVerzinslicheKosten = BerechneSummeVerzinslicheKosten(-1)

                    Case BuchungsartEnum.ZinsartänderungBasiskosten
                        ' Pro Rata der einzelnen Kosten Zinsart änderungen (auch bei Stornierung dezeit nur Verzugschaden unterstützt)
                        ' Durch stornierung bleibt aber die alte Einstellung erhalten
                        If _stammdaten.EinzelkostenSchuldner.Count > 1 Then
                            For n = 0 To _stammdaten.EinzelkostenSchuldner.Count - 1
                                With _stammdaten.EinzelkostenSchuldner.Item(n)
                                    Dim tmpDoub As Double = BerechneSummeFestgesetzterBasiszinsKosten(n)
                                    If tmpDoub >= 0.004999999999999 Then
                                        If _recalcState.BasisKostenZinsart = Zinsart.Verzugsschaden Then
                                            .UnverzinslicheKosten += tmpDoub
                                            .Basiskosten -= tmpDoub
                                            If .Basiskosten < 0.004999999999999 Then
                                                .Basiskosten = 0
                                            End If
                                        Else
                                            .Basiskosten = BerechneSummeBasiszinskosten(n)
                                        End If
                                    End If
                                End With
                            Next
                        End If

                        ' Each such booking toggles the kind between non-interest-bearing and
                        ' default damage, reactivating or clearing the base-interest costs
                        ' accordingly.
                        If _recalcState.BasisKostenZinsart = Zinsart.Unverzinslich Then
                            _recalcState.BasisKostenZinsart = Zinsart.Verzugsschaden
                            ReactivateBasiszinskosten()
                        Else
                            _recalcState.BasisKostenZinsart = Zinsart.Unverzinslich
                            ClearBasiszinskosten()
                        End If
                        ' The joint total is recomputed with index 0 here regardless of the number
                        ' of debtors.
                        _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten = BerechneSummeBasiszinskosten(0)

                    Case BuchungsartEnum.ZinssatzänderungVerzinslicheKosten
                        ' The booking amount is a change to the cost interest rate, not a rate
                        ' itself. The result is clamped at zero; for example, 5 plus -7 gives 0.
                        archiveZinsen = _recalcState.KostenZinssatz
                        _recalcState.KostenZinssatz += buchung.Betrag
                        If _recalcState.KostenZinssatz < 0 Then
                            _recalcState.KostenZinssatz = 0
                        End If
                        ' `ZinsänderungFestverzinslicherKosten` receives the raw change, not the
                        ' clamped rate.
                        ZinsänderungFestverzinslicherKosten(buchung.Betrag)
                        If _stammdaten.EinzelkostenSchuldner.Count > 1 Then
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = BerechneSummeFestVerzinslicherKosten(
                                0)
                            For n = 0 To _stammdaten.EinzelkostenSchuldner.Count - 1
                                With _stammdaten.EinzelkostenSchuldner.Item(n)
                                    ' When the rate has just fallen from positive to zero, each
                                    ' debtor's interest-bearing costs move to
                                    ' non-interest-bearing. Otherwise they are recomputed for that
                                    ' debtor.
                                    If _recalcState.KostenZinssatz = 0 AndAlso archiveZinsen > 0 Then
                                        .UnverzinslicheKosten += .VerzinslicheKosten
                                        .VerzinslicheKosten = 0
                                    Else
                                        .VerzinslicheKosten = BerechneSummeFestVerzinslicherKosten(n)
                                    End If
                                End With
                            Next
                        Else
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = BerechneSummeFestVerzinslicherKosten(-1)
                        End If

                    Case BuchungsartEnum.ZustellungMb
                        ' A court-order delivery only updates the interest start date through
                        ' `AktualisiereZinsbeginndatum`.
                        AktualisiereZinsbeginndatum(buchung)

                    Case Else
                        Throw New InvalidOperationException(String.Format("Unbekannte buchungsart: {0}",
                                                                           buchung.Buchungsart))
                End Select
            End If

            ' These steps run for every booking, including cancelled ones. The main-claim sum is
            ' refreshed from the state, which the court-order value derivation above relies on.
            ' The state amount takes the booking amount, which the interest calculation cases may
            ' just have overwritten.
            _summe.SummeHauptforderungen = _raMain.RARundeKaufm(_recalcState.Hauptforderung)
            _recalcState.Betrag = buchung.Betrag
            ' Text lines keep the date of the previous row. A missing booking date clears the
            ' state date instead of keeping the old one.
            If buchung.Buchungsart <> BuchungsartEnum.Textzeile Then
                If buchung.Buchungsdatum Is Nothing Then
                    _recalcState.Datum = Nothing
                Else
                    _recalcState.Datum = buchung.Buchungsdatum
                End If
            End If

        End Sub


#End Region


#End Region

#End Region

    End Class

End Namespace
