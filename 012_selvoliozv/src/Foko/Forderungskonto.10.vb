' Splits one incoming payment over main-claim interest and main-claim principal according to the
' distribution mode handed in by the caller. Each allocation reduces the running totals in
' _recalcState and _summe and the open items in _dynamischeZinsforderungen and _hfSätze, and is
' logged as one line through AddZeilenweiseZahlungsverrechnung. Any principal share left after the
' claims is handed to VerteileRestzahlung. All parameters except the view and the booking are
' ByRef, so the caller sees the unused amount, the possibly changed mode and the consumer-loan
' flags when the method returns early.
Imports talrevik.business.stammdaten
Imports talrevik.business.stammdaten.Enumerations
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.Settings
Imports Selvolio.ZV.UI.Enumerations
Imports Selvolio.ZV.UI.ViewModel
Imports Selvolio.ZV.MainBase
Imports selvolio.zv.global.definitions
Imports talrevik.central.routines
Imports Selvolio.ZV.Definitions
Imports galvolin.common.ramain
Imports Selvolio.Common.Settings
Imports Selvolio.ZV.Settings.Enumerations
Imports talrevik.central.generic.output.Shared
Imports Selvolio.ZV.Sachstand
Imports talrevik.business.documentmanager.entities
Imports Selvolio.Office.Druckdateien
Imports talrevik.business.math.financial
Imports selvolio.zv.global


Namespace Foko

    Partial Public Class Forderungskonto
        Inherits Object
        Implements ICloneable

#Region "Variablendeklarationen"

#End Region

#Region "Verteilung"

        ''' <summary>
        ''' Allocates the amount in two stages: first interest, then principal. The first Select
        ''' handles interest only for PrioHfZinsKv and PrioHfKvZinsHf, and the second Select handles
        ''' principal for the other modes. On return, betrag holds what could not be placed here,
        ''' and a switched zahlungsverteilung tells the caller how to continue.
        ''' </summary>
        Private Sub VerbucheZahlungAufHfUndHfZinsen(fokoView As FokoVm, buchung As ClsFokoBuchung, ByRef betrag As Double,
                                                    ByRef zahlungsverteilung As Zahlungsverteilung,
                                                    ByRef merkzahlungsverteilung As Zahlungsverteilung, ByRef vb_done As Boolean,
                                                    ByRef hfÜberzahlt As Boolean, ByRef aktuelleHfZyklisch As Integer)
            ' The loop repeats only for consumer loans. In the first pass, interest is skipped and
            ' the payment goes to principal. If principal is overpaid while merkzahlungsverteilung
            ' is PrioHfZinsKv, vb_done becomes True and the surplus runs through the interest case
            ' again. Example: principal 100, payment 130 gives a second pass with betrag 30. That
            ' second pass resets vb_done to False, so the loop runs at most twice.
            Do
                ' Amounts at or below 0.004999999999999 are treated as zero throughout, so
                ' rounding residue never counts as open interest or leftover payment.
                Select Case zahlungsverteilung
                    'Hauptforderungszinsen
                    Case Zahlungsverteilung.PrioHfZinsKv
                        'solange werden die laufenden Zinsen immer auch mit den Nebenkosten verrechnet
                        If Not _stammdaten.Verbraucherdarlehen OrElse vb_done Then
                            Dim hauptzinsenArt As String = "HF-Zinsen"
                            Dim zahlung As Double = betrag
                            Dim buchungsBetrag As Double = _recalcState.HfZinsen
                            ' Already booked interest is settled first. Only the part of the
                            ' payment beyond it is spread over the individual interest items
                            ' below, while HfZinsen drops by the full payment in total. Example:
                            ' booked 30, HfZinsen 100, payment 150 leaves zahlung 120 and HfZinsen
                            ' -50.
                            If _recalcState.GebuchteZinsforderung > 0.004999999999999 AndAlso zahlung > 0.004999999999999 Then
                                Dim verrechnungsbetrag = Math.Min(_recalcState.GebuchteZinsforderung, zahlung)
                                _recalcState.GebuchteZinsforderung -= verrechnungsbetrag
                                zahlung -= verrechnungsbetrag
                                _summe.SummeHauptforderungszinsen -= verrechnungsbetrag
                                _recalcState.HfZinsen -= verrechnungsbetrag
                            End If

                            _recalcState.HfZinsen -= zahlung


                            ' If the booked interest absorbed the whole payment, the item loops
                            ' are skipped, but the overpayment check at weiter still runs.
                            If zahlung <= 0.004999999999999 Then GoTo weiter

                            'dynamische Zinsaufladungen abbauen und Zinsen reduzieren
                            For Each z As ClsFokoHfSatz In _dynamischeZinsforderungen

                                ' Dynamic interest surcharges are reduced before the regular
                                ' per-claim interest. Each item takes as much as it holds, and the
                                ' negative overshoot becomes the amount carried to the next item.
                                ' Example: items 40 and 60 with zahlung 70 leave the first at 0
                                ' and the second at 30.
                                If z.MbZinsbetrag <= 0.004999999999999 Then
                                    z.MbZinsbetrag = 0
                                Else
                                    z.MbZinsbetrag -= zahlung
                                    If z.MbZinsbetrag < 0 Then
                                        _summe.SummeHauptforderungszinsen -= zahlung + z.MbZinsbetrag
                                        zahlung = -z.MbZinsbetrag
                                        z.MbZinsbetrag = 0
                                    Else
                                        _summe.SummeHauptforderungszinsen -= zahlung
                                        GoTo weiter
                                    End If
                                End If
                            Next

