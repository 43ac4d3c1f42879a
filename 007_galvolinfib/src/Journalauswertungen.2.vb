' Builds a report from journal rows in the filtered date range whose Sako lies between 8000 and
' 8100. Rows are summed per SB and Referat pair and shown in SB blocks, each closed by an SB
' subtotal and a blank row, then a grand total. A second section sums per Referat alone and ends
' with the same grand total. Every sum comes from one in-memory list of the filtered rows.
Imports galvolin.fib.MandantenGlobals
Imports Selvolio.Common.Settings

Partial Public Class Journalauswertungen

    Public Function SBRefSummieren() As List(Of RefSBZeile)
        Dim RefSBListe As New List(Of RefSBZeile)

        ' With no dataset the result is an empty list, not an error.
        If fibuds Is Nothing Then Return RefSBListe

        Dim SollSortierFilter As DataView = fibuds.JournalTab.DefaultView
        ' Sako is compared as text, so only values that sort strictly between '8000' and '8100'
        ' pass. The filter stays set on the shared DefaultView after the call.
        SollSortierFilter.RowFilter = ("Datum >='" & toStringDatum(m_filter.dtDatum.von) & "' And Datum <='" & toStringDatum(m_filter.dtDatum.bis) & "' and Sako>'8000' and Sako<'8100'")
        Dim RefListeSortiert As New List(Of RefSBZeile)
        For i = 0 To SollSortierFilter.Count - 1
            With CType(SollSortierFilter.Item(i).Row, FibuDataset.JournalTabRow)
                RefListeSortiert.Add(New RefSBZeile(.Sako, .SB, .EinnahmeBrutto, .MwStBetrag, .Einnahmenetto, Decimal.Zero))
            End With
        Next

        ' The grand totals are taken over all filtered rows before grouping, and both Gesamt rows
        ' use them.
        Dim SummeBrutto As Decimal = RefListeSortiert.Sum(Function(s) s.cBrutto)
        Dim SummeMwSt As Decimal = RefListeSortiert.Sum(Function(s) s.cMwst)
        Dim SummeNetto As Decimal = RefListeSortiert.Sum(Function(s) s.cNetto)

        'Liste der SB und Referate für Summensätze
        Dim RefBrutto = (From m In (From j In RefListeSortiert.OrderBy(Function(j) j.sSB).ThenBy(Function(j) j.sReferat) Select New With {Key j, Key .SB = j.sSB})
                         Select m.j.sSB, m.SB, m.j.sReferat).Distinct.ToList

        ' Distinct on Key-typed anonymous objects compares by value, so each SB/Referat pair gives
        ' one summed row, in SB-then-Referat order.
        Dim RefListeSumme = (From s In RefBrutto
                             Group Join j In RefListeSortiert.ToList On s.sSB Equals j.sSB And s.sReferat Equals j.sReferat
                             Into Brutto = Sum(j.cBrutto), MwSt = Sum(j.cMwst), Netto = Sum(j.cNetto)
                             Select New RefSBZeile(s.sReferat, s.sSB, Brutto, MwSt, Netto)).ToList

        Dim LstSBRef = (From m In (From j In RefListeSortiert.OrderBy(Function(j) j.sReferat) Select New With {Key j, Key .SB = j.sSB})
                        Select m.SB, m.j.sSB).Distinct.ToList

        Dim RefListeSumme2 = (From s In LstSBRef
                              Group Join j In RefListeSortiert.ToList On s.sSB Equals j.sSB
                              Into Brutto = Sum(j.cBrutto), MwSt = Sum(j.cMwst), Netto = Sum(j.cNetto)
                              Select New RefSBZeile(s.sSB, s.SB, Brutto, MwSt, Netto)).ToList

        Dim cLastRef As String = String.Empty
        For i As Integer = 0 To RefListeSumme.Count - 1

            With RefListeSumme(i)

                ' Example: the pairs (A,1,15), (A,2,3) and (B,1,4) give A1 15 with the SB name,
                ' then 2 3 with SB blank, then A subtotal 18 and a blank row, then B1 4.
                If Not cLastRef = .sSB Then
                    If cLastRef.Length > 0 Then
                        RefSBListe.Add(RefListeSumme2.FindAll(Function(j) j.sSB = cLastRef)(0))
                        RefSBListe(RefSBListe.Count - 1).sSB = ""
                        RefSBListe.Add(New RefSBZeile(""))
                    End If

                    cLastRef = .sSB
                    RefListeSumme(i).sSB += clsfkt.holeSBName(RefListeSumme(i).sReferat)
                Else
                    RefListeSumme(i).sSB = ""

                End If
                RefSBListe.Add(RefListeSumme(i))

            End With
        Next

        ' Closes the last SB block, because the loop emits a subtotal only when the SB changes.
        RefSBListe.Add(RefListeSumme2.FindAll(Function(s) s.sSB = cLastRef)(0))
        RefSBListe(RefSBListe.Count - 1).sSB = ""
        RefSBListe.Add(New RefSBZeile(""))
        RefSBListe.Add(New RefSBZeile("Gesamt", "", SummeBrutto, SummeMwSt, SummeNetto, 100))
        RefSBListe.Add(New RefSBZeile(""))

        Dim RefBrutto2 = (From m In (From j In RefListeSortiert.OrderBy(Function(j) j.sReferat) Select New With {Key j, Key .Referat = j.sReferat})
                          Select m.j.sReferat, m.Referat).Distinct.ToList

        ' Sums per Referat across all SBs, so Referat 1 in the example gives 15+4=19.
        Dim RefListeSumme3 = (From s In RefBrutto2
                              Group Join j In RefListeSortiert.ToList On s.sReferat Equals j.sReferat
                              Into Brutto = Sum(j.cBrutto), MwSt = Sum(j.cMwst), Netto = Sum(j.cNetto)
                              Select New RefSBZeile(s.Referat, s.sReferat, Brutto, MwSt, Netto)).ToList

        RefListeSumme3.Add(New RefSBZeile("Gesamt", "", SummeBrutto, SummeMwSt, SummeNetto, 100))

        'nun zusammenfügen
        RefSBListe = RefSBListe.Concat(RefListeSumme3).ToList

        Return RefSBListe

    End Function

End Class
