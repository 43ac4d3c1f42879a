' Computes interest for claim items between two postings and builds the interest rows and
' "interest up to date" postings shown in the account view. BerechneHfSatzZinsen is the core loop,
' and three thin wrappers pick which collection it runs over: main claims, dynamic interest claims
' or costs. BerechneZinsenBisDatum and BerechneZinsenBisBuchung clone a posting into a virtual
' interest posting and pass it through RecalcBuchung. While _zinsenBisDatum is True, the core loop
' widens the period kept in _recalcState, and HokusPokusZinsenddatumMagie_xxxRenameXXX turns that
' period into the posting text. The Add and Update helpers forward to FokoVm and return at once
' when no view is passed, so the calculation also runs without display.
Imports selvolio.math
Imports selvolio.zv.Core
Imports selvolio.zv.Core.Extensions
Imports selvolio.zv.Core.ZvTypes
Imports selvolio.zv.Foko.UI
Imports Selvolio.ZV.UI.ViewModel
Imports Selvolio.ZV.Settings

Namespace Foko
Partial Public Class Forderungskonto
    Implements ICloneable

    ''' <summary>
    ''' The interest period runs from the start posting's date to this posting's date. Each
    ''' interest-bearing item clips that period to its own Zinsdatum and Zinsende, picks a day-count
    ''' convention and calls _zinsrechner, and the results are summed. Besides returning the sum, it
    ''' adds to each item's MbZinsbetrag and, for costs, to the debtor's VerzinslicheKostenzinsen. A
    ''' schuldner of -1 takes items of every debtor.
    ''' </summary>
    Private Function BerechneHfSatzZinsen(fokoView As FokoVm, hfSätze As ColFokoHfSatz, startBuchung As ClsFokoBuchung, buchung As ClsFokoBuchung, zeilenweiseZinsausgabe As Boolean, schuldner As Integer) As Double
        If startBuchung Is Nothing Then Throw New ArgumentNullException("startBuchung")
        If buchung Is Nothing Then Throw New ArgumentNullException("buchung")

        Try
            ' A posting without a date has no end for the period, so it yields no interest.
            If Not buchung.Buchungsdatum.HasValue Then
                Return 0
            End If

            Dim zinsIntervall As Date
            Dim zinsEnde As Date = buchung.Buchungsdatum.Value

            ' An undated start posting falls back to the nearest dated posting found backwards
            ' from _vorgängerbuchung; if there is none, no interest is computed.
            If Not startBuchung.Buchungsdatum.HasValue Then
                Dim vorher = GetNächsteBuchungMitBuchungsdatum(_vorgängerbuchung, SuchrichtungEnum.Rückwärts, ZinsStatusSuchDefault, BuchungsartSuchDefault)
                If vorher Is Nothing Then
                    Return 0
                Else
                    zinsIntervall = vorher.Buchungsdatum.Value
                End If
            Else
                zinsIntervall = startBuchung.Buchungsdatum.Value
            End If

            ' A zero-length period returns before any item is touched, so ZinstagPlus and
            ' MbZinsbetrag stay unchanged.
            If zinsIntervall.Equals(zinsEnde) Then
                Return 0
            End If

            Dim zinsergebnis As Financial.Zinsergebnis = Nothing
            Dim gesamtZinsen As Double = 0R
            Dim datum As Date
            Dim Zinstagzusätzlich As Boolean = _ZvSettings.Values.FokoZinstagZusaetzlich

            Dim zinsmeth = GetZinsmethode()
            Dim zeitraum = Financial.TZeitraum.Taeglich

            ' tagMehr31 is read only below, to decide whether a one-day period that starts on the
            ' item's own interest date still gets interest.
            Dim tagMehr31 = buchung.Buchungsdatum.HasValue AndAlso buchung.Buchungsdatum.Value > MinOneDayDate
            ' Index of the last debtor with individual costs; larger assignments are mapped to
            ' debtor 0 so that the cost-interest booking below stays in range.
            Dim maxSchuldnerIdx = _stammdaten.EinzelkostenSchuldner.Count - 1

            For i As Integer = 0 To hfSätze.Count - 1
                Dim forderung = hfSätze(i)
                If forderung.IsVerzinslich = False Then Continue For

                Dim v = forderung.SchuldnerZuordnung
                ' The debtor filter compares the raw assignment, before it is clamped on the next
                ' line.
                If schuldner >= 0 AndAlso v <> schuldner Then Continue For

                If v > maxSchuldnerIdx Then v = 0

                ' Amounts below half a cent count as zero.
                If forderung.Betrag < 0.004999999999999 Then Continue For
                If forderung.Zinsdatum.HasValue = False Then Continue For

                Dim hfBeginn = zinsIntervall
                Dim hfEnde = zinsEnde

                datum = forderung.Zinsdatum.Value
                If datum > zinsEnde Then Continue For

                ' An item whose interest starts on the end date only counts when the
                ' extra-interest-day setting is on.
                If datum = zinsEnde AndAlso Zinstagzusätzlich = False Then Continue For

                ' An item starting inside the period moves the start to its Zinsdatum and sets
                ' ZinstagPlus to 1, which AddZinszeilen reads. Example: period 01.03–31.03 and
                ' Zinsdatum 10.03 give hfBeginn 10.03 and ZinstagPlus 1.
                If hfBeginn < datum Then
                    hfBeginn = datum
                    forderung.ZinstagPlus = 1
                End If

                ' Under the banking method, a start on the 31st moves to the next day, but only
                ' when there is no extra interest day, the start was not moved to the item's
                ' Zinsdatum, and parameter 97 is set.
                If _ZvSettings.Values.FokoZinsenBankenmethode AndAlso Not Zinstagzusätzlich AndAlso forderung.ZinstagPlus = 0 AndAlso hfBeginn.Day = 31 AndAlso Parameter.IsSet(97, CompareMethod.Text) Then
                    hfBeginn = hfBeginn.AddDays(1)
                End If

                ' Zinsende can only shorten the period; if it falls before the start, the item is
                ' skipped.
                If forderung.Zinsende.HasValue Then
                    datum = forderung.Zinsende.Value
                    If datum < hfEnde Then hfEnde = datum
                End If
                If hfBeginn > hfEnde Then Continue For

                ' nonZeroDaysDiff goes to the calculator. It is True when the extra day applies to
                ' a moved start, or for a same-day period with a moved start that passes the
                ' tagMehr31 check.
                Dim nonZeroDaysDiff = Zinstagzusätzlich AndAlso forderung.ZinstagPlus = 1
                If hfBeginn = hfEnde AndAlso forderung.ZinstagPlus = 1 Then
                    If tagMehr31 = False Then Continue For
                    nonZeroDaysDiff = True
                End If

                ' Daily cycle or the no-rounding switch make tagesZinsen True; it is passed
                ' negated to the calculator and keeps even near-zero results below.
                Dim tagesZinsen = GetHfZyklus(forderung) = HfZyklusType.täglich OrElse _ZinsenNichtRunden

                ' Netto, Brutto, ZZB and any unlisted kind use actual days; P360 uses 30/360, and
                ' ActACt uses the actual/actual variant.
                Select Case forderung.Zinskennung
                    Case Zinsart.Netto, Zinsart.Brutto, Zinsart.ZZB
                        zeitraum = Financial.TZeitraum.Taeglich
                    Case Zinsart.P360
                        zeitraum = Financial.TZeitraum.T30_360
                    Case Zinsart.ActACt
                        zeitraum = Financial.TZeitraum.ActActAbBGB212
                    Case Else
                        zeitraum = Financial.TZeitraum.Taeglich
                End Select

                If forderung.Zinskennung.IsSonderzins Then
                    Dim typ = ZvUtils.GetSonderzinsType(forderung.Zinskennung)
                    Dim sonderzinstabelle = _config.GetZinstabelle(typ)

                    ' A maximum below the minimum is replaced with DefaultMaxZins on the item
                    ' itself, so the change persists beyond this call.
                    If forderung.Maximalzins < forderung.Mindestzins Then
                        forderung.Maximalzins = DefaultMaxZins
                    End If

                    'Sonderzinsen
                    zinsergebnis = _zinsrechner.BerechneLineareVerzinsung(hfBeginn, hfEnde, forderung.Betrag, forderung.Zinssatz, forderung.Mindestzins, forderung.Maximalzins, nonZeroDaysDiff, sonderzinstabelle, zinsmeth, zeitraum, Not tagesZinsen)
                Else
                    'Normale Zinsen
                    zinsergebnis = _zinsrechner.BerechneLineareVerzinsung(hfBeginn, hfEnde, forderung.Betrag, forderung.Zinssatz, nonZeroDaysDiff, zinsmeth, zeitraum, Not tagesZinsen)
                End If

                ' Results under half a cent are dropped unless interest is daily. Kept results
                ' either become view rows or, in interest-up-to-date mode, widen the period shown
                ' in the text.
                If zinsergebnis.Ergebnis > 0.004999999999999 OrElse tagesZinsen Then
                    If zeilenweiseZinsausgabe Then
                        AddZinszeilen(fokoView, zinsergebnis, forderung)
                    ElseIf _zinsenBisDatum Then
                        If CheckZeitraumZinsenBisHeute(forderung, hfBeginn) Then
                            ' Example: a result interval ending 31.03 with the extra day off gives
                            ' minuend 1, so 30.03 is passed as the end date.
                            Dim minuend As Integer = If(_ZvSettings.Values.FokoZinstagZusaetzlich, 0, 1)
                            hfEnde = zinsergebnis.Zeitintervall.Value.AddDays(-minuend)
                            AktualisiereZeitraumFuerZinsenBisHeute(abDatum:=hfBeginn, bisDatum:=hfEnde)
                        End If
                    End If
                    gesamtZinsen += zinsergebnis.Ergebnis

                    ' MbZinsbetrag is incremented rather than assigned, so it grows with every
                    ' call that reaches this item.
                    forderung.MbZinsbetrag += zinsergebnis.Ergebnis

                    ' The reference check means only the costs collection books interest per
                    ' debtor, at the clamped index v; the threshold tests the running total, not
                    ' this single result.
                    If hfSätze Is _kosten AndAlso gesamtZinsen > 0.004999999999999 Then
                        _stammdaten.EinzelkostenSchuldner(v).VerzinslicheKostenzinsen += zinsergebnis.Ergebnis
                    End If
                End If

                ' Clears the start marker for items that reach this point so it does not carry
                ' into the next period.
                forderung.ZinstagPlus = 0
            Next

            Return gesamtZinsen
        Catch ex As Exception
            ' Rethrows with the original stack trace intact.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Fiktiver Anfangsbetrag der täglichen Zinsen ab Betragserhöhung bis zum Folgetag
    ''' </summary>
    Private Function RecalcTageszinsen(hfSätze As ColFokoHfSatz, berechnungsdatum As Date) As Double
        ' Computes one day of interest on berechnungsdatum for every item that bears interest that
        ' day, with start equal to end and nonZeroDaysDiff True. The method is fixed at a365_360,
        ' or GermanBanksMethod under the banking method, instead of GetZinsmethode.
        Dim result As Double = 0R

        Dim zinsmeth = Financial.TZinsmethode.a365_360
        If _ZvSettings.Values.FokoZinsenBankenmethode Then
            zinsmeth = Financial.TZinsmethode.GermanBanksMethod
        End If
        Dim Zinstagzusätzlich As Boolean = _ZvSettings.Values.FokoZinstagZusaetzlich

        For Each forderung In hfSätze
            If Not IsVerzinslichAm(forderung, berechnungsdatum) Then Continue For

            Dim zeitraum = Financial.TZeitraum.Taeglich
            Select Case forderung.Zinskennung
                Case Zinsart.Netto, Zinsart.Brutto, Zinsart.ZZB
                    zeitraum = Financial.TZeitraum.Taeglich
                Case Zinsart.P360
                    zeitraum = Financial.TZeitraum.T30_360
                Case Zinsart.ActACt
                    zeitraum = Financial.TZeitraum.ActActAbBGB212
                Case Else
                    zeitraum = Financial.TZeitraum.Taeglich
            End Select

            Dim zinsergebnis As Financial.Zinsergebnis = Nothing

            If forderung.Zinskennung.IsSonderzins Then
                ' The rate table is looked up with the item's Zinskennung directly.
                Dim sonderzinstabelle = _config.GetZinstabelle(forderung.Zinskennung)
                zinsergebnis = _zinsrechner.BerechneLineareVerzinsung(berechnungsdatum, berechnungsdatum, forderung.Betrag, forderung.Zinssatz, forderung.Mindestzins, forderung.Maximalzins, True, sonderzinstabelle, zinsmeth, zeitraum, False)
            Else
                zinsergebnis = _zinsrechner.BerechneLineareVerzinsung(berechnungsdatum, berechnungsdatum, forderung.Betrag, forderung.Zinssatz, True, zinsmeth, zeitraum, False)
            End If

            result += zinsergebnis.Ergebnis
        Next

        Return result
    End Function

    ''' <summary>
    ''' An item bears interest on a date if it has a Zinsdatum, is not interest-free, has at least
    ''' half a cent, has started, and has not ended. A zero rate excludes only Netto, P360 and
    ''' ActACt; other kinds pass with a zero rate. Example: Zinsende 31.03 checked on 31.03 counts
    ''' only with the extra-day setting.
    ''' </summary>
    Private Function IsVerzinslichAm(hfSatz As ClsFokoHfSatz, berechnungsdatum As Date) As Boolean
        If Not hfSatz.Zinsdatum.HasValue Then Return False
        If hfSatz.Zinskennung = Zinsart.Zinsfrei Then Return False

        If hfSatz.Zinssatz = 0 AndAlso (hfSatz.Zinskennung = Zinsart.Netto OrElse hfSatz.Zinskennung = Zinsart.P360 OrElse hfSatz.Zinskennung = Zinsart.ActACt) Then
            Return False
        End If

        If hfSatz.Betrag < 0.004999999999999 Then Return False
        If berechnungsdatum < hfSatz.Zinsdatum.Value Then Return False
        If hfSatz.Zinsende.HasValue Then
            Dim zinsende = hfSatz.Zinsende.Value
            Dim zinstagZusaetzlich = _ZvSettings.Values.FokoZinstagZusaetzlich
            If zinsende < berechnungsdatum OrElse zinstagZusaetzlich = False AndAlso zinsende = berechnungsdatum Then Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Unlike the core loop, which throws on a missing start posting, this wrapper and the two
    ''' below return 0. They pass -1 so items of all debtors are summed.
    ''' </summary>
    Private Function BerechneHfZinsbetrag(fokoView As FokoVm, startBuchung As ClsFokoBuchung, buchung As ClsFokoBuchung, zeilenweiseZinsausgabe As Boolean) As Double
        If startBuchung Is Nothing Then Return 0
        Return BerechneHfSatzZinsen(fokoView, _hfSätze, startBuchung, buchung, zeilenweiseZinsausgabe, -1)
    End Function

    Private Function BerechneDynamischenZinsbetrag(fokoView As FokoVm, startBuchung As ClsFokoBuchung, buchung As ClsFokoBuchung, zeilenweiseZinsausgabe As Boolean) As Double
        If startBuchung Is Nothing Then Return 0
        Return BerechneHfSatzZinsen(fokoView, _dynamischeZinsforderungen, startBuchung, buchung, zeilenweiseZinsausgabe, -1)
    End Function

    ''' <summary>
    ''' Passing _kosten as the collection is what enables the per-debtor cost-interest booking in
    ''' the core loop.
    ''' </summary>
    Private Function BerechneSummeKostenzinsen(fokoView As FokoVm, startBuchung As ClsFokoBuchung, buchung As ClsFokoBuchung, schuldner As Integer, zeilenweiseZinsausgabe As Boolean) As Double
        If startBuchung Is Nothing Then Return 0
        Return BerechneHfSatzZinsen(fokoView, _kosten, startBuchung, buchung, zeilenweiseZinsausgabe, schuldner)
    End Function

    ''' <summary>
    ''' Prüfung, ob ab der Buchung mit der laufenden Summe als Forderung Zinsen angefallen sind, die zu aktualisieren sind
    ''' </summary>
    ''' <param name="clsForderung">die Forderung</param>
    ''' <param name="abDatum">der Beginn des Zinslaufes</param>
    Private Function CheckZeitraumZinsenBisHeute(clsForderung As ClsFokoHfSatz, abDatum As Date) As Boolean
        ' True when the item has no end or its interest starts no later than its end.
        Return (Not clsForderung.Zinsende.HasValue OrElse abDatum <= clsForderung.Zinsende.Value)
    End Function

    ''' <summary>
    ''' Aktualisierung der Zeiten, welche im Feld Zinsen bis heute ausgewiesen werden
    ''' </summary>
    ''' <param name="abDatum">Minimales Datum mit anstehenden Zinsen. Falls nothing, wird nur das bis-Datum berücksichtigt</param>
    ''' <param name="bisDatum">Bis-Datum der Zinsen, entspricht ca. dem Buchungsdatum</param>
    Private Sub AktualisiereZeitraumFuerZinsenBisHeute(abDatum As Date?, bisDatum As Date?)
        ' Keeps the earliest start and the latest end seen since BerechneZinsenBisDatum cleared
        ' them. A missing bisDatum compares as Date.MinValue, so it never replaces a stored end.
        If abDatum.HasValue Then
            If Not _recalcState.ZinsBeginnZinsenBisHeute.HasValue OrElse abDatum < _recalcState.ZinsBeginnZinsenBisHeute Then
                _recalcState.ZinsBeginnZinsenBisHeute = abDatum
            End If
        End If

        If bisDatum.GetValueOrDefault > _recalcState.ZinsEndeZinsenBisHeute.GetValueOrDefault Then
            _recalcState.ZinsEndeZinsenBisHeute = bisDatum
        End If
    End Sub

    ''' <summary>
    ''' The clear-then-set order matters: the period is cleared and _zinsenBisDatum is set before
    ''' RecalcBuchung, so that the core loop collects the period, and the flag is cleared
    ''' afterwards. Without maxDatum, the target date is the later of LetztesBuchungsdatum and
    ''' today.
    ''' </summary>
    Private Sub BerechneZinsenBisDatum(modus As FokoStatusEnum, buchung As ClsFokoBuchung, fokoView As FokoVm, maxDatum As Date?, Optional lfdZinsbetrag As Double = 0R)
        If buchung Is Nothing Then Exit Sub

        ' Works on a clone so the real posting keeps its date, text and type.
        Dim virtuelleBuchung = DirectCast(buchung.Clone, ClsFokoBuchung)
        Dim maxDatumX As Date = If(maxDatum.HasValue, maxDatum.GetValueOrDefault, DateUtils.MaxByDate(LetztesBuchungsdatum, Today))

        _zinsenBisDatum = True
        _recalcState.ZinsBeginnZinsenBisHeute = Nothing
        _recalcState.ZinsEndeZinsenBisHeute = Nothing

        ' Uses the posting's date, or LetztesBuchungsdatum when it has none.
        Dim buchungsdatum As Date = If(virtuelleBuchung.Buchungsdatum, LetztesBuchungsdatum)

        'Werden automatisch angestoßene Zinsen berechnet, so wird evtl. das letzte Buchungsdatum des Foko aufs Realdatum gesetzt um somit auch die Zinsen bis heute aufnehmen zu können.
        If Not virtuelleBuchung.Buchungsdatum.HasValue OrElse LetztesBuchungsdatum.Date > _vorgängerbuchung.Buchungsdatum.Value.Date Then
            ' Moving the predecessor's date forward makes the virtual posting's interest start at
            ' the last posting date.
            _vorgängerbuchung.Buchungsdatum = LetztesBuchungsdatum
        End If

        ' The virtual posting is only created when the posting is not dated after the target date.
        If buchungsdatum <= maxDatumX Then
            virtuelleBuchung.Storniert = False
            virtuelleBuchung.Buchungsdatum = maxDatumX
            virtuelleBuchung.Buchungstext = String.Empty
            virtuelleBuchung.Rechnungsnummer = String.Empty
            virtuelleBuchung.Buchungsart = BuchungsartEnum.VirtuelleZinsberechnung
            RecalcBuchung(virtuelleBuchung, fokoView)

            ' Text and amount are filled in only in notice mode or with a view; lfdZinsbetrag is
            ' added on top of the computed amount.
            If modus.IsBescheid OrElse fokoView IsNot Nothing Then
                HokusPokusZinsenddatumMagie_xxxRenameXXX(maxDatumX)
                _recalcState.Betrag += lfdZinsbetrag

                virtuelleBuchung.Buchungstext = _recalcState.Text
                virtuelleBuchung.Betrag = _recalcState.Betrag
            End If

            If fokoView IsNot Nothing Then
                UpdateBuchungszeile(modus, virtuelleBuchung, fokoView)
                If _ZinsberechnungZeilenweiseAusweisen Then UpdateZinszeilen(fokoView)
            End If
        End If

        _zinsenBisDatum = False

        ' The total is recomputed even when no virtual posting was created, with commercial
        ' rounding.
        Dim gesamtsumme = (_recalcState.Hauptforderung + _recalcState.HfZinsen) + (_recalcState.Kosten + _recalcState.Kostenzinsen)
        _summe.Gesamtforderung = _raMain.RARundeKaufm(gesamtsumme)
    End Sub

    ''' <summary>
    ''' Menschenlesbare Ausgabe der Zinsenzeiträume: vom-bis
    ''' Berücksichtigung bankenkonformer Jahresberechnung, u.U. 30 Tage für Februar
    ''' </summary>
    Private Sub HokusPokusZinsenddatumMagie_xxxRenameXXX(datum As Date)
        ' The end date shown is datum itself with the extra interest day, otherwise the day
        ' before.
        Dim forderungsDatum = If(_ZvSettings.Values.FokoZinstagZusaetzlich, datum, datum.AddDays(-1))
        Dim text = forderungsDatum.ToString("dd.MM.yyyy")

        'Siehe TFS-12348
        If _ZvSettings.Values.FokoZinsenBankenmethode AndAlso forderungsDatum.Month = 2 Then
            If _ZvSettings.Values.FokoZinstagZusaetzlich Then
                If Left(text, 2) = "28" Then
                    text = "29" + Mid(text, 3)
                ElseIf Left(text, 2) = "29" Then
                    text = "30" + Mid(text, 3)
                End If
            ElseIf _ZvSettings.Values.FokoZinsenFebruar30Tage Then
                If Date.IsLeapYear(forderungsDatum.Year) Then
                    If Left(text, 2) = "29" Then text = "30" + Mid(text, 3)
                Else
                    If Left(text, 2) = "28" Then text = "30" + Mid(text, 3)
                End If
            End If
        End If

        ' Without a period from the core loop, the end defaults to forderungsDatum.
        If _recalcState.ZinsEndeZinsenBisHeute Is Nothing Then _recalcState.ZinsEndeZinsenBisHeute = forderungsDatum

        _recalcState.Text = "Zinsen"

        ' In line-by-line mode the rows carry the periods, so the text stays "Zinsen".
        If _ZinsberechnungZeilenweiseAusweisen Then Exit Sub
        ' Without a collected start, the period begins at the predecessor's date.
        If _recalcState.ZinsBeginnZinsenBisHeute Is Nothing Then _recalcState.ZinsBeginnZinsenBisHeute = _vorgängerbuchung.Buchungsdatum
        ' An end equal to today is replaced by the February-adjusted text if it parses as a date;
        ' under the banking method, an unparseable text falls back to forderungsDatum.
        If _recalcState.ZinsEndeZinsenBisHeute Is Nothing OrElse _recalcState.ZinsEndeZinsenBisHeute = Date.Today Then _recalcState.ZinsEndeZinsenBisHeute = If(_ZvSettings.Values.FokoZinsenBankenmethode AndAlso Not _raMain.RAIsDatum(text), forderungsDatum, CDate(text))
        ' Example result: "Zinsen vom 01.03.2023 bis 30.03.2023"; a missing date leaves its slot
        ' empty.
        _recalcState.Text &= String.Format(" vom {0} bis {1}", _recalcState.ZinsBeginnZinsenBisHeute?.ToString("dd.MM.yyyy"), _recalcState.ZinsEndeZinsenBisHeute?.ToString("dd.MM.yyyy"))
    End Sub

    ''' <summary>
    ''' Runs only with a view and with dated posting and predecessor.
    ''' </summary>
    Private Sub BerechneZinsenBisBuchung(modus As FokoStatusEnum, buchung As ClsFokoBuchung, fokoView As FokoVm)
        If fokoView Is Nothing Then Exit Sub
        If buchung.Buchungsdatum.HasValue = False OrElse _vorgängerbuchung Is Nothing OrElse _vorgängerbuchung.Buchungsdatum.HasValue = False Then Exit Sub

        ' AndAlso binds tighter than OrElse. The condition is true for a payment settled in order
        ' of own accounts with no main-claim number (-1), or for any posting not dated before its
        ' predecessor.
        If buchung.Buchungsart = BuchungsartEnum.ZahlungAllgemein AndAlso buchung.Zahlungsverteilung = Zahlungsverteilung.ZahlungsverrechnungAmAblaufEigenkonten AndAlso _recalcState.HfNummerZahlungsverteilung = -1 OrElse
           buchung.Buchungsdatum.Value.Date >= _vorgängerbuchung.Buchungsdatum.Value.Date Then

            Dim virtuelleBuchung = DirectCast(buchung.Clone, ClsFokoBuchung)

            virtuelleBuchung.Buchungstext = String.Empty
            virtuelleBuchung.Buchungsart = BuchungsartEnum.VirtuelleZinsberechnung
            virtuelleBuchung.Storniert = False
            RecalcBuchung(virtuelleBuchung, fokoView)

            ' The recalculated clone becomes the predecessor, so the next interest period starts
            ' at its date.
            _vorgängerbuchung = DirectCast(virtuelleBuchung.Clone, ClsFokoBuchung)

            ' Rows are shown only when interest is shown before a credit.
            If fokoView IsNot Nothing AndAlso _ZinsberechnungVorGutschrift Then
                UpdateBuchungszeile(modus, virtuelleBuchung, fokoView)
                UpdateZinszeilen(fokoView)
            End If

            ' A non-zero amount fixes the running number.
            If _recalcState.Betrag <> 0 Then _recalcState.LfdNummerStatic = True
        End If
    End Sub

    ''' <summary>
    ''' Each of the view helpers below returns without effect when no view is passed.
    ''' </summary>
    Private Sub AddTextzeile(fokoView As FokoVm, buchung As ClsFokoBuchung)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddTextzeile(_formatter, _recalcState, buchung)
    End Sub

    Private Sub AddForderungsbezeichnung(fokoView As FokoVm, buchung As ClsFokoBuchung)
        If fokoView Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(buchung.Forderungsbezeichnung) Then Exit Sub
        fokoView.AddForderungsbezeichnung(_formatter, _recalcState, buchung.Forderungsbezeichnung)
    End Sub

    Private Sub AddInfozeile(fokoView As FokoVm, buchungstext As String)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddInfozeile(_formatter, buchungstext)
    End Sub

    Private Sub AddZeilenweiseZahlungsverrechnung(fokoView As FokoVm, betrag As Double, schuldner As Integer, verrechnung As String, Optional schuldnerAusgeben As Boolean = True)
        If fokoView Is Nothing Then Exit Sub
        If Not _ZahlungsverrechnungZeilenweiseAusweisen Then Exit Sub
        ' With a single debtor the debtor is never printed, whatever the caller asked.
        If Stammdaten.Schuldner.Count = 1 Then
            schuldnerAusgeben = False
        End If
        fokoView.AddZeilenweiseZahlungsverrechnung(_formatter, betrag, schuldner, verrechnung, schuldnerAusgeben)
    End Sub

    Private Sub AddZinszeilen(fokoView As FokoVm, zinsResult As Financial.Zinsergebnis, hf As ClsFokoHfSatz)
        If fokoView Is Nothing Then Exit Sub
        ' With the extra-day setting, the first row's start moves one day unless ZinstagPlus is 1.
        ' Example: ZinstagPlus 0 gives a shift of 1, ZinstagPlus 1 gives 0; without the setting
        ' the shift is 0.
        Dim datumsVerschiebung As Integer = If(_ZvSettings.Values.FokoZinstagZusaetzlich, 1 - hf.ZinstagPlus, 0)

        ' With no partial results, one row covers the whole result; otherwise each part gets a
        ' row.
        If zinsResult.Teilergebnisse.Count = 0 Then
            Dim zeitraumStart = GetStartDatumZinszeitraum(zinsResult.Zeitintervall, datumsVerschiebung)
            AddZinszeile(fokoView, zeitraumStart, zinsResult.Zeitintervall.Value, zinsResult.Zinstage, hf.Betrag, zinsResult.Zinssatz, zinsResult.Ergebnis, hf.Zinskennung)
        Else
            For Each teilergebnis In zinsResult.Teilergebnisse
                Dim zeitraumStart = GetStartDatumZinszeitraum(teilergebnis.Zeitintervall, datumsVerschiebung)
                AddZinszeile(fokoView, zeitraumStart, teilergebnis.Zeitintervall.Value, teilergebnis.Zinstage, hf.Betrag, teilergebnis.Zinssatz, teilergebnis.Ergebnis, hf.Zinskennung)
                ' Only the first partial row is shifted.
                datumsVerschiebung = 0
            Next
        End If
    End Sub

    ''' <summary>
    ''' Start is the interval start plus the shift. Under the banking method, a shifted start on the
    ''' 31st moves one more day. Example: 30.03 plus 1 gives 31.03, then 01.04.
    ''' </summary>
    Private Function GetStartDatumZinszeitraum(intervall As KeyValuePair(Of Date, Date), datumsVerschiebung As Integer) As Date
        Dim dStartDatum As Date = intervall.Key.AddDays(datumsVerschiebung)
        If _ZvSettings.Values.FokoZinsenBankenmethode Then
            If dStartDatum.Date.Day = 31 AndAlso datumsVerschiebung = 1 Then
                dStartDatum = dStartDatum.AddDays(1)
            End If
        End If

        Return dStartDatum
    End Function

    Private Sub AddZinszeile(fokoView As FokoVm, startDatum As Date, endDatum As Date, zinstage As Integer, hfBetrag As Double, hfZins As Double, zinsbetrag As Double, zinsart As Zinsart)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddZinszeile(_formatter, startDatum, endDatum, zinstage, hfBetrag, hfZins, zinsbetrag, zinsart)
    End Sub

    Private Sub AddZahlung(fokoView As FokoVm, buchung As ClsFokoBuchung)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddZahlung(_formatter, buchung)
    End Sub

    Private Sub AddZahlungsInfo(fokoView As FokoVm, text As String, betrag As Double)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddZahlungsinfo(_formatter, text, betrag)
    End Sub

    Private Sub AddZahlungssumme(fokoView As FokoVm, text As String, betrag As Double, addEmptyRow As Boolean)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddZahlungssumme(_formatter, text, betrag, addEmptyRow)
    End Sub

    Private Sub AddBuchung(fokoView As FokoVm, lfdDatum As Boolean, buchung As ClsFokoBuchung)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddBuchung(_formatter, _recalcState, lfdDatum, _stammdaten.EinzelkostenSchuldner, buchung)
    End Sub

    ''' <summary>
    ''' Calls the view's parameterless AddZinszeilen after a recalculation; nothing happens without
    ''' a view.
    ''' </summary>
    Private Sub UpdateZinszeilen(fokoView As FokoVm)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddZinszeilen()
    End Sub

    Private Sub UpdateZahlungszeilen(fokoView As FokoVm)
        If fokoView Is Nothing Then Exit Sub
        fokoView.AddZeilenweiseZahlungsverrechnung()
    End Sub
End Class
End Namespace