weiter:
                            If zahlung > 0.004999999999999 Then
                                'Zinsen je Forderung abbauen
                                'Zinsen mussen so weit reduziert werden, dass der Betrag für die Forderung in der Uebersicht stimmt und dass die gesamtsumme aus den Rückständigen und den laufenden Zinsen stimmt.
                                For Each zinsPosten As ClsFokoHfSatz In _hfSätze
                                    ' Items already at or below the threshold are set to exactly
                                    ' 0, so tiny negatives or residues do not affect later sums.
                                    If zinsPosten.MbZinsbetrag <= 0.004999999999999 Then
                                        zinsPosten.MbZinsbetrag = 0
                                    Else
                                        zinsPosten.MbZinsbetrag -= zahlung
                                        If zinsPosten.MbZinsbetrag < 0 Then
                                            _summe.SummeHauptforderungszinsen -= zahlung + zinsPosten.MbZinsbetrag
                                            'Uebertrag auf Zinsen, die noch nicht verrechnet wurden
                                            zahlung = -zinsPosten.MbZinsbetrag
                                            zinsPosten.MbZinsbetrag = 0
                                        Else
                                            _summe.SummeHauptforderungszinsen -= zahlung
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If

                            ' A negative HfZinsen means the payment exceeded the open interest.
                            ' The full previous interest (buchungsBetrag) is logged, the surplus
                            ' goes back into betrag for the principal stage, and HfZinsen is
                            ' clamped to 0. Continuing the example, 100 is logged and betrag
                            ' becomes 50.
                            If _recalcState.HfZinsen <= 0 Then
                                betrag = -_recalcState.HfZinsen
                                AddZeilenweiseZahlungsverrechnung(fokoView, buchungsBetrag, 0, hauptzinsenArt, False)
                                _recalcState.HfZinsen = 0
                            Else
                                ' The payment fits inside the open interest, so the whole betrag
                                ' is logged as interest and nothing is left for principal.
                                AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, hauptzinsenArt, False)
                                betrag = 0
                            End If
                        End If
                    'Zinsen de luxe:
                    'Zinsen, die mit der Hauptforderung bezahlt werden, aber nach den Hauptforderungszinsen 
                    ' und vor den Nebenkosten (Kap 7.1.3.12 des Dokuments "Berechnung in Foreder")
                    Case Zahlungsverteilung.PrioHfKvZinsHf
                        ' This mode also pays interest before principal. Unlike PrioHfZinsKv, it
                        ' does not first settle GebuchteZinsforderung and has no consumer-loan
                        ' gate.
                        Dim hauptzinsenArt As String = "HF-Zinsen"
                        Dim buchungsBetrag As Double = _recalcState.HfZinsen
                        _recalcState.HfZinsen -= betrag
                        Dim zahlung As Double = betrag
                        'dynamische Zinsaufladungen abbauen und Zinsen reduzieren
                        For Each z As ClsFokoHfSatz In _dynamischeZinsforderungen
                            If z.MbZinsbetrag > 0.004999999999999 Then
                                z.MbZinsbetrag -= zahlung
                                If z.MbZinsbetrag < 0 Then
                                    _summe.SummeHauptforderungszinsen -= zahlung + z.MbZinsbetrag
                                    zahlung = -z.MbZinsbetrag
                                    z.MbZinsbetrag = 0
                                Else
                                    _summe.SummeHauptforderungszinsen -= zahlung
                                    GoTo weiterZinsen
                                End If
                            Else
                                z.MbZinsbetrag = 0
                            End If
                        Next

