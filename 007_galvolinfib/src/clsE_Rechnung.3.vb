' Builds the rows of part 2 of the income-surplus statement (Teil2) from the journal table.
' Journal rows are summed per account, once for the AR type and once for the AUG type. It then
' walks the AUG accounts in account order and adds one row per account to Teil2, with income, tax,
' payout and each one's percentage share. Depending on Radat(253), it inserts subtotal rows
' whenever the account prefix changes. It ends with a grand total row.
Imports talrevik.business.finanzbuchhaltung
Imports talrevik.business.stammdaten
Imports talrevik.common
Imports talrevik.common.generic
Imports galvolin.common.ramain

Partial Public Class clsEÜRechnung


#Region "Berechnungsfunktionen"

#Region "Teil 2 Aufzeichnungen über Betriebseinnahmen"
    ''' <summary>
    ''' Clears and refills Teil2 and always returns True. When Radat(111) contains "N", the passed
    ''' dGesamtEinnahme is ignored and recomputed from the AR net sums.
    ''' </summary>
    Private Function erstelle_teil2(ByVal kontenliste As List(Of KontenZeile), ByVal datumvon As Date, ByVal datumbis As Date, ByVal dGesamtEinnahme As Decimal) As Boolean

        ' Column layout shared by dSumme and dGruppensumme: 0 income, 1 tax, 2 income percentage,
        ' 3 payout, 4 payout percentage.
        Dim dSumme(4) As Decimal
        ' Running totals for the current account group, zeroed each time a group subtotal is
        ' written.
        Dim dGruppensumme(4) As Decimal

        Dim iSteuerTeilung As Integer = 100
        Dim iKontonr, iVorgänger As Integer

        Dim cBezeichnung_Konto As String

        Dim dGesamtnettoauszahlung As Decimal

        ' Defaults to 100 (two-digit prefix groups). "2" switches to 10 (three-digit prefixes).
        ' "5" is checked last, so it wins and sets -1, which turns grouping off.
        If RARuntime.Instance.Radat(253).Contains("2") Then iSteuerTeilung = 10
        If RARuntime.Instance.Radat(253).Contains("5") Then iSteuerTeilung = -1
        '###########################################################################################
        Teil2.Clear()

        '###########################################################################################

        '2.Teil Berechnung (EÜ Fiskus -Erlöse)
        '######################################################################################
        'Alle vorhandenen Einnahmen in eine Liste zusammenfassen.
        Dim query = From row In fibuds.JournalTab
                    Where row.SAR.Equals(RARuntime.Instance.finanzbuchhaltung.AR)
                    Group By konto = row.Sako Into Brutto = Sum(row.EinnahmeBrutto),
                                                   Netto = Sum(row.Einnahmenetto),
                                                   Steuer = Sum(row.MwStBetrag)
                    Select konto, Brutto, Netto, Steuer

        ' One entry per account, with summed gross, net and tax, for journal rows whose SAR equals
        ' AR.
        Dim ListeKonten = query.ToList()

        '###################################################################################
        Dim queryaus = From row In fibuds.JournalTab
                       Where row.SAR.Equals(RARuntime.Instance.finanzbuchhaltung.AUG)
                       Order By row.Sako
                       Group By konto = row.Sako Into Brutto = Sum(row.EinnahmeBrutto),
                                                      Netto = Sum(row.Einnahmenetto),
                                                      Steuer = Sum(row.MwStBetrag)
                       Select konto, Brutto, Netto, Steuer

        ' The Order By on Sako keeps accounts sharing a prefix next to each other, which the
        ' group-change check in the loop depends on.
        Dim ListeKontenaus = queryaus.ToList()

        ' The "N" flag selects net amounts for the percentage bases. Otherwise payouts are based
        ' on gross and income keeps the caller's total.
        If RARuntime.Instance.Radat(111).Contains("N") Then
            dGesamtEinnahme = ListeKonten.Select(Function(p) p.Netto).Sum()
            dGesamtnettoauszahlung = ListeKontenaus.Select(Function(p) p.Netto).Sum()
        Else
            dGesamtnettoauszahlung = ListeKontenaus.Select(Function(p) p.Brutto).Sum()
        End If

        'Einnahmen

        For iZaehlerKontenliste As Integer = 0 To ListeKontenaus.Count - 1

            Dim sKonto As String = ListeKontenaus.Item(iZaehlerKontenliste).konto

            Dim cDsteuer As Decimal = 0
            Dim dEinnahme As Decimal = 0
            Dim dAuszahlung As Decimal = 0

            ' Pairs the AUG account with the AR group of the same account.
            Dim ListeMwst = ListeKonten.FindAll(Function(p) p.konto.Equals(sKonto))

            ' Income, tax and payout are filled only when a matching AR group exists. Otherwise
            ' the account's row and totals get zeros.
            If ListeMwst.Count > 0 Then
                Dim kEinnahme = ListeMwst(0)
                cDsteuer = kEinnahme.Steuer
                If RARuntime.Instance.Radat(111).Contains("N") Then
                    dEinnahme = kEinnahme.Netto
                    dAuszahlung = ListeKontenaus.Item(iZaehlerKontenliste).Netto
                Else
                    dEinnahme = kEinnahme.Brutto
                    dAuszahlung = ListeKontenaus.Item(iZaehlerKontenliste).Brutto
                End If
            End If


            If iSteuerTeilung > 0 Then
                'gruppen ausgeben

                If iVorgänger = 0 Then
                    'Gruppe merken

                    Select Case iSteuerTeilung
                        Case 10
                            ' Group key from the account prefix, e.g. "8415" gives 8410 here and
                            ' 8400 in the Case 100 branch. CInt throws if the prefix is not
                            ' numeric.
                            iVorgänger = CInt(StringExtensions.RASubString(sKonto, 0, 3) & "0")
                        Case 100
                            iVorgänger = CInt(StringExtensions.RASubString(sKonto, 0, 2) & "00")

                    End Select

                Else

                    Select Case iSteuerTeilung
                        Case 10
                            iKontonr = CInt(StringExtensions.RASubString(sKonto, 0, 3) & "0")

                        Case 100
                            iKontonr = CInt(StringExtensions.RASubString(sKonto, 0, 2) & "00")
                    End Select


                    ' A new prefix closes the previous group: its subtotal is written before the
                    ' current account's amounts are added, then the new key is remembered.
                    If iKontonr <> iVorgänger Then

                        addiereZeileTeil(Teil2)
                        addiereZeileTeil(Teil2, "(SUMME GRUPPE " & iVorgänger.ToString & ")", dGruppensumme(0), dGruppensumme(1), dGruppensumme(2), dGruppensumme(3), dGruppensumme(4))
                        addiereZeileTeil(Teil2)

                        dGruppensumme(0) = 0
                        dGruppensumme(1) = 0
                        dGruppensumme(2) = 0
                        dGruppensumme(3) = 0
                        dGruppensumme(4) = 0

                        iVorgänger = iKontonr

                    End If

                End If


            End If

            Dim dprozent1 As Decimal = 0
            Dim dprozent2 As Decimal = 0

            ' Share of the column total, e.g. 2500 of 10000 gives 25. A zero total leaves the
            ' percentage at 0 instead of dividing by zero.
            If Not dGesamtEinnahme = 0 Then dprozent1 = (dEinnahme / dGesamtEinnahme) * 100
            If Not dGesamtnettoauszahlung = 0 Then dprozent2 = (dAuszahlung / dGesamtnettoauszahlung) * 100

            'Summe aufbauen
            dSumme(0) += dEinnahme
            dSumme(1) += cDsteuer
            dSumme(2) += dprozent1
            dSumme(3) += dAuszahlung
            dSumme(4) += dprozent2

            'Gruppensumme aufbauen

            dGruppensumme(0) += dEinnahme
            dGruppensumme(1) += cDsteuer
            dGruppensumme(2) += dprozent1
            dGruppensumme(3) += dAuszahlung
            dGruppensumme(4) += dprozent2


            '###############################################################################

            cBezeichnung_Konto = "nicht angelegt"

            ' The account name comes from the passed chart of accounts, with the "nicht angelegt"
            ' text kept when no entry matches.
            Dim ialIDN As List(Of KontenZeile) = kontenliste.FindAll(Function(p) p.sKontonummer.Equals(sKonto))

            If ialIDN.Count > 0 Then
                'Kontobezeichnung vorhanden?

                cBezeichnung_Konto = ialIDN(0).sBezeichnung

            End If
            '#################################################################################

            addiereZeileTeil(Teil2, sKonto & " " & cBezeichnung_Konto, dEinnahme, cDsteuer, dprozent1, dAuszahlung, dprozent2)

        Next

        ' Writes the last open group's subtotal, which no prefix change closes. With no accounts,
        ' this is group 0 with zeros.
        If iSteuerTeilung > 0 Then
            addiereZeileTeil(Teil2)
            addiereZeileTeil(Teil2, "(SUMME GRUPPE " & iVorgänger.ToString & ")", dGruppensumme(0), dGruppensumme(1), dGruppensumme(2), dGruppensumme(3), dGruppensumme(4))
        End If

        'Summen drucken
        addiereZeileTeil(Teil2)
        addiereZeileTeil(Teil2)
        addiereZeileTeil(Teil2)
        ' Grand total over all accounts, including the summed percentages.
        addiereZeileTeil(Teil2, "EINNAHMEN (Erlöse) ", dSumme(0), dSumme(1), dSumme(2), dSumme(3), dSumme(4))

        Return True
    End Function

#End Region

#End Region

End Class
