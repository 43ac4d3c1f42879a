' Builds journal evaluations. Two private helpers sum fee and third-party amounts, one per
' distinct key pair: one per file number and year over a date range, the other per address number
' and year over a list that already exists. zeigeJournalBuchungen reloads accounts and journal
' into fibuds only when the year of the filter start date changes or a reload is forced. It then
' hands over to journal_filtern for the filtered view.
Partial Public Class Journalauswertungen


    Private Function summiereUmsätzeproAdresseJahrgang(ByVal umsätzeergebnis As List(Of ListUmsätze)) As List(Of ListUmsätze)
        Dim SumUmsätzeH = (From s In umsätzeergebnis Where s.iAdressnummer > 0 Select s.cHonorar, s.cFremdgeld, s.sAktennummer, s.iAdressnummer, s.sAktenkurzbezeichnung, s.sJahrgang).ToList
        ' Distinct keys come from the same filtered list as SumUmsätzeH, so every key has at least
        ' one match in the join below.
        Dim SumUmsätze0 = (From j In umsätzeergebnis
                           Order By j.iAdressnummer, j.sJahrgang
                           Let sortfield = j.iAdressnummer
                           Let sortfield1 = j.sJahrgang
                           Where j.iAdressnummer > 0
                           Select j.iAdressnummer, j.sJahrgang, sortfield, sortfield1 Distinct).ToList
        ' Because each group has at least one row, Anzahl is never zero and the division is
        ' defined. For example, two rows for address 5, year "2020", with fees 100 and 300 give
        ' Honorar 400, Anzahl 2 and average 200.
        Return (From s In SumUmsätze0
                Group Join j In SumUmsätzeH.ToList On s.sortfield Equals j.iAdressnummer And s.sortfield1 Equals j.sJahrgang
                Into Honorar = Sum(j.cHonorar), Fremdgeld = Sum(j.cFremdgeld), Anzahl = Count()
                Select New ListUmsätze("", Honorar, Fremdgeld, s.iAdressnummer, "", Anzahl, Honorar / Anzahl, "", s.sJahrgang)).ToList
    End Function

    Private Function summiereUmsätze(ByVal dtdatumvon As Date, ByVal dtdatumbis As Date) As List(Of ListUmsätze)
        Dim liste As List(Of ListUmsätze)
        ' Both date bounds are inclusive.
        Dim SumNeuerUmsätzeH = (From s In fibuds.JournalTab.ToList() Where s.Datum >= dtdatumvon AndAlso s.Datum <= dtdatumbis Select s.Datum, s.Sako, s.Aktennummer, s.EinnahmeBrutto, s.Ausgabebrutto, s.Einnahmenetto, s.Ausgabenetto, s.sJahrgang).ToList
        Dim SumNeuerUmsätze0 = (From j In fibuds.JournalTab.ToList
                                Order By j.Aktennummer, j.sJahrgang
                                Let sortfield = j.Aktennummer
                                Let sortfield1 = j.sJahrgang
                                Where j.Datum >= dtdatumvon AndAlso j.Datum <= dtdatumbis
                                Select j.Aktennummer, j.sJahrgang, sortfield, sortfield1 Distinct).ToList

        ' Sako is compared as text, so "85" also falls between "7999" and "9000". Without the
        ' gross option, only Honorar switches to net amounts, while Fremdgeld stays gross.
        If m_filter.Optionen.bBruttoAusweis Then
            liste = (From s In SumNeuerUmsätze0
                     Group Join j In SumNeuerUmsätzeH.ToList On s.sortfield Equals j.Aktennummer And s.sortfield1 Equals j.sJahrgang
                     Into Honorar = Sum(If(j.Sako > "7999" And j.Sako < "9000", j.EinnahmeBrutto - j.Ausgabebrutto, 0)),
                          Fremdgeld = Sum(If(j.Sako > "1699" And j.Sako < "1800", j.EinnahmeBrutto - j.Ausgabebrutto, 0))
                     Select New ListUmsätze(s.Aktennummer, Honorar, Fremdgeld, 0, "", 0, Honorar, "", s.sJahrgang)).ToList
        Else
            liste = (From s In SumNeuerUmsätze0
                     Group Join j In SumNeuerUmsätzeH.ToList On s.sortfield Equals j.Aktennummer And s.sortfield1 Equals j.sJahrgang
                     Into Honorar = Sum(If(j.Sako > "7999" And j.Sako < "9000", j.Einnahmenetto - j.Ausgabenetto, 0)),
                          Fremdgeld = Sum(If(j.Sako > "1699" And j.Sako < "1800", j.EinnahmeBrutto - j.Ausgabebrutto, 0))
                     Select New ListUmsätze(s.Aktennummer, Honorar, Fremdgeld, 0, "", 0, Honorar, "", s.sJahrgang)).ToList
        End If
        Return liste
    End Function

    Public Function zeigeJournalBuchungen(Optional ByVal bNeulesen As Boolean = False) As DataView
        Dim sjahr As String
        sjahr = m_filter.dtDatum.von.Year.ToString

        RaiseEvent zeigeStatustext("Lese Daten")

        ' The year is remembered in m_smerkjahr, so the data is read again only when the year
        ' changes or a reload is forced.
        If m_smerkjahr <> sjahr Or bNeulesen Then
            m_smerkjahr = sjahr
            cFibu.kontenFillBinary(fibuds, sjahr)
            cjour.afibuds = fibuds
            cjour.journalFillBinary(sjahr, True, False, True, m_filter.Optionen.Gruppensummen, "")
            fibuds = cjour.afibuds

            If Not m_filter.Optionen.bOhneSummen Then
                bildesummenblock()
            End If
        Else
            ' Rows whose sortasc ends in ZW1 or ZW2 are removed on each call that does not reload.
            ' A deleted row leaves the default view, so Count drops and index 0 moves forward each
            ' time.
            Dim liste As DataView = fibuds.JournalTab.DefaultView
            liste.RowFilter = "(sortasc like '*ZW1') or (sortasc like '*ZW2')"
            While liste.Count > 0
                liste(0).Row.Delete()
            End While
        End If

        RaiseEvent zeigeStatustext("Erstelle Journal")

        Return journal_filtern()

    End Function
End Class
