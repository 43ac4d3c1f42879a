' Books a payment against interest-bearing costs, builds the cost totals that such payments later
' draw down, maps booking keys to display texts, finds neighbouring bookings and reads the
' interest method from the settings. AddKostenSummen adds each cost booking to _kosten, _summe,
' _recalcState and the per-debtor EinzelkostenSchuldner entries.
' VerbucheZahlungAufVerzinslicheKosten reduces those same balances, writes a ledger line through
' AddZeilenweiseZahlungsverrechnung and passes the rest to VerbucheZahlungAufKosten, so costs must
' be summed before payments are booked against them. The payment method changes its ByRef betrag
' and verteilung, so the caller sees the amount still unbooked and whether distribution has moved
' on to zvUnverzinslich.
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Core.ZvTypes
Imports Selvolio.ZV.Settings
Imports Selvolio.ZV.UI.ViewModel
Imports selvolio.zv.Akten
Imports selvolio.math.Financial

Namespace Foko


    ''' <summary>
    ''' Forderungskonto 
    ''' </summary>
    Partial Public Class Forderungskonto
        Implements ICloneable



        ''' <summary>
        ''' Acts only for zvFolgeForderung and zvAutomatisch; any other distribution leaves every
        ''' balance and ByRef argument unchanged. A verrechnungsSchuldner of 0 means the joint
        ''' balances in _recalcState, and a value above 0 is an index into EinzelkostenSchuldner. In
        ''' each branch basis-rate costs are drawn down before fixed-rate costs, and each step only
        ''' runs while both the balance and the remaining betrag are at least 0.005.
        ''' </summary>
        Private Sub VerbucheZahlungAufVerzinslicheKosten(fokoView As FokoVm, ByRef zahlungsdatum As Date, ByRef betrag As Double, ByRef verteilung As Zahlungsverteilung, ByRef verrechnungsSchuldner As Integer)
            ' Text used for every ledger line written by this method.
            Dim lText As String = "verzinsliche Kosten"
            Dim noch As Double
            Dim Betrag1 As Double
            Select Case verteilung
                Case Zahlungsverteilung.zvFolgeForderung, Zahlungsverteilung.zvAutomatisch
                    Betrag1 = betrag
                    ' The follow-up-claim adjustment only runs when the Jahrgang of _ZvAktennummer
                    ' is above 86 or below 70.
                    If _ZvAktennummer.Jahrgang > 86 OrElse _ZvAktennummer.Jahrgang < 70 Then
                        If verteilung = Zahlungsverteilung.zvFolgeForderung Then
                            ' noch is the part of Kosten that is not joint interest-bearing, less
                            ' the individual costs of the debtors. Example: Kosten 100, joint
                            ' fixed 30 and joint basis 20 give noch 50; if debtor 1 holds 10 of
                            ' unverzinsliche costs, noch becomes 40.
                            noch = _recalcState.Kosten - _recalcState.GesamtschuldnerischeFestVerzinslicheKosten - _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                            If verrechnungsSchuldner = 0 AndAlso _stammdaten.EinzelkostenSchuldner.Count > 1 Then
                                ' The loop starts at index 1, so the entry at index 0 is never
                                ' subtracted.
                                For i As Integer = 1 To _stammdaten.EinzelkostenSchuldner.Count - 1
                                    noch -= _stammdaten.EinzelkostenSchuldner(i).UnverzinslicheKosten
                                    noch -= _stammdaten.EinzelkostenSchuldner(i).VerzinslicheKosten
                                    noch -= _stammdaten.EinzelkostenSchuldner(i).Basiskosten
                                Next i
                            End If
                            ' Values below 0.005, negative ones included, count as zero, here and
                            ' in every threshold test below.
                            If noch < 0.004999999999999 Then noch = 0
                            Betrag1 -= noch
                            If Betrag1 < 0.004999999999999 Then Betrag1 = 0
                        End If

                    End If
                    '-- Verrechnung der Einzelkosten abziehen 
                    If _stammdaten.Schuldner.Count > 1 Then
                        ' A negative verrechnungsSchuldner matches neither case, so nothing is
                        ' booked for it.
                        Select Case verrechnungsSchuldner
                            Case Is > 0
                                ' Betrag1 keeps the balance before the reduction, so that when the
                                ' payment is larger the whole remaining balance can be logged.
                                Betrag1 = _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).Basiskosten
                                '-- Basiskosten
                                If Betrag1 > 0.004999999999999 AndAlso betrag > 0.004999999999999 Then
                                    ' The full payment is subtracted first, and a negative result
                                    ' shows that it covered the balance. Example: Basiskosten 30
                                    ' and betrag 50 give -20, so Kosten drops by 30, a line for 30
                                    ' is written and Basiskosten is set to 0.
                                    _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).Basiskosten -= betrag
                                    If _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).Basiskosten < 0 Then
                                        _recalcState.Kosten -= Betrag1
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag1, verrechnungsSchuldner, lText, True)
                                        _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).Basiskosten = 0
                                        ' Once the basis costs are covered, automatic distribution
                                        ' continues with the non-interest-bearing costs.
                                        If verteilung = Zahlungsverteilung.zvAutomatisch Then
                                            verteilung = Zahlungsverteilung.zvUnverzinslich
                                        End If
                                    Else
                                        _recalcState.Kosten -= betrag
                                        AddZeilenweiseZahlungsverrechnung(fokoView, betrag, verrechnungsSchuldner, lText, True)
                                    End If
                                    ' VerbucheZahlungAufKosten returns the amount it did not use,
                                    ' and this becomes betrag, which decides whether the
                                    ' fixed-rate step below runs. It is called with True after
                                    ' basis-rate costs and with False after fixed-rate costs.
                                    betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, False, verrechnungsSchuldner, True)
                                End If
                                ' The fixed-rate costs of the same debtor are handled the same way
                                ' as the basis costs above.
                                Betrag1 = _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).VerzinslicheKosten
                                If Betrag1 > 0.004999999999999 AndAlso betrag > 0.004999999999999 Then
                                    _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).VerzinslicheKosten -= betrag
                                    If _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).VerzinslicheKosten < 0 Then
                                        _recalcState.Kosten -= Betrag1
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag1, verrechnungsSchuldner, lText, True)
                                        _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).VerzinslicheKosten = 0
                                        ' The switch to zvUnverzinslich only happens when this
                                        ' debtor's basis costs are used up as well.
                                        If verteilung = Zahlungsverteilung.zvAutomatisch AndAlso _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).Basiskosten <= 0 Then
                                            verteilung = Zahlungsverteilung.zvUnverzinslich
                                        End If
                                    Else
                                        _recalcState.Kosten -= betrag
                                        AddZeilenweiseZahlungsverrechnung(fokoView, betrag, verrechnungsSchuldner, lText, True)
                                    End If
                                    betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, False, verrechnungsSchuldner, False)
                                    ' Leaves the Select only after a fixed-rate booking. If it is
                                    ' skipped, control simply falls to the end of the case.
                                    Exit Select
                                End If

                            ' Joint debt where there are several debtors; the joint balances in
                            ' _recalcState are reduced.
                            Case 0
                                If _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten > 0.004999999999999 AndAlso betrag > 0.004999999999999 Then
                                    ' noch is Kosten without the joint basis costs, so Kosten can
                                    ' be rebuilt from noch plus whatever basis cost remains.
                                    ' Example: Kosten 100, basis 30 and betrag 10 leave basis 20
                                    ' and Kosten 90; betrag 50 instead sets basis to 0 and Kosten
                                    ' to 70.
                                    noch = _recalcState.Kosten - _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                                    Betrag1 = _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                                    _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten -= betrag
                                    If _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten < 0 Then
                                        ' Fall: Basiskosten sind komplett abgedeckt
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag1, verrechnungsSchuldner, lText, True)
                                        _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten = 0
                                        _recalcState.Kosten = noch
                                        ' Automatic distribution moves to non-interest-bearing
                                        ' costs as soon as the joint basis costs are covered.
                                        If verteilung = Zahlungsverteilung.zvAutomatisch Then verteilung = Zahlungsverteilung.zvUnverzinslich
                                    Else
                                        ' Fall: Basiskosten sind nicht komplett abgedeckt
                                        _recalcState.Kosten = noch + _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                                        AddZeilenweiseZahlungsverrechnung(fokoView, betrag, verrechnungsSchuldner, lText, True)
                                    End If
                                    betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, False, verrechnungsSchuldner, True)
                                End If
                                ' Joint fixed-rate costs are only reached while some betrag is
                                ' left after the basis step.
                                If _recalcState.GesamtschuldnerischeFestVerzinslicheKosten > 0.004999999999999 AndAlso betrag > 0.004999999999999 Then
                                    noch = _recalcState.Kosten - _recalcState.GesamtschuldnerischeFestVerzinslicheKosten
                                    Betrag1 = _recalcState.GesamtschuldnerischeFestVerzinslicheKosten
                                    _recalcState.GesamtschuldnerischeFestVerzinslicheKosten -= betrag   'k195
                                    If _recalcState.GesamtschuldnerischeFestVerzinslicheKosten < 0 Then
                                        ' Fall: Festverzinsliche Kosten sind komplett abgedeckt
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag1, verrechnungsSchuldner, lText, True)
                                        _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = 0
                                        _recalcState.Kosten = noch
                                        ' In this branch the switch after fixed-rate costs also
                                        ' requires that the joint basis costs are exhausted.
                                        If verteilung = Zahlungsverteilung.zvAutomatisch AndAlso _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten <= 0 Then
                                            verteilung = Zahlungsverteilung.zvUnverzinslich
                                        End If
                                    Else
                                        ' Fall: Festverzinsliche Kosten sind nicht komplett abgedeckt
                                        _recalcState.Kosten = noch + _recalcState.GesamtschuldnerischeFestVerzinslicheKosten
                                        AddZeilenweiseZahlungsverrechnung(fokoView, betrag, verrechnungsSchuldner, lText, True)
                                    End If
                                    betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, False, verrechnungsSchuldner, False)
                                    Exit Select
                                End If
                        End Select
                    Else
                        ' Single debtor: the joint balances are drawn down the same way as in Case
                        ' 0, but the ledger lines and the rest booking always use debtor 0.
                        If _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten > 0.004999999999999 AndAlso betrag > 0.004999999999999 Then
                            noch = _recalcState.Kosten - _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                            Betrag1 = _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                            _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten -= betrag
                            If _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten < 0 Then
                                ' Fall: Basiskosten sind komplett abgedeckt
                                AddZeilenweiseZahlungsverrechnung(fokoView, Betrag1, 0, lText, True)
                                _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten = 0
                                _recalcState.Kosten = noch
                                ' Here the switch after covering basis costs waits until the
                                ' fixed-rate costs are also used up. After fixed-rate costs
                                ' (further down) it switches without that check.
                                If verteilung = Zahlungsverteilung.zvAutomatisch AndAlso _recalcState.GesamtschuldnerischeFestVerzinslicheKosten <= 0 Then
                                    verteilung = Zahlungsverteilung.zvUnverzinslich
                                End If
                            Else
                                ' Fall: Basiskosten sind nicht komplett abgedeckt
                                _recalcState.Kosten = noch + _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                                AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, lText, True)
                            End If
                            betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, False, 0, True)
                        End If
                        If _recalcState.GesamtschuldnerischeFestVerzinslicheKosten > 0.004999999999999 AndAlso betrag > 0.004999999999999 Then
                            noch = _recalcState.Kosten - _recalcState.GesamtschuldnerischeFestVerzinslicheKosten
                            Betrag1 = _recalcState.GesamtschuldnerischeFestVerzinslicheKosten
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten -= betrag   'k195
                            If _recalcState.GesamtschuldnerischeFestVerzinslicheKosten < 0 Then
                                ' Fall: Festverzinsliche Kosten sind komplett abgedeckt
                                AddZeilenweiseZahlungsverrechnung(fokoView, Betrag1, 0, lText, True)
                                _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = 0
                                _recalcState.Kosten = noch
                                If verteilung = Zahlungsverteilung.zvAutomatisch Then
                                    verteilung = Zahlungsverteilung.zvUnverzinslich
                                End If
                            Else
                                ' Fall: Festverzinsliche Kosten sind nicht komplett abgedeckt
                                _recalcState.Kosten = noch + _recalcState.GesamtschuldnerischeFestVerzinslicheKosten
                                AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, lText, True)
                            End If
                            ' The unbooked rest goes back to the caller through the ByRef betrag.
                            betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, False, 0, False)
                        End If

                    End If
            End Select

        End Sub


        '''<summary>
        ''' Zur Buchung werden Kostensumme und Anzahl der Hebungen summiert
        '''</summary>
        '''<seealso cref="Forderungskonto.Add"/>
        Private Sub AddKostenSummen(ByVal buchung As ClsFokoBuchung)
            ' Turns one cost booking into a ClsFokoHfSatz for _kosten and adds its amount to the
            ' totals in _summe, the per-debtor EinzelkostenSchuldner entries and the joint
            ' interest-bearing balances in _recalcState, which
            ' VerbucheZahlungAufVerzinslicheKosten later reduces.
            Dim lBetrag As Double
            Dim lHebungen As Double
            Dim lEinzel As ClsFokoEinzelkostenSchuldner
            Dim lVerzinsliche_Kosten As Boolean
            Dim lFestgesetzte_Kosten As Boolean
            Dim lSchuldnerZuordnung As Integer
            Dim anzSch As Integer
            Dim lHfSatz As ClsFokoHfSatz

            anzSch = _stammdaten.EinzelkostenSchuldner.Count
            ' A SchuldnerZuordnung larger than the number of EinzelkostenSchuldner entries falls
            ' back to 0, the joint assignment. A value equal to the count is kept.
            lSchuldnerZuordnung = If(buchung.SchuldnerZuordnung <= anzSch, buchung.SchuldnerZuordnung, 0)
            lFestgesetzte_Kosten = buchung.Buchungsart = BuchungsartEnum.FestgesetzteKosten
            lVerzinsliche_Kosten = buchung.IsVerzinslich()

            ' LfdHfSollstellung and LfdHfNummer take the numeric values of Berechnungsgrundlage
            ' and Buchungsart.
            lHfSatz = New ClsFokoHfSatz(buchung)
            With lHfSatz
                .SchuldnerZuordnung = lSchuldnerZuordnung
                .LfdHfSollstellung = CType(buchung.Berechnungsgrundlage, Integer)
                .LfdHfNummer = CType(buchung.Buchungsart, Integer)
                .ZinstagPlus = 1
                .Zinskennung = buchung.GetZinskennungFromZinsart()

                ' Festgesetzte costs with a zero rate are booked at the basis rate. Zinsart
                ' becomes "D" only for a Buchungsdatum on or after
                ' FestgesetzteKostenBasiszinsDatum, and otherwise empty. Without a Buchungsdatum,
                ' Zinsart keeps the value the constructor gave it.
                If lFestgesetzte_Kosten AndAlso .Zinssatz = 0 Then
                    ' Basiszinssatz
                    .Zinskennung = Zinsart.basiszins
                    If buchung.Buchungsdatum IsNot Nothing Then
                        .Zinsart = If(CType(buchung.Buchungsdatum >= ZvConsts.FestgesetzteKostenBasiszinsDatum, Boolean?), "D", String.Empty)
                    End If
                End If

                .TextZwischenZeileFuerMb = buchung.Forderungsbezeichnung
                .FokoBuchungstext = buchung.Buchungstext

            End With

            ' A negative SummeHauptforderungen is an overpaid principal, and it absorbs the cost
            ' first. Example: -40 against 100 leaves lBetrag 60 and the sum 0; -150 against 100
            ' leaves lBetrag 0 and the sum -50. Hauptforderung in _recalcState is then set to
            ' match.
            lBetrag = buchung.Betrag
            If _summe.SummeHauptforderungen < 0 Then
                If -_summe.SummeHauptforderungen >= lBetrag Then
                    _summe.SummeHauptforderungen += lBetrag
                    lBetrag = 0
                Else
                    lBetrag += _summe.SummeHauptforderungen
                    _summe.SummeHauptforderungen = 0
                End If
                _recalcState.Hauptforderung = _summe.SummeHauptforderungen
            End If
            ' _kosten and every later total use the reduced amount, not buchung.Betrag.
            lHfSatz.Betrag = lBetrag
            _kosten.Add(lHfSatz)

            ' The Anfangswert totals use the unreduced buchung.Betrag, and festgesetzte costs
            ' count as interest-bearing here even when IsVerzinslich is false.
            If lVerzinsliche_Kosten Or buchung.Buchungsart = BuchungsartEnum.FestgesetzteKosten Then
                _summe.SummeVerzinslicheKostenAnfangswert += buchung.Betrag
            Else
                _summe.SummeUnverzinslicheKostenAnfangswert += buchung.Betrag
            End If

            ' Per-debtor entries are only kept when there is more than one entry and the booking
            ' is assigned to a particular debtor.
            If _stammdaten.EinzelkostenSchuldner.Count > 1 AndAlso lSchuldnerZuordnung > 0 Then
                If Not lVerzinsliche_Kosten Then
                    lEinzel = _stammdaten.EinzelkostenSchuldner(lSchuldnerZuordnung)
                    ' Hebungen is a credit the debtor already has, and it is set against new
                    ' costs. Example: Hebungen 20 against a cost of 50 gives 30 and clears
                    ' Hebungen; against a cost of 10 it gives -10, so 10 stays in Hebungen and the
                    ' costs are set to 0.
                    If lEinzel.Hebungen = 0 Then
                        lEinzel.UnverzinslicheKosten += lBetrag
                    Else
                        lHebungen = lEinzel.Hebungen
                        lEinzel.UnverzinslicheKosten = lEinzel.UnverzinslicheKosten + lBetrag - lHebungen
                        If lEinzel.UnverzinslicheKosten < 0 Then
                            lEinzel.Hebungen = -_stammdaten.EinzelkostenSchuldner(lSchuldnerZuordnung).UnverzinslicheKosten
                            lEinzel.UnverzinslicheKosten = 0
                        Else
                            lEinzel.Hebungen = 0
                        End If
                    End If
                Else
                    lEinzel = _stammdaten.EinzelkostenSchuldner(lSchuldnerZuordnung)
                    If lEinzel.Hebungen = 0 Then
                        ' Zinsart "D" puts interest-bearing costs into Basiskosten, and any other
                        ' value puts them into VerzinslicheKosten. The same split decides between
                        ' the joint basis and fixed balances further down.
                        If buchung.Zinsart.Trim() = "D" Then
                            lEinzel.Basiskosten += lBetrag
                        Else
                            lEinzel.VerzinslicheKosten += lBetrag
                        End If
                    Else
                        lHebungen = lEinzel.Hebungen
                        If buchung.Zinsart.Trim() = "D" Then
                            lEinzel.Basiskosten = lEinzel.Basiskosten + lBetrag - lHebungen
                            If lEinzel.Basiskosten < 0 Then
                                lEinzel.Hebungen = -_stammdaten.EinzelkostenSchuldner(lSchuldnerZuordnung).Basiskosten
                                lEinzel.Basiskosten = 0
                            Else
                                lEinzel.Hebungen = 0
                            End If
                        Else
                            lEinzel.VerzinslicheKosten = lEinzel.VerzinslicheKosten + lBetrag - lHebungen
                            If lEinzel.VerzinslicheKosten < 0 Then
                                lEinzel.Hebungen = -_stammdaten.EinzelkostenSchuldner(lSchuldnerZuordnung).VerzinslicheKosten
                                lEinzel.VerzinslicheKosten = 0
                            Else
                                lEinzel.Hebungen = 0
                            End If
                        End If
                    End If
                End If
            End If

            ' Kosten grows by the reduced amount, and this is the balance the payment booking
            ' later draws down.
            _recalcState.Kosten += lBetrag
            ' Unlike the Anfangswert split above, only IsVerzinslich counts here, so festgesetzte
            ' costs without interest go to the non-interest-bearing total.
            If buchung.IsVerzinslich() Then
                _summe.SummeVerzinslicheKosten += lBetrag
            Else
                _summe.SummeUnverzinslicheKosten += lBetrag
            End If

            Select Case buchung.Buchungsart
                Case BuchungsartEnum.Gebühr
                    _summe.SummeRaKosten += lBetrag
                Case BuchungsartEnum.VerzinslicheGebühr
                    _summe.SummeRaKosten += lBetrag
                    ' The joint interest-bearing balances only grow for a single debtor, or for an
                    ' unassigned booking when there are several, and only when Zinssatz is
                    ' positive. Assigned costs were already put on the debtor's own entry above.
                    If (_stammdaten.Schuldner.Count = 1 OrElse (_stammdaten.Schuldner.Count > 1 AndAlso lSchuldnerZuordnung = 0)) AndAlso buchung.Zinssatz > 0 Then
                        If buchung.Zinsart.Trim() = "D" Then
                            _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten += lBetrag
                        Else
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten += lBetrag
                        End If
                    End If

                Case BuchungsartEnum.Auslagen
                    If (_stammdaten.Schuldner.Count = 1 OrElse (_stammdaten.Schuldner.Count > 1 AndAlso lSchuldnerZuordnung = 0)) AndAlso buchung.Zinssatz > 0 Then
                        If buchung.Zinsart.Trim() = "D" Then
                            _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten += lBetrag
                        Else
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten += lBetrag
                        End If
                    End If

                Case BuchungsartEnum.VorgerichtlicheKosten
                    _summe.SummeNebenforderungen += lBetrag
                    If (_stammdaten.Schuldner.Count = 1 OrElse (_stammdaten.Schuldner.Count > 1 AndAlso lSchuldnerZuordnung = 0)) AndAlso buchung.Zinssatz > 0 Then
                        If buchung.Zinsart.Trim() = "D" Then
                            _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten += lBetrag
                        Else
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten += lBetrag
                        End If
                    End If

                Case BuchungsartEnum.FestgesetzteKosten
                    ' Festgesetzte costs test IsVerzinslich instead of Zinssatz, so those switched
                    ' to the basis rate above are included.
                    If (_stammdaten.Schuldner.Count = 1 OrElse (_stammdaten.Schuldner.Count > 1 AndAlso lSchuldnerZuordnung = 0)) AndAlso lVerzinsliche_Kosten Then
                        If buchung.Zinsart.Trim() = "D" Then
                            _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten += lBetrag
                        Else
                            _recalcState.GesamtschuldnerischeFestVerzinslicheKosten += lBetrag
                        End If
                    End If

                Case BuchungsartEnum.SonstigeKosten
                    ' The Kostenart comes from the booking text. Auskunft costs count as
                    ' Nebenforderungen, and all other sonstige costs count as RA costs.
                    Dim kostenart As KostenartEnum = ClsFokoBuchung.GetKostenart(buchung.Buchungstext)
                    If kostenart = KostenartEnum.kaAuskunft Then
                        _summe.SummeNebenforderungen += lBetrag
                    Else
                        _summe.SummeRaKosten += lBetrag
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Maps a booking key to its display text. Key 10 yields an empty string and any unlisted
        ''' key yields an error marker. Fee texts depend on bBragoText, the number of creditors and,
        ''' for key 118, the Inkasso setting and the booking date.
        ''' </summary>
        Private Function GetFokoBuchungstext(Key As Integer, Optional ByRef bBragoText As Boolean = True,
                                                Optional ByRef dtBuchungsdatum As Date? = Nothing) As String
            Dim lText As String = String.Empty
            ' Because dtBuchungsdatum is ByRef, a caller passing an empty variable gets Today
            ' written back. The date is only read for key 118.
            If dtBuchungsdatum.HasValue = False Then dtBuchungsdatum = Today
            Select Case Key
                Case 0
                    lText = "Weitere Zinsford."
                Case 1
                    lText = "Zinsberechnung"
                Case 2
                    If bBragoText Then
                        ' With several creditors the fee texts cite the additional provision as
                        ' well.
                        If _stammdaten.AnzahlGläubiger > 1 Then
                            lText = "RA-Geb. §§ 57,6 I BRAGO"
                        Else
                            lText = "RA-Geb. § 57 BRAGO"
                        End If
                    Else
                        If _stammdaten.AnzahlGläubiger > 1 Then
                            lText = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 3309, 1008 VV RVG"
                        Else
                            lText = "RA-Geb. §§ 2 Abs. 2, 13 Nr. 3309 VV RVG"
                        End If
                        ' Only the non-BRAGO key 2 text changes its fee number, and only when
                        ' AktuelleMaßnahme contains "Zwangsver".
                        If AktuelleMaßnahme.Contains("Zwangsver") Then lText = Replace(lText, "3309", "3311")
                    End If
                Case 3
                    lText = "Auslagen"
                Case 4
                    lText = "Nebenforderung"
                Case 5
                    lText = "Zahlung/Gutschrift"
                Case 6
                    lText = "Hauptford."
                Case 7
                    lText = "Festgesetzte Kosten"
                Case 8
                    lText = "Zinsänderung"
                Case 9
                    lText = "Sonstige Kosten"
                Case 11
                    lText = "Forderungsreduzier."
                Case 12
                    lText = "Forderungserhöhung"
                Case 13
                    lText = "Kostenzinsen"
                Case 14
                    lText = "K-Zinsänd."
                Case 15
                    lText = "Zinsrückstand"
                Case 16
                    lText = "Kostenzinsen"
                Case 17
                    If bBragoText Then
                        If _stammdaten.AnzahlGläubiger > 1 Then
                            lText = "EV-Geb. §§ 57,6 I BRAGO"
                        Else
                            lText = "EV-Geb. § 57 BRAGO"
                        End If
                    Else
                        If _stammdaten.AnzahlGläubiger > 1 Then
                            lText = "EV-Geb. §§ 2 Abs. 2, 13 Nr. 3309 , 1008 VV RVG"
                        Else
                            lText = "EV-Geb. §§ 2 Abs. 2, 13 Nr. 3309 VV RVG"
                        End If
                    End If
                Case 19
                    lText = "Erlass"
                Case 118
                    ' With InkassoBuero set, key 118 ignores bBragoText and the date.
                    If _ZvSettings.Values.InkassoBuero Then
                        lText = "Inkassokosten"
                    Else
                        If bBragoText Then
                            'BRAGO
                            If _stammdaten.AnzahlGläubiger > 1 Then
                                lText = "RA-Geb. §§ 118,6 I BRAGO"
                            Else
                                lText = "RA-Geb. § 118 BRAGO"
                            End If
                        Else
                            ' A booking date after the literal in this condition selects the 2300
                            ' texts, and an earlier one selects the 2400 texts.
                            If dtBuchungsdatum.HasValue AndAlso dtBuchungsdatum.Value > #6/30/2006# Then
                                If _stammdaten.AnzahlGläubiger > 1 Then
                                    lText = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2300, 1008 VV RVG"
                                Else
                                    lText = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2300 VV RVG"
                                End If
                            Else
                                If _stammdaten.AnzahlGläubiger > 1 Then
                                    lText = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2400, 1008 VV RVG"
                                Else
                                    lText = "RA-Geb. §§ 2 Abs. 2, 13, 14 Nr. 2400 VV RVG"
                                End If
                            End If
                        End If
                    End If
                ' Key 10 deliberately leaves the empty string instead of falling to the error
                ' text.
                Case 10
                Case Else
                    lText = "!!! falscher Foko.Buchungsschlüssel !!!"
            End Select
            Return lText
        End Function

        ''' <summary>
        ''' Walks _buchungen from the given booking in the direction given by richtung. It returns
        ''' the first booking that passes both optional filters and meets the date condition, or
        ''' Nothing if no booking does.
        ''' </summary>
        Private Function GetNächsteBuchungMitBuchungsdatum(buchung As ClsFokoBuchung, richtung As SuchrichtungEnum, Optional statusFilter As BuchungsstatusEnum() = Nothing, Optional artFilter As BuchungsartEnum() = Nothing) As ClsFokoBuchung
            Dim buchungIndex As Integer = _buchungen.IndexOf(buchung)
            ' A booking that is not in _buchungen gives Nothing straight away.
            If buchungIndex < 0 Then Return Nothing
            Dim endBuchungsIndex As Integer = If(richtung = SuchrichtungEnum.Vorwärts, _buchungen.Count - 1, 0)

            ' The numeric value of richtung is the loop step, and the start index is included, so
            ' the given booking itself is tested first.
            For nextBuchungIndex As Integer = buchungIndex To endBuchungsIndex Step CInt(richtung)
                Dim nextBuchung As ClsFokoBuchung = _buchungen(nextBuchungIndex)
                ' A filter left as Nothing accepts every status or kind.
                If Not statusFilter Is Nothing AndAlso statusFilter.Contains(nextBuchung.Status) = False Then Continue For
                If Not artFilter Is Nothing AndAlso artFilter.Contains(nextBuchung.Buchungsart) = False Then Continue For
                ' A candidate is returned only when it has a Buchungsdatum and _vorgängerbuchung
                ' has one as well.
                If nextBuchung.Buchungsdatum IsNot Nothing AndAlso _vorgängerbuchung.Buchungsdatum IsNot Nothing Then
                    Return nextBuchung
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' The FokoZinsenBankenmethode setting selects the Bankenmethode; otherwise the
        ''' Tagzinsmethode is used.
        ''' </summary>
        Private Function GetZinsmethode() As TZinsmethode
            If _ZvSettings.Values.FokoZinsenBankenmethode = False Then
                Return TZinsmethode.Tagzinsmethode
            Else
                Return TZinsmethode.Bankenmethode
            End If
        End Function
    End Class
End Namespace
