' Posts new main claims and dynamic interest claims into the account, and applies increase or
' reduction bookings to cyclic main claims. AddNeueHauptforderung appends a row to _hfSätze,
' settles any credit balance in _summe and, for cyclic claims, hands the row to
' AddNeueZyklischeHauptforderung. That method creates or selects an entry in one of the six
' per-cycle lists and gives the row the same LfdHfNummer. ErhöheReduziereZyklischeHf later uses
' that shared LfdHfNummer to adjust the cyclic entry and its linked row together, and updates the
' totals in _recalcState. _recalcState.IsGebuchteZyklischeForderung must be set before
' AddNeueHauptforderung is called, because that call reads the flag and then clears it.
Imports talrevik.business.documentmanager
Imports selvolio.zv.Core
Imports selvolio.zv.Core.ZvTypes
Imports Selvolio.ZV.Definitions
Imports Selvolio.ZV.Afrechnung
Imports selvolio.zv.UI.ViewModel
Imports Selvolio.ZV.Sachstand
Imports galvolin.common.ramain
Imports Selvolio.ZV.Business.Stammdaten
Imports selvolio.zv.HfErrechnung
Imports Selvolio.Office.Druckdateien

Namespace Foko
Partial Public Class Forderungskonto
    Implements ICloneable

    'ForderungskontoMb Attribute
    'Beträge im Rubrum werden seit 04.11.2005 NICHT mehr fest in DM dargestellt,
    'stattdessen steuert dies das folgende Feld

    'Klassenvariablen


    Private Sub ErhöheReduziereZyklischeHf(ByVal fokoView As FokoVm, ByVal buchung As ClsFokoBuchung, ByRef aktuelleHfZyklisch As Integer)
        ' This empty collection is only a default; for a Buchungsart not listed below, it stays
        ' empty and the method exits at the count check.
        Dim hfSätzeZyklisch As New ColFokoHfSatz
        Select Case buchung.Buchungsart
            Case BuchungsartEnum.ReduzierungErhöhungTäglicheHf
                hfSätzeZyklisch = _hfTäglich
            Case BuchungsartEnum.ReduzierungErhöhungWöchentlicheHf
                hfSätzeZyklisch = _hfWöchentlich
            Case BuchungsartEnum.ReduzierungErhöhungEinzelneMonatlicheHf
                hfSätzeZyklisch = _hfMonatlich
            Case BuchungsartEnum.ReduzierungErhöhungVierteljährlicheHf
                hfSätzeZyklisch = _hfVierteljährlich
            Case BuchungsartEnum.ReduzierungErhöhungHalbjährlicheHf
                hfSätzeZyklisch = _hfHalbjährlich
            Case BuchungsartEnum.ReduzierungErhöhungJährlicheHf
                hfSätzeZyklisch = _hfJährlich
        End Select
        Dim loop1 As Integer
        If hfSätzeZyklisch Is Nothing OrElse hfSätzeZyklisch.Count = 0 Then
            Exit Sub
        Else
            Dim bHfBetragErhöht As Boolean = False
            ' HfNummer is 1-based and becomes a zero-based list index: HfNummer 3 gives index 2.
            ' HfNummer 0 or less gives a negative index, which skips all processing and leaves
            ' that negative value in the ByRef argument.
            aktuelleHfZyklisch = buchung.HfNummer - 1
            If aktuelleHfZyklisch >= 0 Then
                Dim hf As ClsFokoHfSatz
                Dim hfZyklisch As ClsFokoHfSatz

                If hfSätzeZyklisch.Count > aktuelleHfZyklisch Then
                    hfZyklisch = hfSätzeZyklisch(aktuelleHfZyklisch)
                    hfZyklisch.Betrag += buchung.Betrag
                    ' Results at or below half a cent, negative ones included, are set to zero, so
                    ' a reduction never makes a claim negative: 100 + (-120) = -20 becomes 0.
                    If hfZyklisch.Betrag <= 0.004999999999999 Then hfZyklisch.Betrag = 0
                    ' Searches from the newest row backwards for the main-claim row linked to this
                    ' cyclic entry by LfdHfNummer and Zinsart; zero bookings match nothing. After
                    ' Exit For, loop1 keeps the index of the row that was found.
                    For loop1 = _hfSätze.Count - 1 To 0 Step -1
                        hf = _hfSätze(loop1)
                        If hf.LfdHfNummer = hfZyklisch.LfdHfNummer AndAlso hf.Zinsart = hfZyklisch.Zinsart AndAlso Math.Abs(buchung.Betrag) > 0.004999999999999 Then   'Betrag <> 0 then
                            If hf.Datum = buchung.Buchungsdatum Then
                                hf.Betrag += buchung.Betrag
                                If hf.Betrag <= 0.004999999999999 Then hf.Betrag = 0
                                bHfBetragErhöht = True
                                Exit For
                            ElseIf hf.Datum.HasValue AndAlso DateDiff(DateInterval.Day, hf.Datum.Value, buchung.Buchungsdatum.Value) > 31 Then
                                Exit For
                            End If
                        End If
                    Next
                Else 'wenn Datum der zyklischen HF nach DV-Buchdatum
                    ' When the index is beyond the list, the first cyclic entry is used and the
                    ' index is reset to 0.
                    If hfSätzeZyklisch.Count > 0 Then 'wenn noch keine zyklische HF erfaßt wurde 10.08.2006
                        hfZyklisch = hfSätzeZyklisch.Item(0)
                        aktuelleHfZyklisch = 0
                        hfZyklisch.Betrag += buchung.Betrag
                        If hfZyklisch.Betrag <= 0.004999999999999 Then hfZyklisch.Betrag = 0
                        For loop1 = _hfSätze.Count - 1 To 0 Step -1
                            Dim hf1 As ClsFokoHfSatz
                            hf1 = _hfSätze(loop1)
                            ' Only for reductions or zero bookings, the latest row with
                            ' LfdHfNummer 1 takes over the cyclic entry's new total instead of
                            ' being incremented. bHfBetragErhöht stays False on this path, so the
                            ' totals below are left alone.
                            If hf1.LfdHfNummer = 1 AndAlso hf1.Zinsart = hfZyklisch.Zinsart AndAlso buchung.Betrag < 0.004999999999999 Then
                                hf1.Betrag = hfZyklisch.Betrag
                                Exit For
                            End If
                        Next
                    End If
                End If

                If bHfBetragErhöht Then
                    'die Hauptforderung wird nur beim Hinzufügen der Buchung in den Verteilungsdialog erhöht
                    If buchung.Buchungsdatum = _vorgängerbuchung.Buchungsdatum Then
                        'die HF wird nur erhöht, wenn die Buchung nicht verteilt wurde
                        'die vorhergehende Buchung ist immer gleich der aktuellen Buchung, weil wir erst seit 11/3 neu altenativ verteilen!

                        'die Hauptforderung kann nur erhöht werden, wenn buchdat. hfdat. oder die letzte
                        'Buchung eine HF-Buchung der selben Zinsart ist
                        _summe.SummeHauptforderungAnfangswert += buchung.Betrag
                        'Wenn vor anderen Buchungen und nach ZAGs eine Buchung erfasst wird,
                        'darf die Hauptforderung nicht geändert werden
                        If buchung.Betrag < 0 OrElse aktuelleHfZyklisch = 0 Then
                            'Wenn der Saldo negativ ist, darf die Hauptforderung auch bei weiteren zyklischen Forderungen erhöht werden
                            _recalcState.Hauptforderung += buchung.Betrag
                        ElseIf (_vorgängerbuchung.Buchungsart = BuchungsartEnum.Hauptforderung AndAlso _vorgängerbuchung.Zinsart = hfSätzeZyklisch(aktuelleHfZyklisch).Zinsart) Then
                            _recalcState.Hauptforderung += buchung.Betrag
                            'aber bei einer positiven Zahlung und 2. + weiterer zykl. Forderung muss der
                            'Betrag in der ersten zyklischen Hauptforderung erhöht werden, wenn die Hf noch keine Änderung erfahren hat
                            If loop1 = 0 AndAlso buchung.Betrag > 0.004999999999999 Then
                                'Hauptforderung was posted before, currently posted buchungsart = hauptforderung, zinsart der vorhergehenden hf buchung
                                'gleich der zinsart der zyklischen hauptforderung
                                'Hf-Nummer 1 und Zinsart und Datum nicht nötig
                                For loop1 = _hfSätze.Count - 1 To 0 Step -1
                                    Dim hf2 As ClsFokoHfSatz = _hfSätze(loop1)
                                    If hf2.LfdHfNummer = 1 AndAlso hf2.Zinsart = hfSätzeZyklisch(aktuelleHfZyklisch).Zinsart AndAlso hf2.Betrag > 0.004999999999999 Then
                                        hf2.Betrag += buchung.Betrag
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            ' Otherwise the instalment's due date is rebuilt and must equal the
                            ' preceding booking's date before the Hauptforderung changes.
                            With hfSätzeZyklisch(aktuelleHfZyklisch)
                                If .Werktag = 0 Then
                                    Dim erstelltesDatum As Date = .Datum.Value
                                    ' Without a working-day rule, the due date is the start date
                                    ' plus LfdHfSollstellung - 1 months: start 15 January with
                                    ' Sollstellung 3 gives 15 March.
                                    erstelltesDatum = erstelltesDatum.AddMonths(.LfdHfSollstellung - 1)
                                    'Sonderfall für FC17 (HF-Zykl. 1)
                                    If erstelltesDatum = _vorgängerbuchung.Buchungsdatum Then
                                        _recalcState.Hauptforderung += buchung.Betrag
                                    End If
                                Else
                                    ' With a working-day rule, counting starts on the first day of
                                    ' the start month, and DateUtils.ErmittleWerktagsdatum then
                                    ' picks the actual day from Werktag.
                                    Dim erstelltesDatum As Date = New Date(.Datum.Value.Year, .Datum.Value.Month, 1)
                                    erstelltesDatum = erstelltesDatum.AddMonths(.LfdHfSollstellung - 1)
                                    Dim erstelltesDatumWerktag As Date = DateUtils.ErmittleWerktagsdatum(.Werktag, erstelltesDatum, True)
                                    If erstelltesDatumWerktag = _vorgängerbuchung.Buchungsdatum.Value Then
                                        _recalcState.Hauptforderung += buchung.Betrag
                                    End If
                                End If
                            End With
                        End If
                    End If
                End If

                ' The rows are sorted again, with the booking as argument, because the amounts
                ' have changed.
                If _hfSätze.Count > 1 Then _hfSätze.Sort(buchung)

                If aktuelleHfZyklisch >= 0 Then
                    With hfSätzeZyklisch(aktuelleHfZyklisch)
                        ' Only when DM amounts are shown, for non-euro entries with text, the DM
                        ' figure in the booking text is rewritten to match the changed euro
                        ' amount.
                        If _dmBeträgeAusweisenInternal AndAlso (Not .EuroBuchung) AndAlso Len(.FokoBuchungstext.Trim) > 0 Then
                            'enthält BuchungsText ein DM Betrag?
                            Dim ptrPos As Integer = InStr(.FokoBuchungstext, " DM)")
                            If ptrPos > 0 Then
                                Dim ptrPos1 As Integer = InStrRev(.FokoBuchungstext, "(", ptrPos)
                                Dim anfügenSubText As String = .FokoBuchungstext
                                'Betrag anpassen
                                Mid(anfügenSubText, ptrPos1 + 1) = Format(_raMain.RAdDM_aus_Euro(.Betrag), "#,###,##0.00") & " DM)"
                                'ggfs. überschüssigen Text löschen
                                If ptrPos1 + ptrPos > ptrPos1 + Len(Format(_raMain.RAdDM_aus_Euro(.Betrag), "#,###,##0.00") & " DM)") Then anfügenSubText = Left(anfügenSubText, ptrPos1 + Len(Format(_raMain.RAdDM_aus_Euro(.Betrag), "#,###,##0.00") & " DM)"))
                                .FokoBuchungstext = anfügenSubText
                            End If
                        End If
                    End With
                End If
                ' Once a booking has been processed, the ByRef index and the distribution HF
                ' number are both reset to 0.
                aktuelleHfZyklisch = 0
                _recalcState.HfNummerZahlungsverteilung = 0
            End If
        End If
    End Sub


    ''' <summary>
    ''' Adds no logic of its own; the booking goes through the general recalculation RecalcBuchung
    ''' with the same view.
    ''' </summary>
    Public Sub AddVerzugsschadenAlsNeueHauptforderung(ByVal buchung As ClsFokoBuchung, ByVal fokoView As FokoVm)
        RecalcBuchung(buchung, fokoView)
    End Sub

    Private Sub AddNeueHauptforderung(ByVal buchung As ClsFokoBuchung)
        ' The row is appended before it is numbered, so lfdNummer is its 1-based position and the
        ' first claim gets 1.
        Dim hf As New ClsFokoHfSatz(buchung)
        Dim hfZyklus As HfZyklusType = GetHfZyklus(buchung)
        '----------------------------------------------------------------------------------------
        _hfSätze.Add(hf)

        Dim lfdNummer As Integer
        lfdNummer = _hfSätze.Count

        ' For the first claim only, the first master-data title becomes the intermediate text
        ' line. This happens only when new master data is off or there is no
        ' Forderungsbezeichnung, and only if RAEVal of the title's first two characters is
        ' positive.
        If lfdNummer = 1 Then
            If Not _config.NeueStammdaten OrElse String.IsNullOrEmpty(buchung.Forderungsbezeichnung) Then
                If _stammdaten.Titel.Count > 0 Then
                    Dim titel As String = Trim(_stammdaten.Titel(0))
                    If _raMain.RAEVal(Mid(titel, 1, 2)) > 0 Then
                        hf.TextZwischenZeileFuerMb = Trim(titel)
                    End If
                End If
            End If
        End If

        ' A Forderungsbezeichnung replaces the title. For a booked cyclic claim that has a date,
        ' the text is passed through AktualisiereForderungsbezeichnung together with the date and
        ' the cycle.
        If Not String.IsNullOrEmpty(buchung.Forderungsbezeichnung) Then
            If _recalcState.IsGebuchteZyklischeForderung AndAlso buchung.Buchungsdatum.HasValue Then
                hf.TextZwischenZeileFuerMb = AktualisiereForderungsbezeichnung(buchung.Forderungsbezeichnung, buchung.Buchungsdatum.Value, hfZyklus)
            Else
                hf.TextZwischenZeileFuerMb = buchung.Forderungsbezeichnung.Trim
            End If
        ElseIf _recalcState.TextZwischenzeile IsNot Nothing AndAlso _recalcState.IsTextzwischenzeile AndAlso Not _recalcState.TextZwischenzeile.Buchungstext.Contains(" komb. ZV-Auftrag evtl. EV-Gebühr von ") Then
            hf.TextZwischenZeileFuerMb = Trim(_recalcState.TextZwischenzeile.Buchungstext)
        End If

        '----------------------------------------------------------------------------------------

        hf.LfdNummer = lfdNummer

        ' A negative sum is a credit from earlier payments, and the new claim absorbs it. Sum -30
        ' with a booking of 100 gives Betrag 70 and sum 70; sum -150 gives Betrag 0 and sum -50.
        ' When the sum is not negative, the Betrag stays as built from the booking and the sum is
        ' not changed here.
        If _summe.SummeHauptforderungen < 0 Then
            If Math.Abs(_summe.SummeHauptforderungen) >= buchung.Betrag Then
                'nach Zahlung ist die HF>0; keine Veränderung im Rubrum (Anzeige im Foko erfolgt)
                hf.Betrag = 0
            Else
                'es entsteht ein HF-Restbetrag
                hf.Betrag = buchung.Betrag + _summe.SummeHauptforderungen
            End If

            _summe.SummeHauptforderungen += buchung.Betrag
        End If

        'Hauptforderungsanfangsbetrag für die Zahlungsverteilung
        _summe.SummeHauptforderungAnfangswert += buchung.Betrag

        ' A one-off claim takes its interest end from the booking. A cyclic claim gets no interest
        ' end, and its interest date is the Zinsdatum or, if that is missing, the booking date.
        If hfZyklus = HfZyklusType.einmalig Then
            hf.Zinsende = buchung.Enddatum
        Else
            hf.Zinsende = Nothing
            If buchung.Zinsdatum Is Nothing Then
                hf.Zinsdatum = buchung.Buchungsdatum
            Else
                hf.Zinsdatum = buchung.Zinsdatum
            End If
        End If
        hf.Zinskennung = buchung.GetZinskennungFromZinsart
        hf.ZinstagPlus = 1

        ' If the booking text is the same as the intermediate line, GetDefaultBuchungstext is used
        ' so the line is not shown twice.
        If Trim(hf.TextZwischenZeileFuerMb) <> Trim(buchung.Buchungstext) Then
            hf.FokoBuchungstext = buchung.Buchungstext
        Else
            hf.FokoBuchungstext = GetDefaultBuchungstext(buchung)
        End If

        'Zyklische Forderung in der Historie anhängen
        If hfZyklus = HfZyklusType.täglich Then
            ' Each cycle passes its own list and its _recalcState counter ByRef, so
            ' AddNeueZyklischeHauptforderung can move the counter on.
            AddNeueZyklischeHauptforderung(buchung, hf, _hfTäglich, _recalcState.AktuelleHfTäglich)
        ElseIf hfZyklus = HfZyklusType.wöchentlich Then
            AddNeueZyklischeHauptforderung(buchung, hf, _hfWöchentlich, _recalcState.AktuelleHfWöchentlich)
        ElseIf hfZyklus = HfZyklusType.monatlich Then
            AddNeueZyklischeHauptforderung(buchung, hf, _hfMonatlich, _recalcState.AktuelleHfMonatlich)
        ElseIf hfZyklus = HfZyklusType.vierteljährlich Then
            AddNeueZyklischeHauptforderung(buchung, hf, _hfVierteljährlich, _recalcState.AktuelleHfVierteljährlich)
        ElseIf hfZyklus = HfZyklusType.halbjährlich Then
            AddNeueZyklischeHauptforderung(buchung, hf, _hfHalbjährlich, _recalcState.AktuelleHfHalbjährlich)
        ElseIf hfZyklus = HfZyklusType.jährlich Then
            AddNeueZyklischeHauptforderung(buchung, hf, _hfJährlich, _recalcState.AktuelleHfJährlich)
        Else
            ' For any other cycle value, the number comes from the booking. The interest date is
            ' then set again: with no own Zinsdatum and no salvatorische Klausel it becomes the
            ' row's Datum; otherwise it is the booking's Zinsdatum.
            hf.LfdHfNummer = buchung.HfNummer
            If buchung.Zinsdatum Is Nothing AndAlso hf.Zinsbeginn <> Zinsbeginn.SalvatorischeKlausel Then
                hf.Zinsdatum = hf.Datum
            Else
                hf.Zinsdatum = buchung.Zinsdatum
            End If

            ' Non-cyclic claims add their rubrum interest text here; cyclic claims add it in
            ' AddNeueZyklischeHauptforderung.
            If _config.NeueStammdaten Then
                _forderungsStringsFuerRubrum.Add(ZinstextHelper.GetZinstextHf(hf, _stammdaten.Währung, True, True))
            End If
        End If
        ' The flag is used by this call and then cleared, so the next cyclic claim is treated as
        ' not booked unless the flag is set again.
        _recalcState.IsGebuchteZyklischeForderung = False

        If _ZahlungsverrechnungZeilenweiseAusweisen = True Then
            ' Prefixes the text with the position, for example "HF-Nr. 3: ...".
            _recalcState.Text = "HF-Nr. " & lfdNummer.ToString & ": " & Trim(_recalcState.Text)
        End If

        ' The new row is compared with the previous last row at index lfdNummer - 2. With the same
        ' date, a different amount, Zinsart or Zinssatz triggers a sort; with a different date,
        ' only a different Zinsart or Zinssatz does. HfSortiert is False during this step and True
        ' afterwards.
        If lfdNummer > 1 Then
            _hfSätze.HfSortiert = False
            If hf.Datum = _hfSätze(lfdNummer - 2).Datum Then
                If hf.Betrag <> _hfSätze(lfdNummer - 2).Betrag Then
                    _hfSätze.Sort(buchung)
                ElseIf hf.Zinsart <> _hfSätze(lfdNummer - 2).Zinsart Then
                    _hfSätze.Sort(buchung)
                ElseIf hf.Zinssatz <> _hfSätze(lfdNummer - 2).Zinssatz Then
                    _hfSätze.Sort(buchung)
                End If
            Else
                If hf.Zinsart <> _hfSätze(lfdNummer - 2).Zinsart Then
                    _hfSätze.Sort(buchung)
                ElseIf hf.Zinssatz <> _hfSätze(lfdNummer - 2).Zinssatz Then
                    _hfSätze.Sort(buchung)
                End If
            End If
            _hfSätze.HfSortiert = True
        End If
    End Sub

    Private Sub AddNeueZyklischeHauptforderung(ByVal buchung As ClsFokoBuchung, ByRef hf As ClsFokoHfSatz, ByRef hfSätzeZyklisch As ColFokoHfSatz, ByRef aktuelleHf As Integer)
        ' A booked cyclic claim opens a new history entry. Otherwise the row only links to the
        ' current entry through aktuelleHf, and the counter stays unchanged.
        If _recalcState.IsGebuchteZyklischeForderung Then
            hf.LfdHfSollstellung = 1
            ' The history entry is a clone, then overwritten with the booking's values. The row
            ' and the entry are separate objects that ErhöheReduziereZyklischeHf adjusts one by
            ' one.
            Dim hfKopie As ClsFokoHfSatz = CType(hf.Clone, ClsFokoHfSatz)
            ' The 1-based number of the new entry, written back to the caller's counter.
            ' ErhöheReduziereZyklischeHf later looks entries up at list index HfNummer - 1.
            aktuelleHf = hfSätzeZyklisch.Count + 1
            hfKopie.Betrag = buchung.Betrag
            hfKopie.Datum = buchung.Buchungsdatum
            hfKopie.EndDatum = buchung.Enddatum
            hfKopie.EuroBuchung = buchung.EuroBuchung
            hfKopie.SchuldnerZuordnung = buchung.SchuldnerZuordnung
            hfKopie.LfdHfNummer = aktuelleHf
            hfKopie.LfdBuchungsnummer = buchung.LaufendeNummer
            hfKopie.LfdHfSollstellung = hf.LfdHfSollstellung
            hfKopie.Mindestzins = buchung.Mindestzins
            hfKopie.Maximalzins = buchung.Maximalzins
            hfKopie.Werktag = buchung.Werktag
            hfKopie.Zinsart = buchung.Zinsart
            hfKopie.Zinsdatum = buchung.Zinsdatum
            hfKopie.Zinssatz = buchung.Zinssatz
            hfKopie.ZinstagPlus = 1
            hfKopie.Zinsbeginn = buchung.Zinsbeginn

            ' With DM display on, the DM amount is appended in parentheses ending in " DM)", the
            ' pattern that ErhöheReduziereZyklischeHf searches for and rewrites.
            If _dmBeträgeAusweisenInternal Then
                If buchung.DmBetrag > 0.004999999999999 Then
                    hfKopie.FokoBuchungstext = hfKopie.FokoBuchungstext.Trim & " (" & Format(buchung.DmBetrag, "#,###,##0.00") & " DM)"
                End If
            End If

            hf.EndDatum = Nothing
            ' The row in _hfSätze gets the same LfdHfNummer as the history entry;
            ' ErhöheReduziereZyklischeHf finds the linked row through this shared number.
            hf.LfdHfNummer = hfKopie.LfdHfNummer
            hf.LfdBuchungsnummer = buchung.LaufendeNummer

            If _config.NeueStammdaten Then
                _forderungsStringsFuerRubrum.Add(ZinstextHelper.GetZinstextHf(hf, _stammdaten.Währung, True, True))
            End If

            hfSätzeZyklisch.Add(hfKopie)

            If hfSätzeZyklisch.Count > 1 Then
                'sortiert hfSätzeZyklisch nach dem Zyklus der neuen Hauptforderung
                Dim hfZyklus As HfZyklusType = GetHfZyklus(hfKopie)
                ' The list is sorted by the cycle of the new entry, once there is more than one
                ' entry.
                hfSätzeZyklisch.Sort(hfZyklus)
            End If
        Else
            ' A non-booked cyclic claim is linked to the current entry number held in the caller's
            ' counter.
            hf.LfdHfNummer = aktuelleHf
        End If
    End Sub

    Private Sub AddNeueDynamischeZinsforderung(ByVal buchung As ClsFokoBuchung)
        ' Every dynamic interest claim gets the fixed LfdHfNummer 60. LfdNummer holds its 1-based
        ' position in its own collection, and the count is mirrored in _recalcState.
        Dim zf As New ClsFokoHfSatz(buchung) With {.LfdHfNummer = 60}
        _dynamischeZinsforderungen.Add(zf)
        _recalcState.AnzahlDynamischeZinsforderungen = _dynamischeZinsforderungen.Count
        zf.LfdNummer = _recalcState.AnzahlDynamischeZinsforderungen
        ' Chooses Zinsbeginn and Werktag. No booking date gives a salvatorische Klausel with
        ' Werktag 0, and a booking with a salvatorische Klausel keeps it. All other bookings get
        ' VomZinsdatum and the booking's Werktag.
        If buchung.Buchungsdatum Is Nothing Then
            zf.Zinsbeginn = Zinsbeginn.SalvatorischeKlausel
            zf.Werktag = 0
            zf.Zinsdatum = buchung.Buchungsdatum
        ElseIf buchung.Zinsbeginn = Zinsbeginn.SalvatorischeKlausel Then
            zf.Zinsbeginn = buchung.Zinsbeginn
            zf.Werktag = 0
            zf.Zinsdatum = buchung.Zinsdatum
        ElseIf Not buchung.Zinsdatum Is Nothing Then
            zf.Zinsbeginn = Zinsbeginn.VomZinsdatum
            zf.Werktag = buchung.Werktag
            zf.Zinsdatum = buchung.Zinsdatum
        Else
            zf.Zinsbeginn = Zinsbeginn.VomZinsdatum
            zf.Werktag = buchung.Werktag
            zf.Zinsdatum = buchung.Buchungsdatum
        End If
        zf.Zinsart = buchung.Zinsart
        zf.Zinskennung = buchung.GetZinskennungFromZinsart
        zf.Zinssatz = buchung.Zinssatz
        zf.Mindestzins = buchung.Mindestzins
        zf.Maximalzins = buchung.Maximalzins
        zf.ZinstagPlus = 1
        zf.FokoBuchungstext = buchung.Buchungstext
        'Da Zinsdatum und Buchdatum nur auf das Jahr geparst wurden 20.06.2004
        If buchung.Zinsdatum Is Nothing AndAlso zf.Zinsbeginn <> Zinsbeginn.SalvatorischeKlausel Then
            zf.Zinsdatum = zf.Datum
        Else
            zf.Zinsdatum = buchung.Zinsdatum
        End If

        If _ZahlungsverrechnungZeilenweiseAusweisen = True Then
            ' Prefixes the text with the running count, for example "ZF-Nr. 2: ...".
            _recalcState.Text = "ZF-Nr. " & _recalcState.AnzahlDynamischeZinsforderungen.ToString & ": " & Trim(_recalcState.Text)
        End If
    End Sub

End Class
End Namespace
