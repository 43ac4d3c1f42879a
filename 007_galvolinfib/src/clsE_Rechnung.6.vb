' Builds part 8 of the report in the teil8 list: gross, VAT and net sums per SB, grouped by sort
' key, for the chosen period and optionally for the whole calendar year. erstelle_teil8 clears
' teil8 and then calls BlockTeil8 up to four times, with income blocks before expense blocks. Each
' block appends a heading, the period line, one row per non-zero group and a totals row through
' addiereZeileTeil. BlockTeil8 reads SozienTab, takes its totals from rows of the requested kind,
' then groups the period's rows by SortSpalte.
Imports galvolin.common
Imports galvolin.stammdaten

Partial Public Class clsEÜRechnung

    ''' <summary>
    ''' Only groups whose SortSpalte starts with 1, 2, 5 or 6 get a share percent and an appended SB
    ''' name.
    ''' </summary>
    Private Sub BlockTeil8(ByVal datumVon As Date, ByVal datumBis As Date, Optional bEinnahmen As Boolean = True)

        Dim Data = From j In fibuds.SozienTab.ToList()
                   Where j.Datum >= datumVon And
                           j.Datum <= datumBis And
                           j.Einnahme = bEinnahmen

        Dim result = (From j In Data Select j.SB, j.cBetrag, j.cMwSt, j.cAnteil, j.SortSpalte, j.Einnahme).ToList

        Dim SummeBrutto As Decimal = (From s In result
                         Where s.Einnahme = bEinnahmen
                      Select s.cBetrag).Sum
        Dim SummeMwSt As Decimal = (From s In result
                         Where s.Einnahme = bEinnahmen
                         Select s.cMwSt).Sum
        Dim SummeNetto As Decimal = SummeBrutto - SummeMwSt
        If bEinnahmen Then
            ' When setting 184 contains "200", the income heading reads by Sozien instead of by
            ' SB.
            If ramain.RARuntime.Instance.RADat(184).Contains("200") Then
                addiereZeileTeil(teil8, "EINNAHMEN NACH SOZIEN (Sachkonten 8001-8999)")
            Else
                addiereZeileTeil(teil8, "EINNAHMEN NACH SB (Sachkonten 8001-8999)")
            End If
        Else
            addiereZeileTeil(teil8, "AUSGABEN NACH SB (Sachkonten 4001-4999)")
        End If
        addiereZeileTeil(teil8, "Auswertungszeitraum " & datumVon.ToString("dd.MM.yy") & "-" & datumBis.ToString("dd.MM.yy"))
        addiereZeileTeil(teil8, "")

        ' Unlike Data, this set is filtered by date only, so it holds both income and expense rows
        ' of the period.
        Dim Data2 = From j In fibuds.SozienTab.ToList()
                    Where j.Datum >= datumVon And
                            j.Datum <= datumBis

        result = (From j In Data2 Select j.SB, j.cBetrag, j.cMwSt, j.cAnteil, j.SortSpalte, j.Einnahme).ToList

        ' Distinct pairs of SB and sort key in the period; each pair becomes one candidate output
        ' row.
        Dim sort = (From j In fibuds.SozienTab.ToList()
                    Where j.Datum >= datumVon And
                            j.Datum <= datumBis
                    Order By j.SortSpalte
                    Select j, sortfield = j.SortSpalte
                    Select j.SB, sortfield Distinct).ToList

        ' The group join sums gross, VAT and net over every result row sharing the sort key; Netto
        ' fills two constructor slots and the share starts at 0.
        Dim res3 = (From s In sort
                    Group Join j In result.ToList
                 On s.sortfield Equals j.SortSpalte
                    Into Brutto = Sum(j.cBetrag), MwSt = Sum(j.cMwSt), Netto = Sum(j.cBetrag - j.cMwSt), Anzahl = Count()
                    Select New sbzeile(s.SB, Brutto, MwSt, Netto, Netto, Anzahl, 0D, s.sortfield)).ToList

        Dim SummeAnteil As Decimal
        Dim zeilen As List(Of sbzeile) = (From t In res3 Select t).ToList
        Dim funktionen As New clsFunktionen

        For i As Integer = 0 To zeilen.Count - 1
            Dim zeile As sbzeile = zeilen(i)
            ' Groups whose three sums are all zero print no line and add nothing to SummeAnteil.
            If zeile.cBrutto <> 0 Or zeile.cMwSt <> 0 Or zeile.cNetto <> 0 Then
                ' sSortSpalte must be non-empty, otherwise Substring throws.
                Dim ersteStelle As String = zeile.sSortSpalte.Substring(0, 1)
                If ersteStelle = "1" OrElse ersteStelle = "2" OrElse ersteStelle = "5" OrElse ersteStelle = "6" Then
                    If SummeBrutto <> 0 Then
                        ' Example: a group gross of 250 against a total of 1000 gives 25.00; a
                        ' zero total leaves the share at 0.
                        zeile.cAnteil = Math.Round(zeile.cBrutto / SummeBrutto * 100D, 2)
                    End If
                    SummeAnteil += zeile.cAnteil
                    zeile.sSB &= funktionen.holeSBName(zeile.sSB)
                End If
                ' And evaluates both sides; the rename happens only in income blocks while setting
                ' 184 contains "200".
                If bEinnahmen And ramain.RARuntime.Instance.RADat(184).Contains("200") AndAlso zeile.sSB = "Ohne Zuordnung" Then
                    zeile.sSB = "OHNE SB-ZUORDNUNG UND SOZIEN-ANTEILE"
                End If
                addiereZeileTeil(teil8, zeile.sSB, zeile.cBrutto, zeile.cMwSt, zeile.cNetto, zeile.cAnteil)
            End If
            zeile = Nothing
        Next
        ' The totals row uses the bEinnahmen-filtered sums from the start, not the sum of the
        ' printed rows.
        addiereZeileTeil(teil8, "SUMMEN", SummeBrutto, SummeMwSt, SummeNetto, SummeAnteil)

        addiereZeileTeil(teil8)
    End Sub
    Private Function erstelle_teil8(ByVal datumVon As Date, ByVal datumBis As Date) As Boolean
        teil8.Clear()

        ' Income blocks come first, then expense blocks.
        addiereZeileTeil(teil8, "Monatsauswertung")
        BlockTeil8(datumVon, datumBis, True)
        If m_filter.Optionen.bMitSBJahresauswertung Then
            addiereZeileTeil(teil8, "Jahresauswertung")
            ' The year block spans 1 January to 31 December of datumVon's year and uses the
            ' default income flag.
            BlockTeil8(DateSerial(Year(datumVon), 1, 1), DateSerial(Year(datumVon), 12, 31))
        End If

        addiereZeileTeil(teil8, "Monatsauswertung")
        ' The same layout is repeated for expenses by passing False.
        BlockTeil8(datumVon, datumBis, False)
        If m_filter.Optionen.bMitSBJahresauswertung Then
            addiereZeileTeil(teil8, "Jahresauswertung")
            BlockTeil8(DateSerial(Year(datumVon), 1, 1), DateSerial(Year(datumVon), 12, 31), False)
        End If
    End Function

End Class
