' Builds the third part of the report by summing the journal rows in the date range per Sako
' account and writing one line per account in account order, with shares of two totals. Group
' subtotals are inserted whenever the leading digits of the account change, and a grand total line
' closes the part. Runtime settings 111 and 253 choose net or gross amounts and the grouping
' width.
Imports galvolin.common.ramain

Partial Public Class clsEÜRechnung


    Private Function erstelle_teil3(ByVal kontenliste As List(Of KontenZeile), ByVal datumvon As Date, ByVal datumbis As Date, ByVal dGesamtausgabe As Decimal) As Boolean

        ' Both arrays use the same slots: 0 amount, 1 tax, 2 share of dGesamtausgabe, 3 amount
        ' from the ordered list, 4 share of the second total.
        Dim gesamt(4) As Decimal
        Dim gruppen(4) As Decimal
        Dim aktuellegruppe As Integer
        Dim gruptiersteln As Integer
        Dim gruptiertes As Integer

        Dim gesamteingenominus As Decimal

        ' 100 groups by the first two digits, 10 by the first three, and -1 turns grouping off;
        ' the "5" check runs last, so it wins if both digits are present.
        gruptiersteln = 100
        If RARuntime.Instance.RADat(253).Contains("2") Then gruptiersteln = 10
        If RARuntime.Instance.RADat(253).Contains("5") Then gruptiersteln = -1

        Teil3.Clear()

        'ich berechne hier also zuerst die gesamteinnahmen damit ich sie
        'als divisor für die weitere berechnung habe

        gesamteingenominus = 0


        ' eingelist is only used as a lookup per account, so its order doesn't matter, while
        ' cazlist below sets the output order.
        Dim eingelist = (From t As FibuDataset.JournalTabRow In fibuds.JournalTab _
            Where t.Buchungsdatum >= datumvon AndAlso t.Buchungsdatum <= datumbis _
            Group t By konto = t.Sako Into Brutto = Sum(t.Ausgabebrutto), Netto = Sum(t.Ausgabenetto), Steuer = Sum(t.MwStBetrag) _
            Select konto = konto, Brutto = Brutto, Netto = Netto, Steuer = Steuer).ToList

        Dim cazlist = (From t As FibuDataset.JournalTabRow In fibuds.JournalTab _
            Where t.Buchungsdatum >= datumvon AndAlso t.Buchungsdatum <= datumbis _
            Order By t.Sako _
            Group t By konto = t.Sako Into Brutto = Sum(t.Ausgabebrutto), Netto = Sum(t.Ausgabenetto), Steuer = Sum(t.MwStBetrag) _
            Select konto = konto, Brutto = Brutto, Netto = Netto, Steuer = Steuer).ToList



        ' In net mode the passed-in dGesamtausgabe is replaced by the net sum, so both share
        ' columns are based on net amounts.
        If RARuntime.Instance.RADat(111).Contains("N") Then
            dGesamtausgabe = eingelist.Sum(Function(p) p.Netto)

            gesamteingenominus = cazlist.Sum(Function(p) p.Netto)

        Else
            gesamteingenominus = cazlist.Sum(Function(p) p.Brutto)

        End If


        For n As Integer = 0 To cazlist.Count - 1

            Dim Netto As Decimal
            Dim Betrag As Decimal
            Dim BetragN As Decimal

            Dim tcaz As New eingenominus


            Netto = 0
            Betrag = 0
            BetragN = 0

            tcaz.tkonto = cazlist(n).konto

            Dim temparray = eingelist.FindAll(AddressOf tcaz.vergleichkonto)
            If temparray.Count > 0 Then
                ' Netto actually holds the tax sum of the first match; without a match all three
                ' values stay zero.
                Netto = temparray(0).Steuer
                If RARuntime.Instance.RADat(111).Contains("N") Then
                    Betrag = temparray(0).Netto
                    BetragN = cazlist(n).Netto
                Else
                    Betrag = temparray(0).Brutto
                    BetragN = cazlist(n).Brutto
                End If
            End If

            If gruptiersteln > 0 Then
                If aktuellegruppe = 0 Then
                    Select Case gruptiersteln
                        Case 10
                            ' The account must start with three (or two) characters that parse as
                            ' a number, e.g. "4711" gives 4710 with width 10 and 4700 with width
                            ' 100.
                            aktuellegruppe = CInt((tcaz.tkonto.Substring(0, 3)) & "0")
                        Case 100
                            aktuellegruppe = CInt((tcaz.tkonto.Substring(0, 2)) & "00")
                    End Select

                    ' The first account only sets the starting group, so no subtotal is printed
                    ' before it.
                    GoTo label1
                End If

                Select Case gruptiersteln
                    Case 10
                        gruptiertes = CInt((tcaz.tkonto.Substring(0, 3)) & "0")
                    Case 100
                        gruptiertes = CInt((tcaz.tkonto.Substring(0, 2)) & "00")
                End Select

                If gruptiertes = aktuellegruppe Then GoTo label1

                ' A change of group prints the finished subtotal and resets the running sums
                ' before this account is counted into the new group.
                addiereZeileTeil(Teil3)

                addiereZeileTeil(Teil3, "(SUMME GRUPPE " & aktuellegruppe.ToString & ")", gruppen(0), gruppen(1), gruppen(2), gruppen(3), gruppen(4))

                addiereZeileTeil(Teil3)

                gruppen(0) = 0
                gruppen(1) = 0
                gruppen(2) = 0
                gruppen(3) = 0
                gruppen(4) = 0


                aktuellegruppe = gruptiertes


            End If

label1:         Dim pcentbuto As Decimal = 0
            Dim pdceurto As Decimal = 0


            ' The zero checks avoid a division error; e.g. Betrag 250 against a total of 1000
            ' gives a share of 25.
            If dGesamtausgabe <> 0 Then pcentbuto = (Betrag / dGesamtausgabe) * 100

            If gesamteingenominus <> 0 Then pdceurto = (BetragN / gesamteingenominus) * 100


            gesamt(0) += Betrag
            gesamt(1) += Netto
            gesamt(2) += pcentbuto
            gesamt(3) += BetragN
            gesamt(4) += pdceurto

            gruppen(0) += Betrag
            gruppen(1) += Netto
            gruppen(2) += pcentbuto
            gruppen(3) += BetragN
            gruppen(4) += pdceurto

            ' The label stays "nicht angelegt" when kontenliste has no matching entry.
            Dim Kontobe As String = "nicht angelegt"
            Dim temparray2 As List(Of KontenZeile) = kontenliste.FindAll(AddressOf tcaz.vergleichkontobez)
            If temparray2.Count > 0 Then
                Kontobe = temparray2(0).sBezeichnung
            End If




            addiereZeileTeil(Teil3, cazlist(n).konto & " " & Kontobe, Betrag, Netto, pcentbuto, BetragN, pdceurto)

        Next

        ' Subtotals are only printed on a change of group, so the last group needs its line here.
        If gruptiersteln > 0 Then
            addiereZeileTeil(Teil3)
            addiereZeileTeil(Teil3, "(SUMME GRUPPE " & aktuellegruppe.ToString & ")", gruppen(0), gruppen(1), gruppen(2), gruppen(3), gruppen(4))

        End If

        addiereZeileTeil(Teil3)
        addiereZeileTeil(Teil3)
        addiereZeileTeil(Teil3)

        ' The grand total covers all accounts, whatever the grouping.
        addiereZeileTeil(Teil3, "AUSGABEN (Aufwand) ", gesamt(0), gesamt(1), gesamt(2), gesamt(3), gesamt(4))

        Return True

    End Function

End Class
