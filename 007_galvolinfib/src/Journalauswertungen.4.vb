' Builds report data for the bookkeeping journal: per-SB income or expense summaries, day-by-day
' running balances for one finance account, and a filtered statement view. The summary groups
' SozienTab rows by their sort key, adds each row's share and per-file net figure, and closes with
' a totals row. zeigeTageweise and zeigeKontoauszuege share a cached year in m_smerkjahr. They
' reload fibuds through cFibu and cjour only when the filter's start year differs from that cached
' year.
Imports galvolin.common.ramain
Imports talrevik.business.stammdaten

Partial Public Class Journalauswertungen

    Private Function sbSummierenNeu(ByVal bEinnahme As Boolean) As List(Of sbzeile)
        Dim sbdaten As List(Of sbzeile) = New List(Of sbzeile)
        Dim fun As clsFunktionen = New clsFunktionen

        '1. Die Daten in das Zielformat überführen
        Dim einigeZeilen = From s In fibuds.SozienTab.ToList Where s.Einnahme = bEinnahme Select s.SB, s.cBetrag, s.cMwSt, s.cAnteil, s.SortSpalte, s.Einnahme

        ' Filled from the grouped rows; the list that is actually edited and returned is its copy
        ' sbtemp.
        Dim tempsb As List(Of sbzeile)
        ' Running totals across the loop. They are updated only for rows whose sort key starts
        ' with a handled digit.
        Dim sbsummegesamt As Integer
        Dim cgesanteil As Decimal

        ' A heading row always comes first, so the result never starts with data, even when no
        ' rows match.
        If bEinnahme Then
            If RARuntime.Instance.get_RADat(184).Contains("200") Then
                sbdaten.Add(New sbzeile("EINNAHMEN NACH SOZIEN (8001-8999)"))
            Else
                sbdaten.Add(New sbzeile("EINNAHMEN NACH SB gemäß Selektion"))
            End If
        Else
            sbdaten.Add(New sbzeile("AUSGABEN NACH SB gemäß Selektion"))
        End If

        ' Grand totals cover every row on the chosen income or expense side and are the base for
        ' each row's share.
        Dim cGesbrutto As Decimal = einigeZeilen.Sum(Function(s) s.cBetrag)
        Dim cGesmwst As Decimal = einigeZeilen.Sum(Function(s) s.cMwSt)
        Dim cGesnetto As Decimal = cGesbrutto - cGesmwst

        Dim gefilterteliste = From j In fibuds.SozienTab.ToList Where j.Einnahme = bEinnahme Order By j.SortSpalte Ascending Select j, sortfield = j.SortSpalte

        Dim selSB = From a In gefilterteliste Select SB = a.j.SB, sortfield = a.sortfield Distinct

        ' Rows with the same SortSpalte fall into one group. Each distinct SB/sort-key pair gets
        ' the sums of that group, and Anzahl counts its rows.
        Dim joined = selSB.ToList.GroupJoin(einigeZeilen.ToList, Function(s) s.sortfield, Function(j) j.SortSpalte, Function(s, a) New With {Key .s = s, Key .Brutto = a.Sum(Function(j) j.cBetrag), Key .MwSt = a.Sum(Function(j) j.cMwSt), Key .Netto = a.Sum(Function(j) j.cBetrag - j.cMwSt), Key .Anzahl = a.Count})
        tempsb = joined.Select(Function(a) New sbzeile(a.s.SB, a.Brutto, a.MwSt, a.Netto, a.Netto, a.Anzahl, 0, a.s.sortfield)).ToList
        Dim sbtemp = tempsb.Select(Function(t) t).ToList

        For i As Integer = 0 To sbtemp.Count - 1
            Dim s = sbtemp(i)
            ' The first character of the sort key picks the row type. Keys starting with 1 or 5
            ' are normal rows, and 2 or 6 are special rows. Any other key keeps its sums but adds
            ' nothing to the totals.
            Select Case s.sSortSpalte.Substring(0, 1)
                Case "1", "5"
                    s.iAnzahlAkten = fibuds.SozienTab.ToList.Where(Function(j) j.Einnahme = bEinnahme).Select(Function(sb) New With {Key .sAktennummer = sb.sAktennummer, Key .SB = sb.SB}).Where(Function(o) o.SB = s.sSB).Distinct.Count

                    sbtemp(i).sAnzahlAkten = sbtemp(i).iAnzahlAkten.ToString
                    If cGesbrutto <> 0 Then
                        ' Example: a brutto of 250 against a grand brutto of 1000 gives a share of
                        ' 25.00. A zero grand total leaves the share unset.
                        sbtemp(i).cAnteil = Math.Round(sbtemp(i).cBrutto / cGesbrutto * 100, 2)
                        sbtemp(i).sAnteil = modFunktionen.toStringN2(sbtemp(i).cAnteil)
                    End If
                    If sbtemp(i).iAnzahlAkten <> 0 Then
                        ' Example: brutto 250, VAT 50 and 4 files give a net per file of 50.00.
                        sbtemp(i).cNettoumsatz = Math.Round((sbtemp(i).cBrutto - sbtemp(i).cMwSt) / sbtemp(i).iAnzahlAkten, 2)
                        sbtemp(i).sNettoumsatz = modFunktionen.toStringN2(sbtemp(i).cNettoumsatz)
                    End If
                    sbsummegesamt += sbtemp(i).iAnzahlAkten
                    cgesanteil += sbtemp(i).cAnteil
                    sbtemp(i).sSB &= fun.holeSBName(sbtemp(i).sSB)
                Case "2", "6"
                    'Nettoumsatz bei Sonderzeilen nicht berechnen
                    sbtemp(i).iAnzahlAkten = 0
                    If cGesbrutto <> 0 Then
                        sbtemp(i).cAnteil = Math.Round(sbtemp(i).cBrutto / cGesbrutto * 100, 2)
                        sbtemp(i).sAnteil = modFunktionen.toStringN2(sbtemp(i).cAnteil)
                    End If
                    'Sonderzeilen nicht summieren
                    sbtemp(i).sAnzahlAkten = String.Empty
                    sbtemp(i).sNettoumsatz = String.Empty
                    cgesanteil += sbtemp(i).cAnteil
            End Select

        Next

        sbdaten = sbdaten.Concat(sbtemp).ToList
        ' The share total adds the already rounded row shares, so it can differ slightly from 100.
        sbdaten.Add(New sbzeile("SUMMEN", cGesbrutto, cGesmwst, cGesbrutto - cGesmwst, cgesanteil, sbsummegesamt, "0"))

        Return sbdaten
    End Function
    Private Function tageweiseberechnen(ByVal finanzkonto As String, ByVal datumvon As Date, ByVal datumbis As Date) As List(Of ListTageweise)
        Dim einigeZeilen = (From s In fibuds.JournalTab.ToList Where s.Fiko = finanzkonto Select s.Datum, s.Fiko, s.EinnahmeBrutto, s.Ausgabebrutto).ToList
        Dim tempSB As List(Of ListTageweise)
        Dim sbdaten As List(Of ListTageweise)
        ' Candidate dates come from every account within the range. A date with no entries for
        ' finanzkonto still appears, with a Bestand of 0.
        Dim sbzeilen = From j In fibuds.JournalTab.ToList Order By j.Datum Select j, sortfield = j.Datum Where j.Datum >= datumvon AndAlso j.Datum <= datumbis
        Dim selSB = From a In sbzeilen Select Datum = a.j.Datum, sortfield = a.sortfield Distinct

        ' Each day's value is income brutto minus expense brutto for that date on this account.
        Dim joined = selSB.ToList.GroupJoin(einigeZeilen.ToList, Function(s) s.sortfield, Function(j) j.Datum, Function(s, a) New With {Key .s = s, Key .Bestand = a.Sum(Function(j) j.EinnahmeBrutto - j.Ausgabebrutto)})
        tempSB = joined.Select(Function(a) New ListTageweise(a.s.Datum, a.Bestand)).ToList

        sbdaten = tempSB


        Return sbdaten
    End Function

    Public Function zeigeTageweise(ByVal dAnfangsbestand As Double) As List(Of ListTageweise)
        Dim sAktuell As String = m_filter.dtDatum.von.Year.ToString
        ' Reloading is skipped while the start year is unchanged, so later calls reuse the fibuds
        ' already loaded.
        If m_smerkjahr <> sAktuell Then
            m_smerkjahr = sAktuell
            System.Windows.Forms.Application.DoEvents()
            'Daten bereitstellen
            cFibu.kontenFillBinary(fibuds, sAktuell)
            cjour.afibuds = fibuds
            cjour.journalFillBinary(sAktuell, True, False, True, clsFunktionen.eJournalGruppensummen.Keine, "")
            fibuds = cjour.afibuds
        End If

        Dim l As List(Of ListTageweise) = tageweiseberechnen(m_filter.Spezial.sFinanzkonto, m_filter.dtDatum.von, m_filter.dtDatum.bis)
        ' Turns the daily changes into a running balance. Example: a start of 100 with days of +20
        ' and -5 gives 120, then 115.
        Dim t As Decimal = CDec(dAnfangsbestand)
        For i = 0 To l.Count - 1
            t = t + l(i).Bestand
            l(i).Bestand = t
        Next

        Return l
    End Function

    Public Function zeigeKontoauszuege() As DataView
        Dim sAktuell As String = m_filter.dtDatum.von.Year.ToString
        Dim momentanesFiko As String = m_filter.Spezial.sFinanzkonto
        If m_smerkjahr <> sAktuell Then
            m_smerkjahr = sAktuell
            'Daten bereitstellen
            cFibu.kontenFillBinary(fibuds, sAktuell)
            cjour.afibuds = fibuds
            cjour.journalFillBinary(sAktuell, True, False, True, clsFunktionen.eJournalGruppensummen.Keine, "")
            fibuds = cjour.afibuds
        End If

        Dim tTeilsumme As Date
        Dim iRowtype As Integer
        ' This is the table's shared DefaultView, so the filter and sort set below also change
        ' that view for other users of the table.
        Dim sort As DataView = fibuds.JournalTab.DefaultView


        sort.RowFilter = baueFilterKontoauszug(tTeilsumme, iRowtype)
        sort.Sort = "Auszugnummer"

        ' The view is filtered and sorted by Auszugnummer before subtotals are built. tTeilsumme
        ' and iRowtype are passed to both helpers.
        Return bildezwischensummenKontoauszug(sort, tTeilsumme, momentanesFiko, iRowtype)

    End Function


End Class
