' Builds summary lists for journal evaluations from the shared dataset fibuds. RefsbSummieren
' filters the journal by the date range in m_filter and by Sako. It sums gross, VAT and net
' amounts per Referat and SB, adding a subtotal after each Referat and then a grand total. It
' closes with a second block of totals per SB. SBSummieren joins the sbSummierenNeu results for
' True and then False, separated by a blank row.
Option Explicit On

Partial Public Class Journalauswertungen

#Region "CLASS VARS"

#End Region


    ''' <summary>
    ''' Summieren
    ''' </summary>
    ''' <returns></returns>
    Public Function RefsbSummieren() As List(Of RefSBZeile)
        RefsbSummieren = New List(Of RefSBZeile)
        ' With no dataset loaded, the result is an empty list.
        If fibuds Is Nothing Then Exit Function

        Dim dv As DataView
        With fibuds.JournalTab
            dv = .DefaultView
            ' The filter compares strings, so dates go through toStringDatum and the Sako bounds
            ' are quoted. It is set on the table's DefaultView, which keeps this filter
            ' afterwards.
            dv.RowFilter = "Datum >='" & toStringDatum(m_filter.dtDatum.von) & "' And Datum <='" & toStringDatum(m_filter.dtDatum.bis) & "' and Sako>'8000' and Sako<'8100'"
        End With
        'now filtered:
        Dim refsbalt As New List(Of RefSBZeile)
        For i As Integer = 0 To dv.Count - 1
            With DirectCast(dv(i).Row, FibuDataset.JournalTabRow)

                ' Sako becomes the Referat key of each row. Percent starts at 0 and is only filled
                ' in the grouped rows.
                refsbalt.Add(New RefSBZeile(.Sako, .SB, .EinnahmeBrutto, .MwStBetrag, .Einnahmenetto, 0D))

            End With
        Next i

        ' These totals feed the Gesamt rows and are the base for every percentage.
        Dim lBrutto = refsbalt.Sum(Function(s) s.cBrutto)
        Dim lMwst = refsbalt.Sum(Function(s) s.cMwst)
        Dim lNetto = refsbalt.Sum(Function(s) s.cNetto)
        'die untere teile für referat - referatsumme usw wird in referat sortert!! weil referatsumme auch am ende jedes referate, in der oberteile war nur eine variabel referat

        Dim sal1 = (From j In refsbalt Order By j.sReferat, j.sSB Select j, SB = j.sSB).Select(Function(a) New With {Key a.j.sSB, Key a.SB, Key a.j.sReferat}).Distinct.ToList
        Dim tempList1 As List(Of RefSBZeile) = refsbalt.ToList

        ' One row per distinct Referat/SB pair, ordered by Referat then SB. Percent is the share
        ' of total gross: 250 of 1000 gives 25, and a total gross of 0 gives 0 instead of dividing
        ' by zero.
        Dim ergsb1 = (From s In sal1 Group Join j In tempList1 On s.sSB Equals j.sSB And s.sReferat Equals j.sReferat
                 Into Brutto = Sum(j.cBrutto), MwSt = Sum(j.cMwst), Netto = Sum(j.cNetto)
                 Select New RefSBZeile(s.sReferat, s.sSB, Brutto, MwSt, Netto, If(lBrutto = 0, 0D, Brutto / lBrutto * 100))).ToList

        'die untere teile für sb - sbsumme 
        Dim sal2 = (From j In refsbalt Order By j.sReferat Select j, Referat = j.sReferat).Select(Function(a) New With {Key a.Referat, Key a.j.sReferat}).Distinct.ToList
        ' Per-Referat subtotals, with the Referat code also filling the SB column.
        Dim ergsb2 = (From s In sal2 Group Join j In refsbalt.ToList On s.sReferat Equals j.sReferat
                 Into Brutto = Sum(j.cBrutto), MwSt = Sum(j.cMwst), Netto = Sum(j.cNetto)
                 Select New RefSBZeile(s.sReferat, s.sReferat, Brutto, MwSt, Netto, If(lBrutto = 0, 0D, Brutto / lBrutto * 100))).ToList

        ' Holds the raw Referat code of the current group, taken before the name is appended, so
        ' it still matches the keys in ergsb2.
        Dim sLastitem As String = String.Empty
        For i1 As Integer = 0 To ergsb1.Count - 1
            Dim ref1a As RefSBZeile = ergsb1(i1)
            ' On a change of Referat, the previous group's subtotal (with a blank Referat) and an
            ' empty row are emitted. The first row of the new group shows the code plus the name
            ' from holeReferatName, and later rows show a blank Referat.
            If sLastitem <> ref1a.sReferat Then
                If sLastitem.Length > 0 Then
                    RefsbSummieren.Add(ergsb2.FindAll(Function(j) j.sReferat = sLastitem)(0))
                    RefsbSummieren(RefsbSummieren.Count - 1).sReferat = ""
                    RefsbSummieren.Add(New RefSBZeile(""))
                End If
                sLastitem = ref1a.sReferat
                ergsb1(i1).sReferat &= holeReferatName(ergsb1(i1).sReferat)
            Else
                ergsb1(i1).sReferat = ""
            End If
            RefsbSummieren.Add(ergsb1(i1))

        Next
        ' The last group gets its subtotal here, since the loop only emits one when the next
        ' Referat starts.
        If sLastitem.Length > 0 Then
            RefsbSummieren.Add(ergsb2.FindAll(Function(j) j.sReferat = sLastitem)(0))
            RefsbSummieren(RefsbSummieren.Count - 1).sReferat = ""
            RefsbSummieren.Add(New RefSBZeile(""))
        End If

        RefsbSummieren.Add(New RefSBZeile("Gesamt", "", lBrutto, lMwst, lNetto, 100D))

        RefsbSummieren.Add(New RefSBZeile(""))
        ' Second block: totals per SB across all Referate, followed by its own grand total row.
        Dim sal3 = (From j In refsbalt Order By j.sSB Select j, SB = j.sSB).Select(Function(a) New With {Key a.j.sSB, Key a.SB}).Distinct.ToList
        Dim ergsb3 = (From s In sal3 Group Join j In refsbalt.ToList On s.sSB Equals j.sSB
                 Into Brutto = Sum(j.cBrutto), MwSt = Sum(j.cMwst), Netto = Sum(j.cNetto)
                 Select New RefSBZeile(s.sSB, s.sSB, Brutto, MwSt, Netto, If(lBrutto = 0, 0D, Brutto / lBrutto * 100))).ToList
        ergsb3.Add(New RefSBZeile("Gesamt", "", lBrutto, lMwst, lNetto, 100D))
        RefsbSummieren = RefsbSummieren.Concat(ergsb3).ToList

    End Function

    ''' <summary>
    ''' Auswertung Einnahmen ÜberschussRechnung
    ''' </summary>
    ''' <param name="fibuds"></param>
    ''' <returns></returns>
    Public Function SBSummieren(fibuds As FibuDataset) As List(Of sbzeile)
        Dim alle = sbSummierenNeu(True)
        alle.Add(New sbzeile(""))
        Return alle.Concat(sbSummierenNeu(False)).ToList

    End Function

End Class