weiterZinsen:
                        ' Regular interest items take the remainder in list order, with each
                        ' overshoot carried to the next item as in the loop above.
                        If zahlung > 0.004999999999999 Then
                            For Each zinsPosten As ClsFokoHfSatz In _hfSätze
                                zinsPosten.MbZinsbetrag -= zahlung
                                If zinsPosten.MbZinsbetrag < 0 Then
                                    _summe.SummeHauptforderungszinsen -= zahlung + zinsPosten.MbZinsbetrag
                                    zahlung = -zinsPosten.MbZinsbetrag
                                    zinsPosten.MbZinsbetrag = 0
                                Else
                                    _summe.SummeHauptforderungszinsen -= zahlung
                                    Exit For
                                End If
                            Next
                        End If

                        ' On an overpaid interest total, this mode does not continue to principal
                        ' itself. It switches the mode to PrioHfZinsKv and returns with the
                        ' surplus in betrag, leaving the next step to the caller.
                        If _recalcState.HfZinsen < 0 Then
                            betrag = -_recalcState.HfZinsen
                            AddZeilenweiseZahlungsverrechnung(fokoView, buchungsBetrag, 0, hauptzinsenArt, False)
                            _recalcState.HfZinsen = 0
                            zahlungsverteilung = Zahlungsverteilung.PrioHfZinsKv
                            Return
                        Else
                            AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, hauptzinsenArt, False)
                            betrag = 0
                        End If
                End Select

                Select Case zahlungsverteilung
                    Case Zahlungsverteilung.PrioHfZinsKv, Zahlungsverteilung.PrioHfHfZinsKv
                        Dim art As String = "HF-"
                        ' The aggregate principal drops by the full betrag up front. The per-claim
                        ' and remainder steps below only decide which claims carry that reduction.
                        _recalcState.Hauptforderung -= betrag
                        Dim zahlung As Double = betrag
                        ' A positive HfNummerZahlungsverteilung directs the payment to the claim
                        ' with that LfdNummer. Zero means no claim is preselected and everything
                        ' flows to VerteileRestzahlung.
                        If _recalcState.HfNummerZahlungsverteilung > 0 Then
                            'Zahlung auf eine bestimmte Hauptforderung
                            For Each h As ClsFokoHfSatz In _hfSätze
                                If _recalcState.HfNummerZahlungsverteilung = h.LfdNummer Then
                                    Dim buchungsBetrag As Double = h.Betrag
                                    ' Commercial rounding keeps the claim balance at cent
                                    ' precision after subtraction. Example: balance 200 and
                                    ' payment 250 give -50, so 200 is logged, the claim is set to
                                    ' 0 and 50 remains.
                                    h.Betrag = _raMain.RARundeKaufm(h.Betrag - zahlung)
                                    If h.Betrag < 0 Then
                                        zahlung = -h.Betrag
                                        h.Betrag = 0
                                        zahlungsverteilung = Zahlungsverteilung.PrioHfZinsKv
                                        ' Log lines for the targeted claim are written only when
                                        ' no cyclic claim is active (aktuelleHfZyklisch = 0).
                                        If aktuelleHfZyklisch = 0 Then
                                            AddZeilenweiseZahlungsverrechnung(fokoView, buchungsBetrag, 0, art & "Nr. " _
                                                                        & _recalcState.HfNummerZahlungsverteilung, False)
                                        End If
                                    Else
                                        If aktuelleHfZyklisch = 0 Then
                                            AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, art & "Nr. " _
                                                                        & _recalcState.HfNummerZahlungsverteilung, False)
                                        End If
                                        zahlung = 0
                                    End If
                                    Exit For
                                End If
                            Next
                        End If
                        'zuerst werden die überzahlten Hauptforderungen aufgefüllt , weil bei zyklischen Aufladungen die HF bereits auf Forderung steht und gebraucht wird
                        If zahlung > 0 OrElse (aktuelleHfZyklisch <> 0 AndAlso zahlung <> 0) Then
                            ' The remainder is spread over the other claims. With a cyclic claim
                            ' active, a nonzero remainder is passed on even when it is negative.
                            VerteileRestzahlung(fokoView, buchung, zahlung, aktuelleHfZyklisch)
                        End If

                        ' For a consumer loan in its first pass, a negative aggregate principal
                        ' means overpayment. The surplus is moved into betrag, principal is
                        ' clamped to 0, and hfÜberzahlt is set. The loop then repeats for
                        ' interest, or the method returns with the mode switched to PrioHfZinsKv.
                        If _stammdaten.Verbraucherdarlehen AndAlso Not vb_done Then
                            If _recalcState.Hauptforderung < 0 Then
                                hfÜberzahlt = True
                                betrag = -_recalcState.Hauptforderung
                                _recalcState.Hauptforderung = 0
                                If merkzahlungsverteilung = Zahlungsverteilung.PrioHfZinsKv Then
                                    vb_done = True
                                Else
                                    zahlungsverteilung = Zahlungsverteilung.PrioHfZinsKv
                                    Return
                                End If
                            End If
                        Else
                            ' Outside the first consumer-loan pass, clearing vb_done ends the loop
                            ' after this pass.
                            vb_done = False
                        End If

                    'Zahlung aufder ZV wird immer zuerst mit den laufenden Zinsen verrechnet
                    Case Zahlungsverteilung.LaufendeZinsenGleichmass
                        ' In this mode each claim pays down its own interest before its principal,
                        ' and claims are taken in list order.
                        Dim zahlung As Double = betrag
                        '----- je Hauptforderung ----------------------------------
                        For Each h As ClsFokoHfSatz In _hfSätze
                            ' Either only the preselected claim is handled or, when the number is
                            ' 0, every claim in turn until the payment is used up.
                            If _recalcState.HfNummerZahlungsverteilung = h.LfdNummer OrElse _recalcState.HfNummerZahlungsverteilung = 0 Then
                                If h.MbZinsbetrag > 0 Then
                                    Dim art As String = "Zinsen HF-Nr. "
                                    Dim buchungsBetrag As Double = h.MbZinsbetrag
                                    'Restzinszahlung
                                    h.MbZinsbetrag = _raMain.RARundeKaufm(h.MbZinsbetrag - zahlung)

                                    'Erste zu bezahlenden hzf, je nachdem, ob die neue zuzuteilende hzf schon mit der Zahlung gedeckt ist (hzftmp.MbZinsbetrag < dDiff) bis zu einer desweitern Zuteilung                                
                                    If h.MbZinsbetrag < 0 Then
                                        ' When the interest is overpaid, the interest total,
                                        ' HfZinsen and the claim's interest all drop by the full
                                        ' open interest. The overshoot then continues to the same
                                        ' claim's principal.
                                        _summe.SummeHauptforderungszinsen -= zahlung + h.MbZinsbetrag
                                        zahlung = -h.MbZinsbetrag
                                        _recalcState.HfZinsen -= buchungsBetrag
                                        h.MbZinsbetrag = 0
                                        AddZeilenweiseZahlungsverrechnung(fokoView, buchungsBetrag, 0, art & h.LfdNummer.ToString, False)
                                    Else
                                        'Grosse einer verrechneten zahlung der Hauptforderungszinsen auf der Summenzeile und so weitergeben durch die Konstruktoren der Forderungsaufstellung. wird kein Geld mehr verwendet, soll die gesamte Zahlung aufgezählt werden.Sieht sonst zu eigenartig aus.
                                        _summe.SummeHauptforderungszinsen -= zahlung
                                        AddZeilenweiseZahlungsverrechnung(fokoView, betrag, 0, art & h.LfdNummer.ToString, False)
                                        _recalcState.HfZinsen -= zahlung
                                        zahlung = 0
                                    End If


                                End If

                                ' Principal is touched only if money is left and the claim still
                                ' has a balance above the threshold.
                                If zahlung > 0 AndAlso h.Betrag > 0.004999999999999 Then
                                    Dim art As String = "HF-"
                                    Dim buchungsBetrag As Double = h.Betrag
                                    h.Betrag = _raMain.RARundeKaufm(h.Betrag - zahlung)
                                    If h.Betrag < 0 Then
                                        ' When the claim is overpaid, the aggregate principal
                                        ' drops only by the claim's previous balance (zahlung plus
                                        ' the negative rest). The rest continues to the next
                                        ' claim, and the mode switches to PrioHfZinsKv.
                                        _recalcState.Hauptforderung = _recalcState.Hauptforderung - zahlung - h.Betrag
                                        zahlung = -h.Betrag
                                        h.Betrag = 0
                                        zahlungsverteilung = Zahlungsverteilung.PrioHfZinsKv
                                        AddZeilenweiseZahlungsverrechnung(fokoView, buchungsBetrag, 0, art & "Nr. " & h.LfdNummer.ToString, False)
                                    Else
                                        _recalcState.Hauptforderung -= zahlung
                                        AddZeilenweiseZahlungsverrechnung(fokoView, zahlung, 0, art & "Nr. " & h.LfdNummer.ToString, False)
                                        zahlung = 0
                                    End If
                                End If

                                ' A preselected claim stops the loop after that one claim.
                                ' Otherwise the loop stops once the payment is fully used.
                                If _recalcState.HfNummerZahlungsverteilung > 0 Then
                                    Exit For
                                Else
                                    If zahlung = 0 Then
                                        Exit For
                                    End If
                                End If
                            End If
                        Next

                        ' Whatever the claims could not absorb also lowers the aggregate
                        ' principal, which can drive it negative. Any positive remainder is
                        ' distributed by VerteileRestzahlung.
                        _recalcState.Hauptforderung -= zahlung
                        If zahlung > 0 Then
                            VerteileRestzahlung(fokoView, buchung, zahlung, aktuelleHfZyklisch)
                        End If

                        ' This is the same consumer-loan overpayment handling as in the priority
                        ' modes. A surplus either re-enters the loop for interest or causes a
                        ' return with the mode switched to PrioHfZinsKv.
                        If _stammdaten.Verbraucherdarlehen AndAlso Not vb_done Then
                            If _recalcState.Hauptforderung < 0 Then
                                hfÜberzahlt = True
                                betrag = -_recalcState.Hauptforderung
                                _recalcState.Hauptforderung = 0
                                If merkzahlungsverteilung = Zahlungsverteilung.PrioHfZinsKv Then
                                    vb_done = True
                                Else
                                    zahlungsverteilung = Zahlungsverteilung.PrioHfZinsKv
                                    Return
                                End If
                            End If
                        Else
                            vb_done = False
                        End If

                End Select
            Loop While vb_done
        End Sub

#End Region

    End Class

End Namespace
