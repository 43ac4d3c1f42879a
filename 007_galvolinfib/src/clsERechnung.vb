' Builds a per-SB summary of income and expenses from the rows of SozienTab, and appends header,
' sum and blank rows to that table as a side effect. The method first takes a snapshot of the
' existing rows and totals gross and VAT per side. It then adds the synthetic rows, groups each
' side's rows by SortSpalte and computes shares and case counts per group. The first character of
' SortSpalte decides how a group is treated. Codes 1, 2 and 3 are handled on the income side and
' 5, 6 and 7 on the expense side. The income list is returned first, followed by the expense list.
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports talrevik.business.fib.Rechnungen
Imports talrevik.business.stammdaten
Imports talrevik.business.zwangsvollstreckung
Imports talrevik.central.database.tier
Imports talrevik.central.generic.output
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports galvolin.common.ramain

Partial Public Class clsEÜRechnung
    Function SBSummieren(fibuds As FibuDataset) As List(Of sbzeile)
        ' The snapshot is taken before any synthetic rows are added, so the four totals below
        ' cover only the original rows.
        Dim sbliste = (From j In fibuds.SozienTab.ToList
                       Select j.SB, j.cBetrag, j.cMwSt, j.cAnteil, j.SortSpalte, j.Einnahme).ToList

        'Einnahmen und Ausgaben aus aktuellen Journalzeilen bestimmen
        'Leerzeile einfügen
        Dim hrow As FibuDataset.SozienTabRow = fibuds.SozienTab.NewSozienTabRow
        With hrow
            ' The heading text changes when configuration entry 184 contains "200".
            If RARuntime.Instance.RADat(184).Contains("200") = True Then
                .SB = "EINNAHMEN NACH SOZIEN (8001-8999)"
            Else
                .SB = "EINNAHMEN NACH SB gemäß Selektion"
            End If
            .cMwSt = 0.0
            .cBetrag = 0.0
            .cAnteil = 0.0
            ' SortSpalte "0" sorts this heading first, and no Case in the loops matches it, so its
            ' values stay as set here.
            .SortSpalte = "0"
            .sAktennummer = ""
            .iLfdNr = 0
            .zuIDJourTab = 0
        End With
        fibuds.SozienTab.AddSozienTabRow(hrow)

        ' All four totals come from the snapshot and split the rows by the Einnahme flag.
        Dim sumez = (From s In sbliste
                     Where s.Einnahme = True
                     Select s.cBetrag).Sum

        Dim sumezst = (From s In sbliste
                       Where s.Einnahme = True
                       Select s.cMwSt).Sum

        Dim sumaz = (From s In sbliste
                     Where s.Einnahme = False
                     Select s.cBetrag).Sum
        Dim sumazst = (From s In sbliste
                      Where s.Einnahme = False
                      Select s.cMwSt).Sum
        'Summenzeile anfügen
        hrow = fibuds.SozienTab.NewSozienTabRow
        hrow.SB = "SUMMEN"
        hrow.cMwSt = sumezst
        hrow.cBetrag = sumez
        hrow.cAnteil = 0.0
        ' Code "3" marks the income sum row; the income loop later fills its case count and share
        ' with the running totals.
        hrow.SortSpalte = "3"
        hrow.sAktennummer = ""
        hrow.iLfdNr = 0
        hrow.zuIDJourTab = 0
        fibuds.SozienTab.AddSozienTabRow(hrow)

        'Leerzeile einfügen
        hrow = fibuds.SozienTab.NewSozienTabRow
        hrow.SB = ""
        hrow.cMwSt = 0.0
        hrow.cBetrag = 0.0
        hrow.cAnteil = 0.0
        ' Codes "4", "5" and "7" place the blank line, the expense heading and the expense sum
        ' after all income groups.
        hrow.SortSpalte = "4"
        hrow.sAktennummer = ""
        hrow.iLfdNr = 0
        hrow.zuIDJourTab = 0
        hrow.Einnahme = False
        fibuds.SozienTab.AddSozienTabRow(hrow)

        'Ausgaben nach sonstigen Sozienkriterien die keine Sozienkz sind Gegenverbuchung der seinerzeit in den FibuDataset kopierten Sozienkz
        'Überschrift einfügen
        hrow = fibuds.SozienTab.NewSozienTabRow
        hrow.SB = "AUSGABEN NACH SB gemäß Selektion"
        hrow.cMwSt = 0.0
        hrow.cBetrag = 0.0
        hrow.cAnteil = 0.0
        hrow.SortSpalte = "5"
        hrow.sAktennummer = ""
        hrow.iLfdNr = 0
        hrow.zuIDJourTab = 0
        hrow.Einnahme = False
        fibuds.SozienTab.AddSozienTabRow(hrow)

        'Summenzeile anfügen
        hrow = fibuds.SozienTab.NewSozienTabRow
        hrow.SB = "SUMMEN"
        hrow.cMwSt = sumazst
        hrow.cBetrag = sumaz
        hrow.cAnteil = 0.0
        hrow.SortSpalte = "7"
        hrow.sAktennummer = ""
        hrow.iLfdNr = 0
        hrow.zuIDJourTab = 0
        hrow.Einnahme = False
        fibuds.SozienTab.AddSozienTabRow(hrow)

        ' This second read includes the synthetic rows added above whenever they carry the income
        ' flag.
        sbliste = (From j In fibuds.SozienTab.ToList Where j.Einnahme = True
                   Select j.SB, j.cBetrag, j.cMwSt, j.cAnteil, j.SortSpalte, j.Einnahme).ToList

        ' This yields distinct (SB, SortSpalte) pairs in SortSpalte order, and the group join
        ' keeps that order.
        Dim sblist = (From j In fibuds.SozienTab.ToList Where j.Einnahme = True Order By j.SortSpalte
                      Select j, sortfield = j.SortSpalte
                      Select j.SB, sortfield Distinct).ToList

        Dim sollabr As List(Of sbzeile)
        ' The join matches on SortSpalte only. For example, two rows sharing one value, with
        ' cBetrag 100 and 50 and cMwSt 16 and 8, give Brutto 150, MwSt 24, Netto 126 and Anzahl 2.
        sollabr = (From s In sblist
                   Group Join j In sbliste.ToList On s.sortfield Equals j.SortSpalte Into Brutto = Sum(j.cBetrag), MwSt = Sum(j.cMwSt), Netto = Sum(j.cBetrag - j.cMwSt), Anzahl = Count()
                   Select New sbzeile(s.SB, Brutto, MwSt, Netto, Netto, Anzahl, 0.0, s.sortfield)).ToList
        Dim sollx = From t In sollabr
            Select t
        Dim sollabrx As List(Of sbzeile) = sollx.ToList
        Dim sumaktz As Integer = 0
        Dim sumaktp As Decimal = 0.0
        ' The running totals only work if rows with codes 1 and 2 come before the code 3 row,
        ' which the SortSpalte ordering provides.
        For i = 0 To sollabrx.Count - 1
            Dim zeile As sbzeile = sollabrx(i)
            Select Case zeile.sSortSpalte.Substring(0, 1)
                Case "1"
                    ' This counts distinct case numbers for this SB among income rows. The result
                    ' is at least one, because the group comes from such a row, so the division
                    ' below cannot hit zero.
                    zeile.iAnzahlAkten = (From s In fibuds.SozienTab.ToList Where s.Einnahme = True
                                          Select s.sAktennummer, s.SB
                                          Where SB = zeile.sSB Distinct).Count
                    If sumez <> 0 Then
                        ' The share is a percentage of total income gross, for example 250 / 1000
                        ' * 100 = 25.00. It stays 0 when sumez is zero.
                        zeile.cAnteil = Math.Round((zeile.cBrutto / sumez) * 100, 2)
                    End If
                    zeile.cNettoumsatz = Math.Round((zeile.cBrutto - zeile.cMwSt) / zeile.iAnzahlAkten, 2)
                    sumaktz += zeile.iAnzahlAkten
                    sumaktp += zeile.cAnteil
                Case "2"
                    ' Code 2 groups add to the share total but not to the case count.
                    zeile.iAnzahlAkten = 0
                    If sumez <> 0 Then
                        zeile.cAnteil = Math.Round((zeile.cBrutto / sumez) * 100, 2)
                    End If
                    sumaktp += zeile.cAnteil
                Case "3"
                    ' At code 3 the accumulated values from the groups before it are written into
                    ' the sum row.
                    zeile.iAnzahlAkten = sumaktz
                    zeile.cAnteil = sumaktp
            End Select
        Next

        'Fall Ausgaben

        sbliste = (From j In fibuds.SozienTab.ToList Where j.Einnahme = False
                   Select j.SB, j.cBetrag, j.cMwSt, j.cAnteil, j.SortSpalte, j.Einnahme).ToList

        Dim sblisti = (From j In fibuds.SozienTab.ToList Where j.Einnahme = False Order By j.SortSpalte
                       Select j, sortfield = j.SortSpalte
                       Select j.SB, sortfield Distinct).ToList

        Dim sollabri As List(Of sbzeile)
        sollabri = (From s In sblisti
                    Group Join j In sbliste.ToList On s.sortfield Equals j.SortSpalte Into Brutto = Sum(j.cBetrag), MwSt = Sum(j.cMwSt), Netto = Sum(j.cBetrag - j.cMwSt), Anzahl = Count()
                    Select New sbzeile(s.SB, Brutto, MwSt, Netto, Netto, Anzahl, 0.0, s.sortfield)).ToList
        Dim sollxi = From t In sollabri
                    Select t
        Dim sollabric As List(Of sbzeile) = sollxi.ToList
        ' The accumulators are reset so that the expense sums do not include income values.
        sumaktz = 0
        sumaktp = 0.0
        For i = 0 To sollabric.Count - 1
            Dim zeile As sbzeile = sollabric(i)
            Select Case zeile.sSortSpalte.Substring(0, 1)
                Case "5"
                    zeile.iAnzahlAkten = (From s In fibuds.SozienTab.ToList Where s.Einnahme = False
                                          Select s.sAktennummer, s.SB
                                          Where SB = zeile.sSB Distinct).Count
                    If sumaz <> 0 Then
                        zeile.cAnteil = Math.Round((zeile.cBrutto / sumaz) * 100, 2)
                    End If
                    ' Unlike the income branch, this branch checks for a zero case count before
                    ' dividing.
                    If zeile.iAnzahlAkten <> 0 Then
                        zeile.cNettoumsatz = Math.Round((zeile.cBrutto - zeile.cMwSt) / zeile.iAnzahlAkten, 2)
                    End If
                    sumaktz += zeile.iAnzahlAkten
                    sumaktp += zeile.cAnteil
                Case "6"
                    zeile.iAnzahlAkten = 0
                    If sumaz <> 0 Then
                        zeile.cAnteil = Math.Round((zeile.cBrutto / sumaz) * 100, 2)
                    End If
                    sumaktp += zeile.cAnteil
                Case "7"
                    zeile.iAnzahlAkten = sumaktz
                    zeile.cAnteil = sumaktp
            End Select
        Next

        ' Income lines come before expense lines in the returned list.
        Dim emreturn As List(Of sbzeile) = (sollabrx.Concat(sollabric)).ToList
        Return emreturn
    End Function
End Class
