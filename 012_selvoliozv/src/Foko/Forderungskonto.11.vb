Imports selvolio.zv.Const
Imports selvolio.zv.Kernel
Imports selvolio.zv.Classes
Imports selvolio.zv.Fokopositionen
Imports Selvolio.ZV.Kernel.MathFinance
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Kernel.DateOnlyExtensions

Namespace Foko
Partial Public Class Forderungskonto

    'interne Varible zur Darstellung der fakultativen Summenwerte

    ''' <summary>
    ''' Verbuchen von Zahlungen auf Kostenzinsen
    ''' </summary>
    ''' <param name="fokoView"></param>
    ''' <param name="betrag"></param>
    ''' <param name="zahlungsverteilung"></param>
    ''' <param name="verrechnungsschuldner"></param>
    ''' <param name="merkschuldner"></param>
    ''' <remarks>Die Verbuchung erfolgt NACH der Berechnung der aufgelaufenen Kostenzinsen und NACH Berechnung und Verrechnung von Einzelkosten und festverzinslichen Kosten.
    ''' Die noch vorhandenen Kostenzinsen beziehen sich also nur noch auf Basiszinsen. 
    ''' </remarks>
    ''' <history>
    ''' 26-01-2018 Überarbeitung Kostenzinsen aus ZV-919 / ZV-920
    ''' </history>

    Private Sub VerbucheZahlungAufKostenzinsen(ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByRef betrag As Double, ByRef zahlungsverteilung As Zahlungsverteilung, ByRef verrechnungsschuldner As Integer, ByRef merkschuldner As Integer)
        Dim lp As Integer
        Dim bfKoerper As Double = 0
        Dim bfKoerperAndere As Double = 0
        Dim pKostenzinsen As Double = 0
        Dim rest As Double
        Dim summe As Double
        Dim simpleZi As Double

        ' summe is a working copy that is only used to reduce the MbZinsbetrag entries. betrag is
        ' booked against the totals separately, so both must start at the same amount.
        summe = betrag
        ' Lambdas in Visual Basic cannot use a ByRef parameter, so the debtor number is copied
        ' into a local before it is used in the Where filter.
        Dim zuordnungsSchuldner As Integer = verrechnungsschuldner
        Dim kostenzinsenText As String = "Kostenzinsen"

        ' Any other distribution mode books nothing here and leaves betrag unchanged.
        Select Case zahlungsverteilung

            Case 0, Zahlungsverteilung.kuerzerste, Zahlungsverteilung.teilzahlung

                ' With a single debtor the Else branch books directly against the running cost
                ' interest.
                If _stammdaten.Schuldner.Count > 1 Then
                    Select Case verrechnungsschuldner
                        Case Is > 0 ' Zahlung für bestimmten Schuldner

                            ' Nothing is booked when this debtor has no own cost interest. In that
                            ' case betrag comes back unchanged.
                            If _stammdaten.EinzelkostenSchuldner(verrechnungsschuldner).VerzinslicheKostenzinsen > 0 Then
                                ' erledigte Hauptforderungen für Kostenzinsenverrechnung löschen:
                                For Each iH As ClsFokoHfSatz In _kosten.Where(Function(x) x.SchuldnerZuordnung = zuordnungsSchuldner)
                                    ' Amounts below half a cent count as zero. The entries are
                                    ' reduced in order until the payment is used up. Example:
                                    ' summe 100 and entries 30, 50, 40 leave 0, 0, 20, and summe
                                    ' ends at 0.
                                    If summe < 0.004999999999999 Then
                                        Exit For
                                    ElseIf iH.MbZinsbetrag >= summe Then
                                        iH.MbZinsbetrag -= summe
                                        summe = 0
                                        Exit For
                                    Else
                                        summe -= iH.MbZinsbetrag
                                        iH.MbZinsbetrag = 0
                                    End If
                                Next

                                ' Nebenkosten
                                If summe > 0.004999999999999 Then
                                    For Each iH As ClsFokoHfSatz In _kosten.Where(Function(x) x.SchuldnerZuordnung = 0)
                                        If summe < 0.004999999999999 Then
                                            Exit For
                                        ElseIf iH.MbZinsbetrag >= summe Then
                                            iH.MbZinsbetrag -= summe
                                            summe = 0
                                            Exit For
                                        Else
                                            summe -= iH.MbZinsbetrag
                                            iH.MbZinsbetrag = 0
                                        End If
                                    Next
                                End If

                                ' The balance is taken before the payment is subtracted. If the
                                ' payment exceeds it, only this balance is booked. Example: a
                                ' balance of 40 and a payment of 100 give -60, so 40 is booked and
                                ' 60 goes back to the caller in betrag.
                                simpleZi = _stammdaten.EinzelkostenSchuldner(verrechnungsschuldner).VerzinslicheKostenzinsen

                                ' Kosten und Kostenzinsen
                                _stammdaten.EinzelkostenSchuldner(verrechnungsschuldner).VerzinslicheKostenzinsen -= betrag
                                If _stammdaten.EinzelkostenSchuldner(verrechnungsschuldner).VerzinslicheKostenzinsen < 0 Then
                                    ' allein Einzelkostenzinsen reichen zur Verrechnung
                                    _summe.SummeKostenzinsen -= simpleZi
                                    _recalcState.Kostenzinsen -= simpleZi
                                    _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + simpleZi

                                    AddZeilenweiseZahlungsverrechnung(fokoView, simpleZi, verrechnungsschuldner, kostenzinsenText, True)
                                    ' The overshoot becomes the remaining payment for the next
                                    ' positions.
                                    betrag = -_stammdaten.EinzelkostenSchuldner(verrechnungsschuldner).VerzinslicheKostenzinsen
                                    _stammdaten.EinzelkostenSchuldner(verrechnungsschuldner).VerzinslicheKostenzinsen = 0
                                    ' Once the interest is fully cleared, the caller's
                                    ' distribution mode is reset to 0 through the ByRef parameter.
                                    zahlungsverteilung = 0
                                Else
                                    _summe.SummeKostenzinsen = _summe.SummeKostenzinsen - betrag
                                    _recalcState.Kostenzinsen -= betrag

                                    AddZeilenweiseZahlungsverrechnung(fokoView, betrag, verrechnungsschuldner, kostenzinsenText, True)
                                    _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + betrag
                                    betrag = 0
                                End If

                            End If
                        Case 0 ' genereller Verrechnungsschuldner, gesamtschuldnerisch


                            ' erledigte Hauptforderungen für Kostenzinsenverrechnung löschen:
                            For Each iH As ClsFokoHfSatz In _kosten.Where(Function(x) x.SchuldnerZuordnung = 0)
                                If summe < 0.004999999999999 Then
                                    Exit For
                                ElseIf iH.MbZinsbetrag >= summe Then
                                    iH.MbZinsbetrag -= summe
                                    summe = 0
                                    Exit For
                                Else
                                    summe -= iH.MbZinsbetrag
                                    iH.MbZinsbetrag = 0
                                End If
                            Next

                            ' jetzt Feststellung, wieviel Kostenzinsen bei den anderen Schuldnern aufgelaufen sind
                            ' und das den Kostenzinsen von Schuldner 0 gutschreiben
                            ' das Original-Kostenzinsen-Konto muss dabei dann auf 0 gesetzt werden,
                            ' dadurch wird nachher die Zahlung voll verrechnet werden
                            ' Dabei aber an Schuldner 0 soviel Basiskosten zuweisen, wie er eigentlich schon 
                            ' bezahlt hat.
                            ' Eingeschränkt ist diese Option, wenn der zutreffende Schuldner bereits die Einzelkosten schon ausgeglichen hat.
                            ' Dann kann natürlich nichts an Rückverrechnung erfolgen.
                            VerzinslicheKostenUndKostenzinsenDerAnderenSchuldner(verrechnungsschuldner, bfKoerper, pKostenzinsen, bfKoerperAndere)

                            ' es können nicht mehr Hauptforderungen verrechnet werden, als im Moment vorhanden ist:
                            ' die Fomel hier ist die Gleiche wie in der ErmittleZinsen-Funktion
                            ' wobei _recalcState.Kostenzinsen die im Moment aufgelaufene Menge an Kostenzinsen ist

                            rest = _recalcState.Kostenzinsen - pKostenzinsen

                            ' rest is the accrued cost interest without the other debtors' share,
                            ' and it is the most this payment can settle here. Example: accrued 90
                            ' and others 30 give 60. A payment of 100 makes rest -40, so 60 is
                            ' booked, betrag returns 40 and the running interest drops back to 30.
                            simpleZi = rest
                            rest -= betrag
                            ' Here an exact payoff (rest = 0) takes the full-settlement path and
                            ' returns betrag as 0.
                            If rest <= 0 Then
                                _summe.SummeKostenzinsen -= simpleZi
                                _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + simpleZi


                                AddZeilenweiseZahlungsverrechnung(fokoView, simpleZi, verrechnungsschuldner, kostenzinsenText, True)
                                'Nullsetzen, weil ok ist:
                                _stammdaten.EinzelkostenSchuldner(0).VerzinslicheKostenzinsen = 0
                                betrag = -rest

                                ' Laufende Kostenzinsen wieder um die von anderen Schuldnern empfangenen, "eigenen" reduzieren,
                                ' da die Kostenzinsen der anderen Schuldner ja linear aufgelaufen sind.
                                ' Und im Ergebnis ja doch wohl nicht mehr auflaufen sollen.
                                '26.07.2014
                                _recalcState.Kostenzinsen = pKostenzinsen
                                zahlungsverteilung = 0
                            Else
                                _summe.SummeKostenzinsen = _summe.SummeKostenzinsen - betrag
                                _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + betrag


                                AddZeilenweiseZahlungsverrechnung(fokoView, betrag, verrechnungsschuldner, kostenzinsenText, True)
                                ' Ergebnis in das Stammdaten-Konto eintragen
                                _stammdaten.EinzelkostenSchuldner(0).VerzinslicheKostenzinsen -= betrag
                                ' What is left is the unpaid own share plus the other debtors'
                                ' share that was set aside.
                                _recalcState.Kostenzinsen = rest + pKostenzinsen

                                betrag = 0
                            End If
                        Case Is < 0 ' bestimmte Schuldner

                            ' hier jetzt die Frage, ob die Kostenzinsen verschiedener Verrechnungsschuldner
                            ' unterschiedliches Gewicht haben:
                            ' a) wenn der quotierte Anteil des anderen Schuldners an den
                            ' Kostenzinsen bedienen könnte, dann sollte er nicht belangt werden,
                            ' denn die generelle Zahlungsverteilung ist ja vereinbart.
                            ' b) wenn sich sein Quotenanteil aber nur wie üblich auf die 
                            ' Hauptforderung bezieht, dann wird der andere VA in Haftung genommen
                            ' c) das gleiche gilt natürlich in der Untervariante, in welcher der
                            ' Anteil des anderen Schuldners sowohl für die Hauptforderung, als auch
                            ' für die Kostenzinsen gleichzeitig verwendet worden ist.
                            ' Da hier also kein eindeutige Grundprinzip erkennbar ist, muss ich das in einem
                            ' Optionsfenster jeweils noch einstellen, ansonsten simple Lösung sehen
                            ' in Version a):

                            For Each iH As ClsFokoHfSatz In _kosten.OrderBy(Function(x) x.SchuldnerZuordnung).ThenBy(Function(x) x.LfdNummer)
                                ' Entries are visited with the joint position 0 first, then by
                                ' debtor and running number.
                                If summe < 0.004999999999999 Then
                                    Exit For
                                ElseIf iH.MbZinsbetrag >= summe Then
                                    iH.MbZinsbetrag -= summe
                                    summe = 0
                                    Exit For
                                Else
                                    summe -= iH.MbZinsbetrag
                                    iH.MbZinsbetrag = 0
                                End If
                            Next

                            ' jetzt Feststellung, wieviel Kostenzinsen bei den anderen Schuldnern aufgelaufen sind
                            ' und das den Kostenzinsen von Schuldner 0 gutschreiben
                            ' das Original-Kostenzinsen-Konto muss dabei dann auf 0 gesetzt werden,
                            ' dadurch wird nachher die Zahlung voll verrechnet werden
                            VerzinslicheKostenUndKostenzinsenDerAnderenSchuldner(verrechnungsschuldner, bfKoerper, pKostenzinsen, bfKoerperAndere)

                            ' es können nicht mehr Hauptforderungen verrechnet werden, als im Moment vorhanden ist:
                            ' die Fomel hier ist die Gleiche wie in der ErmittleZinsen-Funktion
                            ' wobei _recalcState.Kostenzinsen die im Moment aufgelaufene Menge an Kostenzinsen ist

                            rest = _recalcState.Kostenzinsen - pKostenzinsen
                            ' When the other debtors' share already covers all accrued interest,
                            ' nothing is booked on position 0. The whole payment then goes to the
                            ' individual debtors below.
                            If rest > 0 Then

                                simpleZi = rest
                                rest -= betrag
                                If rest < 0 Then
                                    _summe.SummeKostenzinsen -= simpleZi
                                    _recalcState.Kostenzinsen = pKostenzinsen
                                    _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + simpleZi

                                    ' This line is booked under position 0, the joint position,
                                    ' and not under the paying debtor.
                                    AddZeilenweiseZahlungsverrechnung(fokoView, simpleZi, 0, kostenzinsenText, True)
                                    ' Nullen, weil "Übergewicht" an Verrechnung:
                                    _stammdaten.EinzelkostenSchuldner(0).VerzinslicheKostenzinsen = 0
                                    betrag = -rest
                                Else
                                    _summe.SummeKostenzinsen = _summe.SummeKostenzinsen - betrag
                                    _recalcState.Kostenzinsen = pKostenzinsen + rest
                                    _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + betrag


                                    AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, kostenzinsenText, True)
                                    ' Ergebnis soll wieder in das Stammdaten-Konto eintragen:
                                    _stammdaten.EinzelkostenSchuldner(0).VerzinslicheKostenzinsen -= betrag
                                    betrag = 0
                                End If
                            End If

                            ' Any remainder goes to the debtors one after another. Only debtors
                            ' with positive own cost interest take part.
                            If betrag > 0.004999999999999 AndAlso pKostenzinsen > 0 Then
                                For lp = 0 To _stammdaten.Schuldner.Count - 1
                                    ' Nur, wenn der andere Schuldner auch für die Kostenzinsen zahlen muss, sind die
                                    ' Hauptforderungen quotiert, also gemindert:
                                    If _stammdaten.EinzelkostenSchuldner(lp + 1).VerzinslicheKostenzinsen > 0 Then
                                        ' The balance is taken before the subtraction, so an
                                        ' overpaid debtor is booked at most its own balance.
                                        simpleZi = _stammdaten.EinzelkostenSchuldner(lp + 1).VerzinslicheKostenzinsen
                                        _stammdaten.EinzelkostenSchuldner(lp + 1).VerzinslicheKostenzinsen -= betrag
                                        If _stammdaten.EinzelkostenSchuldner(lp + 1).VerzinslicheKostenzinsen < 0 Then

                                            ' neu 25.08.2011
                                            ' wenn Zahlungsverrechnung an anderen Schuldner läuft,
                                            ' diesem die Mehrzahlung belassen
                                            If lp <> merkschuldner Then
                                                ' When the booking is for a debtor other than
                                                ' merkschuldner, the amount is added to
                                                ' merkschuldner's Hebungen.
                                                _stammdaten.EinzelkostenSchuldner(merkschuldner).Hebungen += simpleZi
                                            End If
                                            _summe.SummeKostenzinsen -= simpleZi
                                            _recalcState.Kostenzinsen -= simpleZi

                                            If _recalcState.Hauptforderung < 0 Then
                                                _recalcState.Hauptforderung += simpleZi
                                            End If
                                            AddZeilenweiseZahlungsverrechnung(fokoView, simpleZi, lp, kostenzinsenText, True)
                                            _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + simpleZi
                                            ' The overshoot is passed on to the next debtor in the
                                            ' loop.
                                            betrag = -_stammdaten.EinzelkostenSchuldner(lp + 1).VerzinslicheKostenzinsen
                                            _stammdaten.EinzelkostenSchuldner(lp + 1).VerzinslicheKostenzinsen = 0
                                        Else
                                            ' neu 25.08.2011
                                            ' wenn Zahlungsverrechnung an anderen Schuldner läuft,
                                            ' diesem die Mehrzahlung belassen
                                            If lp <> merkschuldner Then
                                                _stammdaten.EinzelkostenSchuldner(merkschuldner).Hebungen += betrag
                                            End If
                                            _summe.SummeKostenzinsen -= betrag
                                            _recalcState.Kostenzinsen -= betrag

                                            If _recalcState.Hauptforderung < 0 Then
                                                _recalcState.Hauptforderung += betrag
                                            End If
                                            AddZeilenweiseZahlungsverrechnung(fokoView, betrag, lp, kostenzinsenText, True)
                                            _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + betrag
                                            betrag = 0
                                        End If
                                    End If
                                    ' The loop stops once the payment is used up, so later debtors
                                    ' keep their balances.
                                    If betrag = 0 Then
                                        Exit For
                                    End If
                                Next
                            End If
                    End Select
                Else
                    ' hier ist der Punkt erreicht, an dem reguläre Zahlungen zugeordnet werden können
                    ' die Schuldnerstammdaten stehen aktuell.
                    ' nur eine Position wird berücksichtigt
                    If _recalcState.Kostenzinsen > 0.004999999999999 Then
                        ' erledigte Hauptforderungen für Kostenzinsenverrechnung löschen:
                        For Each iH As ClsFokoHfSatz In _kosten
                            If summe < 0.004999999999999 Then
                                Exit For
                            ElseIf iH.MbZinsbetrag >= summe Then
                                iH.MbZinsbetrag -= summe
                                summe = 0
                                Exit For
                            Else
                                summe -= iH.MbZinsbetrag
                                iH.MbZinsbetrag = 0
                            End If
                        Next
                        ' verrechnen, ggf. auf 0 zurücksetzen:
                        pKostenzinsen = _recalcState.Kostenzinsen
                        _recalcState.Kostenzinsen -= betrag
                        ' An exact payoff also clears the position and resets the distribution
                        ' mode.
                        If _recalcState.Kostenzinsen <= 0 Then
                            ' winzige Rundungsunterschiede
                            _summe.SummeKostenzinsen -= pKostenzinsen
                            _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + pKostenzinsen

                            AddZeilenweiseZahlungsverrechnung(fokoView, pKostenzinsen, 0, kostenzinsenText, True)
                            ' The negative balance turns back into the unused remainder of the
                            ' payment.
                            betrag = -_recalcState.Kostenzinsen
                            _recalcState.Kostenzinsen = 0
                            zahlungsverteilung = 0
                        Else
                            _summe.SummeKostenzinsen = _summe.SummeKostenzinsen - betrag
                            _summe.KostenzinsenGetilgt = _summe.KostenzinsenGetilgt + betrag

                            AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, kostenzinsenText, True)
                            betrag = 0
                        End If
                    End If

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Ermittelt die Festverzinslichen Kosten + die Kostenzinsen + die Basiskosten der übrigen Schuldner an Kostenposition 0
    ''' </summary>
    ''' <param name="verrechnungsschuldner"></param>
    ''' <param name="festverzinslicheKosten">Out: Festverzinsliche Kosten</param>
    ''' <param name="kostenzinsen">Out: Kostenzinsen an Kostenposition 0 (Gesamtschuldnerisch)</param>
    ''' <param name="basiszinskosten">Out: Basiskosten</param>
    ''' <remarks>Befinden sich auch Kostenzinsen an Position 0, wurden diese noch nicht auf die Schuldner verteilt
    ''' Summen in _Recalcs nicht walzen, das wird im anschluss von allen Aufrufern erledigt!</remarks>
    Private Sub VerzinslicheKostenUndKostenzinsenDerAnderenSchuldner(ByVal verrechnungsschuldner As Integer, ByRef festverzinslicheKosten As Double, ByRef kostenzinsen As Double, ByRef basiszinskosten As Double)
        Dim lp As Integer
        Dim verz As Double = 0
        Dim verzZinse As Double = 0
        Dim verzBasiszinsen As Double = 0

        ' The outputs are reset first, so with a single debtor the caller always gets zeros.
        festverzinslicheKosten = 0
        kostenzinsen = 0
        basiszinskosten = 0
        If _stammdaten.Schuldner.Count > 1 Then
            ' Only debtors 1 to Count are summed. The joint position 0 and the paying debtor are
            ' left out.
            For lp = 1 To _stammdaten.Schuldner.Count
                If verrechnungsschuldner <> lp Then
                    With _stammdaten.EinzelkostenSchuldner(lp)
                        verz += .VerzinslicheKosten
                        verzZinse += .VerzinslicheKostenzinsen
                        verzBasiszinsen += .Basiskosten
                    End With
                End If
            Next
            ' Only the totals are clamped at 0. A single negative balance still offsets the
            ' positive balances of other debtors before clamping.
            If verz < 0 Then verz = 0
            If verzZinse < 0 Then verzZinse = 0
            If verzBasiszinsen < 0 Then verzBasiszinsen = 0
            festverzinslicheKosten = verz
            kostenzinsen = verzZinse
            basiszinskosten = verzBasiszinsen
        End If
    End Sub

    ''' <summary>
    ''' Ermittelt die unverzinslichen Kosten der übrigen Schuldner/Verrechnungsschuldner
    ''' </summary>
    ''' <param name="verrechnungsSchuldner"></param>
    ''' <param name="unverzinslicheKosten"></param>
    ''' <remarks>Summen in _Recalcs nicht walzen, das wird im anschluss von allen Aufrufern erledigt!</remarks>
    Private Sub UnverzinslicheKostenDerAnderenSchuldner(ByVal verrechnungsSchuldner As Integer, ByRef unverzinslicheKosten As Double)
        Dim lp As Integer
        Dim unV As Double = 0

        unverzinslicheKosten = 0
        If _stammdaten.Schuldner.Count > 1 Then
            ' Unlike the interest-bearing sum, this loop includes position 0. Position 0 is left
            ' out only when the payment is for the joint debtor.
            For lp = 0 To _stammdaten.Schuldner.Count
                If verrechnungsSchuldner <> lp Then
                    unV += _stammdaten.EinzelkostenSchuldner(lp).UnverzinslicheKosten
                End If
            Next
            ' A negative total is clamped to 0, so overpayments never add to the payable costs.
            If unV < 0 Then unV = 0
            unverzinslicheKosten = unV
        End If
    End Sub

    ''' <summary>
    ''' Verbuchen von Zahlungen auf unverzinsliche Kosten
    ''' </summary>
    ''' <param name="fokoView"></param>
    ''' <param name="zahlungsdatum"></param>
    ''' <param name="betrag"></param>
    ''' <param name="zahlungsverteilung"></param>
    ''' <param name="verrechnungsSchuldner"></param>
    Private Sub VerbucheZahlungAufUnverzinslicheKosten(ByVal fokoView As Selvolio.ZV.UI.ViewModel.FokoVm, ByRef zahlungsdatum As Date, ByRef betrag As Double, ByRef zahlungsverteilung As Zahlungsverteilung, ByRef verrechnungsSchuldner As Integer)
        Dim altKosten As Double
        Dim andereKosten As Double = 0
        Dim festverzinslich As Double = 0
        Dim kostenzinsen As Double = 0
        Dim basiskosten As Double = 0
        Dim unverzinslicheKostenText As String = "unverzinsliche Kosten"

        Select Case zahlungsverteilung
            Case 0, Zahlungsverteilung.verrechnungweg
                If _stammdaten.Schuldner.Count > 1 Then
                    UnverzinslicheKostenDerAnderenSchuldner(verrechnungsSchuldner, andereKosten)
                    VerzinslicheKostenUndKostenzinsenDerAnderenSchuldner(verrechnungsSchuldner, festverzinslich, kostenzinsen, basiskosten)
                    ' The other debtors' costs and the joint fixed- and base-interest-bearing
                    ' costs are set aside. This way the payment only reaches the
                    ' non-interest-bearing costs of the paying party.
                    andereKosten = andereKosten + festverzinslich + basiskosten + _recalcState.GesamtschuldnerischeFestVerzinslicheKosten + _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                    ' The amount set aside is capped at the total costs, so the reduction below
                    ' cannot push Kosten negative on its own.
                    If andereKosten > _recalcState.Kosten Then
                        andereKosten = _recalcState.Kosten
                    End If
                Else
                    andereKosten = _recalcState.GesamtschuldnerischeFestVerzinslicheKosten + _recalcState.GesamtschuldnerischeBasisVerzinslicheKosten
                End If
                ' Kosten is lowered only for the time of this booking. Every path below adds
                ' andereKosten back, or sets Kosten to it when the payment covers everything.
                ' Example: Kosten 500 and others 300 leave 200. A payment of 250 gives -50, so
                ' Kosten is reset to 300.
                _recalcState.Kosten -= andereKosten

                If verrechnungsSchuldner > 0 Then
                    ' The balance before the payment is kept, so an overpayment books only that
                    ' balance.
                    altKosten = _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).UnverzinslicheKosten
                    If altKosten > 0 AndAlso betrag > 0.004999999999999 Then
                        _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).UnverzinslicheKosten = _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).UnverzinslicheKosten - betrag
                        ' The sum of ancillary claims is reduced only while it is positive, and it
                        ' never drops below 0.
                        If _summe.SummeNebenforderungen > 0.004999999999999 Then
                            _summe.SummeNebenforderungen -= betrag
                            If _summe.SummeNebenforderungen < 0 Then
                                _summe.SummeNebenforderungen = 0
                            End If
                        End If
                        ' The debtor's account is overpaid. It is set to 0 and only the former
                        ' balance is booked.
                        If _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).UnverzinslicheKosten < 0 Then
                            _stammdaten.EinzelkostenSchuldner(verrechnungsSchuldner).UnverzinslicheKosten = 0
                            _recalcState.Kosten = _recalcState.Kosten - altKosten
                            AddZeilenweiseZahlungsverrechnung(fokoView, altKosten, verrechnungsSchuldner, unverzinslicheKostenText, True)
                        Else
                            _recalcState.Kosten = _recalcState.Kosten - betrag
                            AddZeilenweiseZahlungsverrechnung(fokoView, betrag, verrechnungsSchuldner, unverzinslicheKostenText, True)
                        End If
                        ' The remaining payment is whatever VerbucheZahlungAufKosten returns.
                        betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, True, verrechnungsSchuldner, False)
                        ' Negative costs mean the payment covered all own non-interest-bearing
                        ' costs. Only the amount set aside stays.
                        If _recalcState.Kosten < 0 Then
                            _recalcState.Kosten = andereKosten
                            ' The "verrechnungweg" mode is reset to 0 only after a full payoff.
                            If zahlungsverteilung = Zahlungsverteilung.verrechnungweg Then
                                zahlungsverteilung = 0
                            End If
                        Else
                            _recalcState.Kosten = _recalcState.Kosten + andereKosten
                        End If
                    Else
                        ' With no own balance or no payment left, only the amount set aside is
                        ' restored.
                        _recalcState.Kosten = _recalcState.Kosten + andereKosten
                    End If
                Else
                    ' For the joint debtor the payment is booked against the running costs instead
                    ' of a single debtor's account.
                    altKosten = _recalcState.Kosten
                    _recalcState.Kosten -= betrag
                    If _summe.SummeNebenforderungen > 0.004999999999999 Then
                        _summe.SummeNebenforderungen -= betrag
                        If _summe.SummeNebenforderungen < 0 Then
                            _summe.SummeNebenforderungen = 0
                        End If
                    End If
                    If _recalcState.Kosten < 0 Then
                        ' A line for the statement is written only when there was a positive
                        ' balance to settle.
                        If altKosten > 0.004999999999999 Then
                            AddZeilenweiseZahlungsverrechnung(fokoView, altKosten, 0, unverzinslicheKostenText, True)
                        End If
                        _recalcState.Kosten = andereKosten
                        If zahlungsverteilung = Zahlungsverteilung.verrechnungweg Then
                            zahlungsverteilung = 0
                            If _summe.SummeNebenforderungen < 0 Then
                                _summe.SummeNebenforderungen = 0
                            End If
                        End If
                    Else
                        _recalcState.Kosten += andereKosten
                        AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, unverzinslicheKostenText, True)
                    End If
                    ' Here VerbucheZahlungAufKosten runs after the running costs have already been
                    ' restored.
                    betrag = VerbucheZahlungAufKosten(zahlungsdatum, betrag, True, verrechnungsSchuldner, False)
                End If

                ' Residues below half a cent are cleared, so they do not show as open ancillary
                ' claims.
                If _summe.SummeNebenforderungen < 0.004999999999999 Then
                    _summe.SummeNebenforderungen = 0
                End If
                ' The joint fixed-interest-bearing costs can never exceed the remaining total
                ' costs. Values below half a cent become 0.
                If _recalcState.Kosten < _recalcState.GesamtschuldnerischeFestVerzinslicheKosten Then
                    _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = _recalcState.Kosten
                    If _recalcState.GesamtschuldnerischeFestVerzinslicheKosten < 0.004999999999999 Then
                        _recalcState.GesamtschuldnerischeFestVerzinslicheKosten = 0
                    End If
                End If
        End Select
    End Sub

  End Class
End Namespace
