' Distributes a payment or a waiver over a claim account's principal records (_hfSätze), its
' dynamic interest claims and a single booked interest claim, in an order chosen by the payment
' distribution mode and by whether the account is a consumer loan. Each record's open principal
' (Betrag) and open interest (MbZinsbetrag) are reduced in place. Every settled portion is
' reported through AddZeilenweiseZahlungsverrechnung. The running totals in _recalcState and
' _summe are adjusted or rebuilt from what stays open. The waiver methods put the booking text
' plus a result note into _recalcState.Text, and the "Komplett" variants clone the booking with a
' zero amount and delegate to the partial-amount variants.
Option Strict Off
Option Explicit On

Imports galvolin.common.ramain
Imports talrevik.business.math
Imports talrevik.central.global
Imports Selvolio.ZV.Core
Imports Selvolio.ZV.UI.ViewModel
Imports talrevik.business.stammdaten
Imports talrevik.business.documentmanager.interfaces
Imports talrevik.central.logging
Imports talrevik.central.generic
Imports log4net
Imports System.Data.SqlClient

Namespace Foko
Partial Public Class Forderungskonto
	Implements ICloneable


    ''' <summary>
    ''' Consumes the ByRef payment amount against open items and hands the unused rest back to the
    ''' caller through the same parameter. The mode can also be reset to 0 on return. VB is
    ''' case-insensitive, so Betrag/betrag and Verteilung/verteilung are the same parameters.
    ''' aktuelleHfZyklisch is an Integer used as a truth value under Option Strict Off, where any
    ''' nonzero value counts as True.
    ''' </summary>
    Private Sub VerbucheZahlungAufHfNachBgb(ByVal fokoView As FokoVm, ByRef betrag As Double, ByRef verteilung As Zahlungsverteilung, ByRef aktuelleHfZyklisch As Integer)

        ' hf and HfZi are reused as loop variables over both principal records and dynamic
        ' interest claims, so they are typed as the shared record class.
        Dim hf, HfZi As ClsFokoHfSatz
        Dim Text As String
        Dim Hauptforderung As Double
        Dim Zinsen As Double


        ' In a cyclic principal cycle with a named principal, only the aggregate principal is
        ' lowered. No individual record is touched and no distribution line is written.
        If Verteilung = Zahlungsverteilung.AngegebeneHauptforderung Then
            If aktuelleHfZyklisch Then
                ' A nonzero Double is True here, so any nonzero amount, even a negative one, is
                ' subtracted from the running principal.
                If Betrag Then _recalcState.Hauptforderung -= Betrag
                Return
            End If
        End If

        ' Zinsen holds the original open amount of whatever item is being settled, so the full
        ' amount can be logged when the item is cleared.
        Zinsen = 0.0

        'Hier nachträglich gebucht Zinsforderung verbuchen 
        If Verteilung = Zahlungsverteilung.GebuchteZinsforderungen Then

            'VZ
            _recalcState.HfZinsen = 0.0
            'VZ

            'Gebuchte Zinsforderung ausgleichen. Kein Erlass möglich
            If _recalcState.GebuchteZinsforderung > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                ' The booked interest claim is settled before any dynamic or principal-related
                ' interest in this mode.
                Text = "gebuchte Zinsforderung"
                ' Settle pattern used throughout: subtract the payment from the open item. If the
                ' result is below the half-cent threshold, the item is cleared, its full original
                ' amount is logged, and the overshoot becomes the remaining payment. Otherwise the
                ' whole payment is logged and the payment drops to 0.
                Zinsen = _recalcState.GebuchteZinsforderung                  'Betrag der Zinsforderung

                ' Example: booked interest 30, payment 50. The claim becomes -20 and is cleared,
                ' the interest total drops by 50 + (-20) = 30, 30 is logged, and 20 is carried on.
                ' With booked interest 80, the claim becomes 30, the total drops by 50, and the
                ' payment becomes 0.
                _recalcState.GebuchteZinsforderung -= Betrag
                If _recalcState.GebuchteZinsforderung < 0.004999999999999 Then
                    ' Adding the negative remainder back lowers the interest total by exactly the
                    ' amount the claim held, not by the whole payment.
                    Me._summe.SummeHauptforderungszinsen -= (Betrag + _recalcState.GebuchteZinsforderung)
                    AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, Text, False)
                    ' The negative remainder is the overshoot, so it becomes the positive amount
                    ' left for the next item.
                    Betrag = -_recalcState.GebuchteZinsforderung
                    _recalcState.GebuchteZinsforderung = 0.0
                Else
                    Me._summe.SummeHauptforderungszinsen -= Betrag
                    AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, Text, False)
                    Betrag = 0.0
                End If
            End If


            'Zunächst dyn. Zinsen verbuchen
            Text = "Zinsen ZF-Nr."
            ' Dynamic interest claims come second. HfZinsen is rebuilt by adding each claim's
            ' remaining interest after the claim has been processed, including claims that were
            ' not touched.
            For Each HfZi In Me._dynamischeZinsforderungen
                If HfZi.MbZinsbetrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                    Zinsen = HfZi.MbZinsbetrag
                    HfZi.MbZinsbetrag -= Betrag
                    If HfZi.MbZinsbetrag < 0.004999999999999 Then
                        Me._summe.SummeHauptforderungszinsen -= (Betrag + HfZi.MbZinsbetrag)
                        AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), HfZi.LfdNummer), False)
                        Betrag = -HfZi.MbZinsbetrag
                        HfZi.MbZinsbetrag = 0.0
                    Else
                        Me._summe.SummeHauptforderungszinsen -= Betrag
                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), HfZi.LfdNummer), False)
                        Betrag = 0.0
                    End If
                End If
                ' Collected for every claim, not only the ones paid, so HfZinsen ends up as the
                ' total interest still open.
                _recalcState.HfZinsen += HfZi.MbZinsbetrag   'VZ
            Next HfZi

            'zweitens: Hf-bezogene Zinsen verbuchen
            Text = "Zinsen HF-Nr."
            ' Interest attached to principal records comes third. It is labelled with the record's
            ' own running number.
            For Each hf In _hfSätze
                If hf.MbZinsbetrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                    Zinsen = hf.MbZinsbetrag
                    hf.MbZinsbetrag -= Betrag
                    If hf.MbZinsbetrag < 0.004999999999999 Then
                        Me._summe.SummeHauptforderungszinsen -= (Betrag + hf.MbZinsbetrag)
                        AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                        Betrag = -hf.MbZinsbetrag
                        hf.MbZinsbetrag = 0.0
                    Else
                        Me._summe.SummeHauptforderungszinsen -= Betrag
                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                        Betrag = 0.0
                    End If
                End If
                ' The same accumulation as for dynamic claims. Together with the booked claim
                ' added below, HfZinsen covers all open interest.
                _recalcState.HfZinsen += hf.MbZinsbetrag    'VZ
            Next hf


            'VZ
            _recalcState.HfZinsen += _recalcState.GebuchteZinsforderung  'schon voll verbucht

            ' If every interest item is cleared and money is left, the mode is reset to 0 through
            ' the ByRef parameter and the rest is returned unused. The caller can then
            ' redistribute it under the other mode.
            If _recalcState.HfZinsen < 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                _recalcState.HfZinsen = 0.0
                ' Assigning 0 to the enum works because Option Strict is Off.
                Verteilung = 0
                Return
            End If

            ' The payment is treated as used up, so the principal block below is skipped for this
            ' mode.
            Betrag = 0.0

        End If

        'vor Betrag prüfen
        If Betrag > 0.004999999999999 Then

            'nur für Automatik und ab 5. Verteilung
            If Verteilung = Zahlungsverteilung.Automatik OrElse Verteilung > Zahlungsverteilung.GebuchteZinsforderungen Then
                'Grundfall aktueller Hf-Zyklus
                If aktuelleHfZyklisch = 0 Then

                    ' Reached only for Automatik or for modes whose enum value is above
                    ' GebuchteZinsforderungen. That ordering comparison relies on the enum's
                    ' underlying values.
                    Text = "HF-Nr."
                    ' auf Hauptforderungen verbuchen (falls vorhanden)
                    If Verteilung = Zahlungsverteilung.AngegebeneHauptforderung Then
                        ' A named-principal payment goes to principal only, never to interest.
                        For Each hf In _hfSätze


                            ' A target number of 0 means no specific record, so every record is
                            ' paid in list order until the payment runs out.
                            If _recalcState.HfNummerZahlungsverteilung = hf.LfdNummer _
                               OrElse _recalcState.HfNummerZahlungsverteilung = 0 Then
                                'offene Posten verbuchen
                                If hf.Betrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                                    Hauptforderung = hf.Betrag

                                    ' The new principal is rounded commercially via _raMain before
                                    ' the threshold test, so tiny floating-point residues do not
                                    ' leave a record open. The other settle steps in this method
                                    ' do not round.
                                    hf.Betrag = _raMain.RARundeKaufm(hf.Betrag - Betrag)
                                    If hf.Betrag < 0.004999999999999 Then
                                        Betrag = -hf.Betrag
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Hauptforderung, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        hf.Betrag = 0.0
                                    Else
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        Betrag = 0.0
                                    End If
                                End If

                                'nur eine Hf, falls mit Verteilnummer angegeben
                                If _recalcState.HfNummerZahlungsverteilung > 0.004999999999999 Then
                                    ' A specific target gets at most one record. Without a target,
                                    ' the loop also stops as soon as the payment is exactly 0.
                                    Exit For
                                    'nicht mehr weiter verbuchen, wenn Null
                                ElseIf Betrag = 0.0 Then
                                    Exit For
                                End If


                            End If

                        Next hf

                        '<Ra-Flow:nachBGB>: per BGB sind die Zinsen vor der HF zu verbuchen.
                    ElseIf Verteilung = Zahlungsverteilung.NACHBGB Then        ' BESTELL-ID: ZWVNACHDEMBGB Nachdem bgb festgelegt ist: 1. Zinsen, 2. HF zu tilgen
                        ' auf Hauptforderungen verbuchen (falls vorhanden)
                        If _recalcState.HfNummerZahlungsverteilung > 0 Then

                            ' Distribution for the one principal record named in
                            ' HfNummerZahlungsverteilung. With a target of 0 nothing happens here
                            ' and the payment falls through to the general distribution below.
                            For Each hf In _hfSätze
                                'Nur die Zahlungsverteilung für die gewünschte Hauptforderung durchführen
                                If _recalcState.HfNummerZahlungsverteilung = hf.LfdNummer Then

                                    ' For consumer loans the record's principal is paid before its
                                    ' interest. Otherwise the interest of that record is paid
                                    ' first.
                                    If _stammdaten.Verbraucherdarlehen Then
                                        Text = "HF-Nr."
                                        'offene Hf-Posten verbuchen
                                        If hf.Betrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then

                                            Hauptforderung = hf.Betrag
                                            hf.Betrag -= Betrag

                                            '1. Fall: Rest Hf < Betrag

                                            If hf.Betrag < 0.004999999999999 Then
                                                AddZeilenweiseZahlungsverrechnung(fokoView, Hauptforderung, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                                Betrag = -hf.Betrag
                                                hf.Betrag = 0.0

                                                '2. Fall: Betrag reicht zur Verechnung
                                            Else
                                                AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                                Betrag = 0.0
                                            End If
                                        End If
                                    End If

                                    'offene Zinsforderungen verbuchen
                                    Text = "Zinsen HF-Nr."
                                    ' Record interest is always settled at this point. In the
                                    ' consumer-loan case it receives only what is left after the
                                    ' principal.
                                    If hf.MbZinsbetrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then

                                        Zinsen = hf.MbZinsbetrag
                                        hf.MbZinsbetrag -= Betrag
                                        '1. Fall: Rest Hf < Betrag

                                        If hf.MbZinsbetrag < 0.004999999999999 Then
                                            Me._summe.SummeHauptforderungszinsen -= (Betrag + hf.MbZinsbetrag)
                                            AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                            Betrag = -hf.MbZinsbetrag
                                            hf.MbZinsbetrag = 0.0
                                            '2. Fall: Betrag reicht zur Verechnung
                                        Else
                                            Me._summe.SummeHauptforderungszinsen -= Betrag
                                            AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                            Betrag = 0.0
                                        End If
                                    End If

                                    ' The empty Then branch makes the principal step run only for
                                    ' non-consumer loans, giving the interest-then-principal order
                                    ' there.
                                    If _stammdaten.Verbraucherdarlehen Then
                                    Else
                                        Text = "HF-Nr."
                                        'offene Hf-Posten verbuchen
                                        If hf.Betrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then

                                            Hauptforderung = hf.Betrag
                                            hf.Betrag -= Betrag

                                            '1. Fall: Rest Hf < Betrag

                                            If hf.Betrag < 0.004999999999999 Then
                                                AddZeilenweiseZahlungsverrechnung(fokoView, Hauptforderung, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                                Betrag = -hf.Betrag
                                                hf.Betrag = 0.0

                                            Else
                                                AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                                Betrag = 0.0
                                            End If
                                        End If
                                    End If
                                    ' Only the matching record is handled, so the loop stops right
                                    ' after it.
                                    Exit For

                                End If

                            Next hf
                        End If
                    End If

                    'Hauptforderung verbuchen: das Restrisiko: Hf größer Teilzahlungen
                    Text = "HF-Nr."
                    ' The old running principal is kept only to carry a negative value
                    ' (overpayment) over into the rebuilt total at the end.
                    Hauptforderung = _recalcState.Hauptforderung

                    'Reset '_hf und _zinsen: Wird sowieso neu berechnet
                    _recalcState.Hauptforderung = 0.0
                    ' Both totals are rebuilt from what stays open on each record in the loops
                    ' that follow.
                    _recalcState.HfZinsen = 0.0

                    ' Consumer-loan order: principal of all records, then principal-related
                    ' interest, then dynamic interest, then the booked interest claim.
                    If _stammdaten.Verbraucherdarlehen Then

                        For Each hf In _hfSätze
                            If hf.Betrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                                ' Zinsen here holds the record's original principal, so the full
                                ' principal is logged when the record is cleared.
                                Zinsen = hf.Betrag
                                hf.Betrag -= Betrag
                                If hf.Betrag < 0.004999999999999 Then
                                    AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                    Betrag = -hf.Betrag
                                    hf.Betrag = 0.0
                                Else
                                    AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                    Betrag = 0.0
                                End If
                            End If

                            ' Added for every record, paid or not, so the rebuilt principal equals
                            ' the sum of open record principals.
                            _recalcState.Hauptforderung += hf.Betrag 'VZ

                        Next hf

                        ' Principal-related interest comes second for consumer loans, and only for
                        ' Automatik or NACHBGB. Other modes leave it open but still count it in
                        ' HfZinsen.
                        Text = "Zinsen HF-Nr."
                        'verbuche hauptforderungsbezogene Zinsen
                        For Each hf In _hfSätze
                            If hf.MbZinsbetrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                                ' In other modes the interest is skipped, but the remaining
                                ' payment still goes on to the dynamic and booked interest below.
                                If Verteilung = Zahlungsverteilung.Automatik OrElse Verteilung = Zahlungsverteilung.NACHBGB Then
                                    Zinsen = hf.MbZinsbetrag

                                    hf.MbZinsbetrag -= Betrag
                                    If hf.MbZinsbetrag < 0.004999999999999 Then
                                        Me._summe.SummeHauptforderungszinsen -= (Betrag + hf.MbZinsbetrag)
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        Betrag = -hf.MbZinsbetrag
                                        hf.MbZinsbetrag = 0.0
                                    Else
                                        Me._summe.SummeHauptforderungszinsen -= Betrag
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        Betrag = 0.0
                                    End If
                                End If

                            End If

                            _recalcState.HfZinsen += hf.MbZinsbetrag 'VZ

                        Next hf


                        'dynamische Zinsen verbuchen
                        Text = "Zinsen ZF-Nr."
                        Dim lfdNummer = 0
                        ' Unlike elsewhere, dynamic claims are labelled with a local counter
                        ' rather than their own running number. The counter counts only claims
                        ' that were actually paid. Example: if the first claim has no interest and
                        ' the second is paid, the line reads number 1.
                        For Each hf In _dynamischeZinsforderungen

                            'Zinsbetrag des HfSatzes verbuchen
                            If hf.MbZinsbetrag > 0.0 AndAlso Betrag > 0.004999999999999 Then

                                ' Any interest above 0.0 qualifies here, not only amounts above
                                ' the half-cent threshold.
                                lfdNummer += 1

                                Zinsen = hf.MbZinsbetrag

                                hf.MbZinsbetrag -= Betrag
                                If hf.MbZinsbetrag < 0.004999999999999 Then
                                    Me._summe.SummeHauptforderungszinsen -= (Betrag + hf.MbZinsbetrag)
                                    ' The counter is incremented before the label is built, so
                                    ' numbering starts at 1.
                                    AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, $"{Text}{Chr(160)}{lfdNummer}", False)
                                    Betrag = -hf.MbZinsbetrag
                                    hf.MbZinsbetrag = 0.0
                                Else
                                    Me._summe.SummeHauptforderungszinsen -= Betrag
                                    AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, $"{Text}{Chr(160)}{lfdNummer}", False)
                                    Betrag = 0.0
                                End If
                            End If

                            _recalcState.HfZinsen += hf.MbZinsbetrag 'VZ

                        Next hf

                        ' The booked interest claim is paid last for consumer loans, and in every
                        ' mode that reaches this branch.
                        If _recalcState.GebuchteZinsforderung > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                            Text = "gebuchte Zinsforderung"
                            Zinsen = _recalcState.GebuchteZinsforderung
                            _recalcState.GebuchteZinsforderung -= Betrag
                            If _recalcState.GebuchteZinsforderung < 0.004999999999999 Then
                                Me._summe.SummeHauptforderungszinsen -= (Betrag + _recalcState.GebuchteZinsforderung)
                                AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, Text, False)
                                Betrag = -_recalcState.GebuchteZinsforderung
                                _recalcState.GebuchteZinsforderung = 0.0
                            Else
                                Me._summe.SummeHauptforderungszinsen -= Betrag
                                AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, Text, False)
                                Betrag = 0.0
                            End If
                        End If

                        ' What remains of the booked claim is counted as open interest. Any
                        ' payment still left after this stays in the ByRef parameter.
                        _recalcState.HfZinsen += _recalcState.GebuchteZinsforderung 'VZ

                    Else

                        ' Non-consumer order: booked interest claim (Automatik only), then dynamic
                        ' interest, then per record its interest followed by its principal.
                        Text = "gebuchte Zinsforderung"
                        'verbuche gebuchte Zinsforderung

                        If Verteilung = Zahlungsverteilung.Automatik AndAlso _recalcState.GebuchteZinsforderung > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                            ' Under modes other than Automatik the booked claim is not paid, but
                            ' it is still added to HfZinsen further down.
                            Zinsen = _recalcState.GebuchteZinsforderung
                            _recalcState.GebuchteZinsforderung -= Betrag
                            If _recalcState.GebuchteZinsforderung < 0.004999999999999 Then
                                Me._summe.SummeHauptforderungszinsen -= (Betrag + _recalcState.GebuchteZinsforderung)
                                AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, Text, False)
                                Betrag = -_recalcState.GebuchteZinsforderung
                                _recalcState.GebuchteZinsforderung = 0.0
                            Else
                                Me._summe.SummeHauptforderungszinsen -= Betrag
                                AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, Text, False)
                                Betrag = 0.0
                            End If
                        End If

                        ' Dynamic claims here use their own running numbers in the label, unlike
                        ' in the consumer-loan branch.
                        Text = "Zinsen ZF-Nr."
                        'verbuche dynamische Forderungen
                        For Each hf In _dynamischeZinsforderungen
                            If hf.MbZinsbetrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                                Zinsen = hf.MbZinsbetrag

                                hf.MbZinsbetrag -= Betrag
                                If hf.MbZinsbetrag < 0.004999999999999 Then
                                    Me._summe.SummeHauptforderungszinsen -= (Betrag + hf.MbZinsbetrag)
                                    AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                    Betrag = -hf.MbZinsbetrag
                                    hf.MbZinsbetrag = 0.0
                                Else
                                    Me._summe.SummeHauptforderungszinsen -= Betrag
                                    AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                    Betrag = 0.0
                                End If
                            End If
                            _recalcState.HfZinsen += hf.MbZinsbetrag 'VZ
                        Next hf

                        ' Each record is processed completely, interest then principal, before
                        ' moving on. A payment that runs out therefore stops partway through one
                        ' record.
                        For Each hf In _hfSätze


                            ' The label is reset on every pass because the principal step of the
                            ' previous record changed it.
                            Text = "Zinsen HF-Nr."
                            'verbuche hauptforderungsbezogene Zinsen
                            If hf.MbZinsbetrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                                If Verteilung = Zahlungsverteilung.Automatik OrElse Verteilung = Zahlungsverteilung.NACHBGB Then
                                    Zinsen = hf.MbZinsbetrag

                                    hf.MbZinsbetrag -= Betrag
                                    If hf.MbZinsbetrag < 0.004999999999999 Then
                                        Me._summe.SummeHauptforderungszinsen -= (Betrag + hf.MbZinsbetrag)
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        Betrag = -hf.MbZinsbetrag
                                        hf.MbZinsbetrag = 0.0
                                    Else
                                        Me._summe.SummeHauptforderungszinsen -= Betrag
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        Betrag = 0.0
                                    End If
                                End If
                            End If

                            Text = "HF-Nr."
                            'verbuche hauptforderungsbezogene Hauptforderung
                            If hf.Betrag > 0.004999999999999 AndAlso Betrag > 0.004999999999999 Then
                                ' Always true in this branch because the enclosing block already
                                ' requires one of these modes.
                                If Verteilung = Zahlungsverteilung.Automatik OrElse Verteilung > Zahlungsverteilung.GebuchteZinsforderungen Then

                                    Zinsen = hf.Betrag
                                    hf.Betrag -= Betrag
                                    ' The test is against exactly 0.0, so a sub-cent remainder
                                    ' leaves the record open with a tiny positive principal
                                    ' instead of clearing it.
                                    If hf.Betrag < 0.0 Then
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Zinsen, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        Betrag = -hf.Betrag
                                        hf.Betrag = 0.0
                                    Else
                                        AddZeilenweiseZahlungsverrechnung(fokoView, Betrag, 0, String.Format("{0}{1}{2}", Text, Chr(160), hf.LfdNummer), False)
                                        Betrag = 0.0
                                    End If
                                End If

                            End If

                            _recalcState.HfZinsen += hf.MbZinsbetrag 'VZ
                            ' Totals are accumulated after both settle steps of a record, so they
                            ' reflect the final open amounts.
                            _recalcState.Hauptforderung += hf.Betrag 'VZ
                        Next hf

                        _recalcState.HfZinsen += _recalcState.GebuchteZinsforderung
                        ' Any payment left after all items lowers the rebuilt principal below the
                        ' sum of the records. A negative principal means overpayment.
                        _recalcState.Hauptforderung -= Betrag

                    End If

                    'HF wieder abziehen
                    If Hauptforderung < 0.0 Then
                        ' A negative principal from before this payment is an earlier overpayment.
                        ' It is carried into the rebuilt total, which otherwise only sums
                        ' non-negative record amounts.
                        _recalcState.Hauptforderung += Hauptforderung
                    End If

                    ' Sub-cent interest residues are treated as zero so that later threshold tests
                    ' see a cleared interest total.
                    If _recalcState.HfZinsen < 0.004999999999999 Then
                        _recalcState.HfZinsen = 0.0
                    End If

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Buchung "Forderung erlassen". Interne Methode, die die Brute Force Buchungslogik enthält. Benötigt als Übergabeparameter nur dei Buchung
    ''' und die Foderungsliste.
    ''' </summary>
    ''' <param name="buchung"></param>
    ''' <param name="forderungen">Die Hauptforderung der Buchung muss immer in forderungen an der Stelle "buchung.HfNummer -1" vorhanden sein</param>
    ''' <remarks></remarks>
    Private Sub VerbucheHfErlassKomplett(buchung As ClsFokoBuchung, forderungen As ColFokoHfSatz)
        ' Dummy-Buchung ohne Betrag, damit die Brute Force Buchungsmethode sicher den KOMPLETTEN Ausbuchungsbetrag der Forderung in _hf abzieht.
        Dim buchungOhneBetrag = DirectCast(buchung.Clone(), ClsFokoBuchung)
        ' A zero amount makes the partial-amount method pass Nothing to ErlasseForderung instead
        ' of an amount. The clone keeps the caller's booking unchanged.
        buchungOhneBetrag.Betrag = 0
        ' The booking's HfNumber is 1-based. If it does not name a record in forderungen, the
        ' called method only appends a failure note.
        VerbucheHfErlassTeilbetrag(buchungOhneBetrag, forderungen)
    End Sub

    ''' <summary>
    ''' Waives interest across the given records in list order until the booking amount is used up,
    ''' then writes a note on what was waived.
    ''' </summary>
    Private Sub VerbucheHfZinsErlassPauschal(buchung As ClsFokoBuchung, forderungen As ColFokoHfSatz)
        Dim buchungstextzusatz As String = String.Empty
        Dim buchungstextinfo As String = String.Empty
        Dim erlasseneZinsen As Double = 0.0

        ' Example: records with interest 40 and 100, amount 70. The first record is cleared (40 <
        ' 70), leaving 30. The second drops to 70. The note lists "1, 2" with 70.00 waived.
        Dim zuErlassenderBetrag As Double = buchung.Betrag

        If zuErlassenderBetrag > 0.004999999999999 Then
            For Each f In forderungen
                ' Records with sub-cent interest are skipped and do not appear in the list of
                ' numbers.
                If Not f.MbZinsbetrag < 0.004999999999999 Then
                    buchungstextinfo += If(String.IsNullOrEmpty(buchungstextinfo), String.Empty, ", ")
                    buchungstextinfo += f.LfdNummer.ToString()

                    ' When the interest equals the remaining amount exactly, the Else branch takes
                    ' it, leaving the record at 0 and the amount at 0.
                    If f.MbZinsbetrag < zuErlassenderBetrag Then
                        erlasseneZinsen += f.MbZinsbetrag
                        zuErlassenderBetrag -= f.MbZinsbetrag
                        f.MbZinsbetrag = 0
                    Else
                        erlasseneZinsen += zuErlassenderBetrag
                        f.MbZinsbetrag -= zuErlassenderBetrag
                        zuErlassenderBetrag = 0
                    End If

                    ' Stops as soon as the amount is used up, so later records are neither touched
                    ' nor listed.
                    If zuErlassenderBetrag < 0.004999999999999 Then
                        Exit For
                    End If
                End If
            Next

            ' If all open interest is waived and some amount is left, the note reports that rest.
            ' The format uses grouping and two decimals under the current culture.
            If zuErlassenderBetrag > 0.004999999999999 Then
                ' Es wurde der komplette übergebene Zinsbetrag erlasen, aber der Fokoansatz bietet keinen höheren purzentualen Zinserlass
                buchungstextzusatz = $", von Zinsen der Hauptforderung Nr. {buchungstextinfo}" _
                                + $" wurden erlassen {erlasseneZinsen.ToString("#,###,##0.00")} {Währung}, Restbetrag {zuErlassenderBetrag.ToString("#,###,##0.00")} {Währung}"
            ElseIf erlasseneZinsen > 0.004999999999999 Then
                buchungstextzusatz = $", von Zinsen der Hauptforderung Nr. {buchungstextinfo}" _
                                + $" wurden erlassen  {erlasseneZinsen.ToString("#,###,##0.00")} {Währung}"
            Else
                ' Reached when no record had open interest to waive. The totals below then change
                ' by 0.
                buchungstextzusatz = " (Zinserlass konnte nicht verrechnet werden)"
            End If


            ' Änderungen durchführen
            _recalcState.HfZinsen -= erlasseneZinsen
            'VZ
            _summe.SummeHauptforderungszinsen -= erlasseneZinsen
            ' The waived interest is moved from the open-interest total into the waived-interest
            ' total, so their sum stays the same.
            _summe.SummeErlassenerHfZinsen += erlasseneZinsen

        End If

        'Buchungszusatz mit ausgebener Info
        _recalcState.Text = $"{buchung.Buchungstext}{buchungstextzusatz}"

    End Sub

    ''' <summary>
    ''' Buchung "Forderung erlassen". Interne Methode, die die Brute Force Buchungslogik enthält. Erlässt den FokoSatz solange, bis der übergebene Betrag aufgebraucht ist.
    ''' Ist der Betrag größer als der Fokosatz-Wert, wird der Fokosatz auf 0 gesetzt. Der Buchungszusatz beinhatet die Nummer der betroffenen Fokosätze und die Summe
    ''' der dafür erlassenen Beträge.
    ''' </summary>
    ''' <param name="buchung"></param>
    ''' <param name="forderungen"></param>
    ''' <remarks></remarks>
    Private Sub VerbucheHfErlassPauschal(buchung As ClsFokoBuchung, forderungen As ColFokoHfSatz)
        Dim buchungstextzusatz As String = String.Empty
        Dim buchungstextinfo As String = String.Empty
        Dim erlasseneHauptforderungen As Double = 0.0

        ' Waives open principal across the given records in list order until the booking amount is
        ' used up. Principal is handled the same way the interest method handles interest.
        Dim zuErlassenderBetrag As Double = buchung.Betrag

        If zuErlassenderBetrag > 0.004999999999999 Then
            For Each f In forderungen
                ' Records with sub-cent principal are skipped and not named in the note.
                If Not f.Betrag < 0.004999999999999 Then
                    buchungstextinfo += If(String.IsNullOrEmpty(buchungstextinfo), String.Empty, ", ")
                    buchungstextinfo += f.LfdNummer.ToString()

                    ' Example: principals 500 and 300, amount 600. The first record is cleared,
                    ' leaving 100. The second drops to 200. 600 is reported for numbers "1, 2".
                    If f.Betrag < zuErlassenderBetrag Then
                        erlasseneHauptforderungen += f.Betrag
                        zuErlassenderBetrag -= f.Betrag
                        f.Betrag = 0
                    Else
                        erlasseneHauptforderungen += zuErlassenderBetrag
                        f.Betrag -= zuErlassenderBetrag
                        zuErlassenderBetrag = 0
                    End If

                    If zuErlassenderBetrag < 0.004999999999999 Then
                        Exit For
                    End If
                End If
            Next

            ' Amount left over after all open principal is waived is reported as a rest, not
            ' carried anywhere else.
            If zuErlassenderBetrag > 0.004999999999999 Then
                ' Es wurde der komplette übergebene HF-Betrag erlasen, aber der Fokoansatz bietet keinen höheren HF-Betrag zum Erlass
                buchungstextzusatz = $", von Hauptforderung Nr. {buchungstextinfo}" _
                    + $" wurden erlassen {erlasseneHauptforderungen.ToString("#,###,##0.00")} {Währung}, Restbetrag {zuErlassenderBetrag.ToString("#,###,##0.00")} {Währung}"

            ElseIf erlasseneHauptforderungen > 0.004999999999999 Then
                ' The double space before the amount differs from the rest branch's text.
                buchungstextzusatz = $", von Hauptforderung Nr. {buchungstextinfo}" _
                    + $" wurden erlassen  {erlasseneHauptforderungen.ToString("#,###,##0.00")} {Währung}"

            Else
                ' Reached when no record had open principal above the threshold.
                buchungstextzusatz = " (Forderungserlass konnte nicht verrechnet werden)"
            End If


            ' Änderungen durchführen
            _recalcState.Hauptforderung -= erlasseneHauptforderungen
            ' The waived principal moves from the open-principal total into the waived-principal
            ' total.
            _summe.SummeHauptforderungen -= erlasseneHauptforderungen
            _summe.SummeErlassenerHf += erlasseneHauptforderungen

        End If

        'Buchungszusatz mit ausgebener Info
        _recalcState.Text = $"{buchung.Buchungstext}{buchungstextzusatz}"

    End Sub

    ''' <summary>
    ''' Waives principal on the single record named by the booking's 1-based HfNumber. An amount at
    ''' or below the threshold is passed to ErlasseForderung as Nothing.
    ''' </summary>
    Private Sub VerbucheHfErlassTeilbetrag(buchung As ClsFokoBuchung, forderungen As ColFokoHfSatz)
        Dim buchungstextzusatz As String = String.Empty
        Dim erlasseneHauptforderung As Double = 0.0
        ' An out-of-range number only produces a failure note. The waived amount stays 0, so the
        ' totals below are unchanged.
        If buchung.HfNummer < 1 OrElse buchung.HfNummer > forderungen.Count() Then
            buchungstextzusatz = " (Forderungserlass konnte nicht verrechnet werden)"
        Else
            ' HfNumber is 1-based while the collection index is 0-based.
            Dim forderung = forderungen(buchung.HfNummer - 1)

            ' Nothing is used instead of a zero amount. The complete-waiver method relies on this
            ' by zeroing the amount on its clone.
            Dim betrag As Double? = Nothing
            If buchung.Betrag > 0.004999999999999 Then
                betrag = buchung.Betrag
            End If

            ' The waived amount is measured as the record's principal before minus after the call.
            ' The totals therefore reflect whatever ErlasseForderung actually removed.
            erlasseneHauptforderung = forderung.Betrag
            Dim erlassResult = ErlasseForderung(forderung, betrag)
            erlasseneHauptforderung -= forderung.Betrag

            ' The note comes from ErlasseForderung's result and is appended to the booking text.
            buchungstextzusatz = erlassResult.Message
        End If

        'Buchungszusatz mit ausgebener Info
        _recalcState.Text = $"{buchung.Buchungstext}{buchungstextzusatz}"

        ' Änderungen durchführen
        _recalcState.Hauptforderung -= erlasseneHauptforderung
        ' Unlike the spread-waiver method, only the open-principal totals are lowered here.
        _summe.SummeHauptforderungen -= erlasseneHauptforderung
    End Sub

    ''' <summary>
    ''' Waives all interest of one record by cloning the booking with a zero amount and delegating
    ''' to the partial interest-waiver method. The caller's booking keeps its amount.
    ''' </summary>
    Private Sub VerbucheHfZinsErlassKomplett(buchung As ClsFokoBuchung, forderungen As ColFokoHfSatz)
        Dim buchungOhneBetrag = DirectCast(buchung.Clone(), ClsFokoBuchung)
        buchungOhneBetrag.Betrag = 0
        ' The zero amount on the clone stands for waiving the record's interest completely.
        VerbucheHfZinsErlassTeilbetrag(buchungOhneBetrag, forderungen)
    End Sub

End Class

End Namespace
