' Builds a revenue report per client (Mandant) for the filter's date range and returns it as a
' display table. First the journal is filled once per calendar year, then summiereUmsätze totals
' the entries, and each entry is linked to its Akte and that Akte's client address. The entries
' are stored in the shared field umsätzeErgebnis and grouped per address by
' summiereUmsätzeproAdresseOhneJahrgang. Each address then gets a summary row, optional year and
' Akte rows, and an empty closing row. MdtUmsatz_GetZeitraum supplies the period text shown in
' those detail rows.
Imports talrevik.Business.Zwangsvollstreckung
Imports talrevik.Central.Database
Imports talrevik.Rechnungen.Business.Fibu.Rechnungen
Imports talrevik.Business.Math.Financial
Imports talrevik.Central.UserInterface.Components
Imports talrevik.Business.Stammdaten

Imports talrevik.Central.Global_Definitions
Imports talrevik.Central.Routines
Imports System.Data.OleDb
Imports System.Data.SqlTypes
Imports Agnes = talrevik.Business.Windows.DatenManager
Imports System.Math
Imports Selvolio.Central.Ui.Dialogs
Imports System.Windows.Forms
Imports Selvolio.Common.Settings
Imports Selvolio.ZV.Definitions
Imports Selvolio.ZV.Settings

Partial Public Class Journalauswertungen

    ''' <summary>
    ''' Raises starteProgress, ZeigeProgress and beendeProgress while it works. It replaces
    ''' umsätzeErgebnis and updates fibuds as side effects, so callers reading either field see this
    ''' run's data.
    ''' </summary>
    Public Function zeigeUmsatz() As AnzeigeDataset.UmsatzTabDataTable
        Dim bErsterDurchlauf As Boolean
        Dim lstUmsätze As List(Of ListUmsätze)
        Dim adressen As galvolin.stm.AdressenClass
        Dim adresse As galvolin.stm.Adresse
        Dim aktenroutinen As galvolin.stm.clsAktenroutinen
        Dim akte As galvolin.stm.clsAkte
        Dim sAkten As String
        Dim bMehrereJahre As Boolean
        Dim lstJahrgang, lstAdresse As List(Of ListUmsätze)
        Dim ds As AnzeigeDataset
        Dim row As AnzeigeDataset.UmsatzTabRow

        m_filter.dtDatum.von.Year.ToString()
        bErsterDurchlauf = True
        ' Fills the journal once per year in the range. Only the first call gets bErsterDurchlauf
        ' = True, and the dataset is passed into cjour and read back each time, so every year's
        ' pass builds on the previous one.
        For iJahr As Integer = m_filter.dtDatum.von.Year To m_filter.dtDatum.bis.Year
            ' Lets the UI process pending messages between the possibly long yearly fills.
            Application.DoEvents()
            cjour.afibuds = fibuds
            cjour.journalFillBinary(iJahr.ToString(), bErsterDurchlauf, False, True, clsFunktionen.eJournalGruppensummen.Keine, "")
            bErsterDurchlauf = False
            fibuds = cjour.afibuds
        Next

        ' Totals are computed only after every year has been loaded into fibuds.
        lstUmsätze = summiereUmsätze(m_filter.dtDatum.von, m_filter.dtDatum.bis)
        adressen = New galvolin.stm.AdressenClass()
        adresse = New galvolin.stm.Adresse()
        aktenroutinen = New galvolin.stm.clsAktenroutinen()
        akte = New galvolin.stm.clsAkte()
        sAkten = String.Empty
        ' Decides the layout: with a range such as 2021–2023, extra per-year rows are emitted for
        ' each client.
        bMehrereJahre = Not (m_filter.dtDatum.von.Year = m_filter.dtDatum.bis.Year)
        umsätzeErgebnis.Clear()

        ' With an explicit Akte list, only entries of those Akten are kept. Their address number
        ' is the lower bound of the address filter, not the Akte's client.
        If m_filter.Spezial.ListAkten IsNot Nothing AndAlso m_filter.Spezial.ListAkten.Count > 0 Then
            RaiseEvent starteProgress(0, m_filter.Spezial.ListAkten.Count, 0)
            For iAkte As Integer = 0 To m_filter.Spezial.ListAkten.Count - 1
                Dim sAkte As String = m_filter.Spezial.ListAkten(iAkte)
                If lstUmsätze.FindAll(Function(u) u.sAktennummer = sAkte) IsNot Nothing Then
                    Dim lstAkte As List(Of ListUmsätze) = lstUmsätze.FindAll(Function(u) u.sAktennummer = sAkte)
                    For iUmsatz As Integer = 0 To lstAkte.Count - 1
                        Dim umsatz As ListUmsätze = lstAkte(iUmsatz)
                        ' Each entry reloads its Akte completely. The short title is used only
                        ' when the loaded Akte has an Aktennummer.
                        akte = aktenroutinen.getakte_net(umsatz.sAktennummer, galvolin.stm.clsAktenroutinen.raEnumlleseart.Komplett, False)
                        Dim sKurzbezeichnung As String = String.Empty
                        If iUmsatz Mod 12 = 0 Then
                            RaiseEvent ZeigeProgress(iUmsatz)
                        End If
                        If akte.sAktennummer IsNot Nothing Then
                            sKurzbezeichnung = akte.sAktenkurzbezeichnung
                        End If
                        ' A new entry is built from the found one, keeping Honorar, Fremdgeld,
                        ' count and Jahrgang. The seventh argument is passed as 0D.
                        Dim neuerUmsatz As New ListUmsätze(sAkte, umsatz.cHonorar, umsatz.cFremdgeld, m_filter.iAdressNr.von, sKurzbezeichnung, umsatz.iAnzahl, 0D, "", umsatz.sJahrgang)
                        umsätzeErgebnis.Add(neuerUmsatz)
                        umsatz = Nothing
                    Next
                    sAkten &= sAkte
                    lstAkte = Nothing
                End If
            Next
        Else
            ' Without an Akte list, the summed entries themselves become the result. Each one is
            ' then given the address of the first Mandant participant of its Akte and the Akte's
            ' short title.
            umsätzeErgebnis = lstUmsätze
            RaiseEvent starteProgress(0, umsätzeErgebnis.Count - 1, 0)
            For iUmsatz As Integer = 0 To umsätzeErgebnis.Count - 1
                If iUmsatz Mod 12 = 0 Then
                    RaiseEvent ZeigeProgress(iUmsatz)
                End If
                Dim umsatz As ListUmsätze = umsätzeErgebnis(iUmsatz)
                akte = aktenroutinen.getakte_net(umsatz.sAktennummer, galvolin.stm.clsAktenroutinen.raEnumlleseart.Komplett, False)
                If akte.sAktennummer IsNot Nothing Then
                    umsatz.iAdressnummer = akte.colAktenbeteiligte.LiefereBeteiligten(galvolin.stm.RABeteiligtenArt.Mandant, 1).lAdressnummer
                    umsatz.sAktenkurzbezeichnung = akte.sAktenkurzbezeichnung
                End If
                umsatz = Nothing
            Next
        End If

        lstJahrgang = Nothing
        ' Totals the entries per address across all years. Entries whose address is 0 or below,
        ' for example because no Akte was found, drop out here.
        lstAdresse = summiereUmsätzeproAdresseOhneJahrgang(umsätzeErgebnis)
        RaiseEvent starteProgress(0, lstAdresse.Count, 0)
        For iAdresse As Integer = 0 To lstAdresse.Count - 1
            Dim umsatz As ListUmsätze = lstAdresse(iAdresse)
            ' The same Adresse instance is reused for every lookup. Comparing Nr keeps a name from
            ' being taken over from another address; otherwise the label "(AdrNr: n)" is shown.
            adressen.GetAdresse(umsatz.iAdressnummer.ToString(), adresse, "", "", True, False)
            If adresse.Nr = umsatz.iAdressnummer.ToString() Then
                umsatz.sMandant = adresse.Nach_Vorname
            Else
                umsatz.sMandant = "(AdrNr: " & umsatz.iAdressnummer.ToString() & ")"
            End If
            umsatz = Nothing
            If iAdresse Mod 12 = 0 Then
                RaiseEvent ZeigeProgress(iAdresse)
            End If
        Next
        RaiseEvent beendeProgress()

        ' Both the address list and the per-year list are sorted by client. This fixes the order
        ' in which the groups are written.
        lstAdresse.Sort(New clsSort_Mandant())
        If bMehrereJahre Then
            lstJahrgang = summiereUmsätzeproAdresseJahrgang(umsätzeErgebnis)
            lstJahrgang.Sort(New clsSort_Mandant())
        End If

        ' Each address becomes one block of rows. sortasc is (position + 1) * 100000 plus a
        ' running line number, e.g. 300000, 300001, 300002 for the third address. All rows of a
        ' block also carry the summary's sort values, so sorting by any column keeps the block
        ' together.
        ds = New AnzeigeDataset()
        For iAdresse As Integer = 0 To lstAdresse.Count - 1
            Dim iAdr As Integer = 0
            Dim sJahrgang As String = String.Empty
            Dim sSortMandant As String = String.Empty
            Dim dSortHonorar As Decimal
            Dim iSortAnzahl As Integer
            Dim dSortUmsatz, dSortFremdgeld As Decimal
            Dim iZeile As Integer = 0
            Dim umsatz As ListUmsätze = lstAdresse(iAdresse)

            row = ds.UmsatzTab.NewUmsatzTabRow()
            adressen.GetAdresse(umsatz.iAdressnummer.ToString(), adresse, "", "", True, False)
            iAdr = umsatz.iAdressnummer
            sJahrgang = umsatz.sJahrgang
            row.Mandant = umsatz.sMandant
            sSortMandant = umsatz.sMandant
            ' The summary row shows the client name; the detail rows below put the period text
            ' into the Mandant column instead.
            row.sortMandant = sSortMandant
            row.Honorar_Eingang = umsatz.cHonorar.ToString("N")
            dSortHonorar = umsatz.cHonorar
            iSortAnzahl = umsatz.iAnzahl
            dSortUmsatz = umsatz.cUmsatzProAkte
            dSortFremdgeld = umsatz.cFremdgeld
            row.sortAktenanzahl = iSortAnzahl
            row.sortFremdgeld = dSortFremdgeld
            row.sortUmsatz = dSortUmsatz
            row.sortHonorar = dSortHonorar
            row.Akten = umsatz.iAnzahl.ToString()
            row.Umsatz_Akte = umsatz.cUmsatzProAkte.ToString("N")
            row.Fremdgeldbestand = umsatz.cFremdgeld.ToString("N")
            row.Adressnummer = umsatz.iAdressnummer
            row.sortasc = ((iAdresse + 1) * 100000).ToString()
            iZeile += 1
            ds.UmsatzTab.AddUmsatzTabRow(row)
            umsatz = Nothing

            ' For several years, each of the address's years may first list its Akten for that
            ' year (if bMitUmsatzproAkte is set) and then gets a subtotal row for the year.
            If bMehrereJahre Then
                Dim lstAdrJahrgang As List(Of ListUmsätze) = lstJahrgang.FindAll(Function(u) u.iAdressnummer = iAdr)
                For iJahrgang As Integer = 0 To lstAdrJahrgang.Count - 1
                    If m_filter.Optionen.bMitUmsatzproAkte Then
                        sJahrgang = lstAdrJahrgang(iJahrgang).sJahrgang
                        ' Akte entries are matched by both address and Jahrgang. Each one thus
                        ' appears only under the year it was summed for.
                        Dim lstAkten As List(Of ListUmsätze) = umsätzeErgebnis.FindAll(Function(u) u.iAdressnummer = iAdr AndAlso u.sJahrgang = sJahrgang)
                        For iAkte As Integer = 0 To lstAkten.Count - 1
                            row = ds.UmsatzTab.NewUmsatzTabRow()
                            row.Mandant = MdtUmsatz_GetZeitraum(lstAkten(iAkte).sJahrgang)
                            row.Honorar_Eingang = lstAkten(iAkte).cHonorar.ToString("N")
                            row.Akten = lstAkten(iAkte).sAktennummer
                            row.Umsatz_Akte = lstAkten(iAkte).cUmsatzProAkte.ToString("N")
                            row.Fremdgeldbestand = lstAkten(iAkte).cFremdgeld.ToString("N")
                            row.Adressnummer = lstAkten(iAkte).iAdressnummer
                            row.Aktenkurzbezeichnung = lstAkten(iAkte).sAktenkurzbezeichnung
                            row.Jahrgang = lstAkten(iAkte).sJahrgang
                            ' iZeile keeps counting across all years of the block, so the Akte
                            ' rows and subtotal rows of later years sort after earlier ones.
                            row.sortasc = ((iAdresse + 1) * 100000 + iZeile).ToString()
                            row.sortMandant = sSortMandant
                            row.sortAktenanzahl = iSortAnzahl
                            row.sortFremdgeld = dSortFremdgeld
                            row.sortUmsatz = dSortUmsatz
                            row.sortHonorar = dSortHonorar
                            iZeile += 1
                            ds.UmsatzTab.AddUmsatzTabRow(row)
                        Next
                        lstAkten = Nothing
                    End If
                    row = ds.UmsatzTab.NewUmsatzTabRow()
                    row.Mandant = MdtUmsatz_GetZeitraum(lstAdrJahrgang(iJahrgang).sJahrgang)
                    row.Honorar_Eingang = lstAdrJahrgang(iJahrgang).cHonorar.ToString("N")
                    row.Akten = lstAdrJahrgang(iJahrgang).iAnzahl.ToString()
                    row.Umsatz_Akte = lstAdrJahrgang(iJahrgang).cUmsatzProAkte.ToString("N")
                    row.Fremdgeldbestand = lstAdrJahrgang(iJahrgang).cFremdgeld.ToString("N")
                    row.Adressnummer = lstAdrJahrgang(iJahrgang).iAdressnummer
                    row.Jahrgang = lstAdrJahrgang(iJahrgang).sJahrgang
                    row.sortasc = ((iAdresse + 1) * 100000 + iZeile).ToString()
                    row.sortMandant = sSortMandant
                    row.sortAktenanzahl = iSortAnzahl
                    row.sortFremdgeld = dSortFremdgeld
                    row.sortUmsatz = dSortUmsatz
                    row.sortHonorar = dSortHonorar
                    iZeile += 1
                    ds.UmsatzTab.AddUmsatzTabRow(row)
                Next
                lstAdrJahrgang = Nothing
            ElseIf m_filter.Optionen.bMitUmsatzproAkte Then
                Dim lstAkten As List(Of ListUmsätze) = umsätzeErgebnis.FindAll(Function(u) u.iAdressnummer = iAdr)
                For iAkte As Integer = 0 To lstAkten.Count - 1
                    row = ds.UmsatzTab.NewUmsatzTabRow()
                    row.Mandant = MdtUmsatz_GetZeitraum(lstAkten(iAkte).sJahrgang)
                    row.Honorar_Eingang = lstAkten(iAkte).cHonorar.ToString("N")
                    row.Akten = lstAkten(iAkte).sAktennummer
                    row.Umsatz_Akte = lstAkten(iAkte).cUmsatzProAkte.ToString("N")
                    row.Fremdgeldbestand = lstAkten(iAkte).cFremdgeld.ToString("N")
                    row.Adressnummer = lstAkten(iAkte).iAdressnummer
                    row.Aktenkurzbezeichnung = lstAkten(iAkte).sAktenkurzbezeichnung
                    row.Jahrgang = lstAkten(iAkte).sJahrgang
                    row.sortasc = ((iAdresse + 1) * 100000 + iAkte + 1).ToString()
                    row.sortMandant = sSortMandant
                    row.sortAktenanzahl = iSortAnzahl
                    row.sortFremdgeld = dSortFremdgeld
                    row.sortUmsatz = dSortUmsatz
                    row.sortHonorar = dSortHonorar
                    ds.UmsatzTab.AddUmsatzTabRow(row)
                    ' After the last Akte, iZeile is the Akte count plus one, which is the next
                    ' free line for the closing row. If the address has no entries, it stays at 1.
                    iZeile = iAkte + 2
                Next
                lstAkten = Nothing
            Else
                ' Single year without detail: one row repeats the address totals, labelled with
                ' the filter period.
                Dim umsatzAdresse As ListUmsätze = lstAdresse(iAdresse)
                row = ds.UmsatzTab.NewUmsatzTabRow()
                adressen.GetAdresse(umsatzAdresse.iAdressnummer.ToString(), adresse, "", "", False, False)
                row.Mandant = MdtUmsatz_GetZeitraum(umsatzAdresse.sJahrgang)
                row.Honorar_Eingang = umsatzAdresse.cHonorar.ToString("N")
                row.Akten = umsatzAdresse.iAnzahl.ToString()
                row.Umsatz_Akte = umsatzAdresse.cUmsatzProAkte.ToString("N")
                row.Fremdgeldbestand = umsatzAdresse.cFremdgeld.ToString("N")
                row.Adressnummer = umsatzAdresse.iAdressnummer
                row.Jahrgang = umsatzAdresse.sJahrgang
                ' Summary entries from summiereUmsätzeproAdresseOhneJahrgang carry an empty
                ' Jahrgang, so the start year of the filter is shown instead.
                If row.Jahrgang.Length = 0 Then
                    row.Jahrgang = m_filter.dtDatum.von.Year.ToString()
                End If
                row.sortasc = ((iAdresse + 1) * 100000 + 1).ToString()
                row.sortMandant = sSortMandant
                row.sortAktenanzahl = iSortAnzahl
                row.sortFremdgeld = dSortFremdgeld
                row.sortUmsatz = dSortUmsatz
                row.sortHonorar = dSortHonorar
                ds.UmsatzTab.AddUmsatzTabRow(row)
                ' The detail row used line base + 1, so the closing row goes to base + 2.
                iZeile = 2
                umsatzAdresse = Nothing
            End If

            ' An empty row that has only sort values closes each address block as a visual
            ' separator.
            row = ds.UmsatzTab.NewUmsatzTabRow()
            row.sortasc = ((iAdresse + 1) * 100000 + iZeile).ToString()
            row.sortMandant = sSortMandant
            row.sortAktenanzahl = iSortAnzahl
            row.sortFremdgeld = dSortFremdgeld
            row.sortUmsatz = dSortUmsatz
            row.sortHonorar = dSortHonorar
            ds.UmsatzTab.AddUmsatzTabRow(row)
        Next
        Return ds.UmsatzTab
    End Function

    ''' <summary>
    ''' Returns the period label for a Jahrgang, clipped to the filter range. For example, with a
    ''' range from 15.03.2021 to 10.02.2023: 2021 gives the start date through "31.12.2021", 2022
    ''' gives "01.01.2022 - 31.12.2022", and 2023 gives "01.01.2023" through the end date. The dates
    ''' are formatted by toStringDatum.
    ''' </summary>
    Private Function MdtUmsatz_GetZeitraum(ByVal sjahrgang As String) As String
        Dim sZeitraum As String
        With m_filter.dtDatum
            ' Only a multi-year range converts sjahrgang with CInt. In a single-year range the
            ' argument is ignored and may be empty, as it is for the summary rows built there.
            If .von.Year <> .bis.Year Then
                Dim iJahr As Integer = CInt(sjahrgang)
                If iJahr = .von.Year Then
                    sZeitraum = modFunktionen.toStringDatum(.von) & " - 31.12." & sjahrgang
                ElseIf iJahr = .bis.Year Then
                    sZeitraum = "01.01." & sjahrgang & " - " & modFunktionen.toStringDatum(.bis)
                Else
                    sZeitraum = "01.01." & sjahrgang & " - 31.12." & sjahrgang
                End If
            Else
                sZeitraum = modFunktionen.toStringDatum(.von) & " - " & modFunktionen.toStringDatum(.bis)
            End If
        End With
        Return sZeitraum
    End Function

    ''' <summary>
    ''' Returns one entry per address (numbers above 0) with summed Honorar and Fremdgeld and the
    ''' number of entries as Anzahl. Aktennummer, short title and Jahrgang are left empty.
    ''' </summary>
    Private Function summiereUmsätzeproAdresseOhneJahrgang(ByVal ergebnisliste As List(Of ListUmsätze)) As List(Of ListUmsätze)
        Dim umsätze = (From s In ergebnisliste
                       Where s.iAdressnummer > 0
                       Select s.cHonorar, s.cFremdgeld, s.sAktennummer, s.iAdressnummer, s.sAktenkurzbezeichnung, s.sJahrgang).ToList()

        ' Distinct address numbers, ascending, serve as the outer side of the group join.
        Dim adressliste = (From j In ergebnisliste
                           Order By j.iAdressnummer
                           Let sortfield = j.iAdressnummer
                           Where j.iAdressnummer > 0
                           Select j.iAdressnummer, sortfield Distinct).ToList()

        ' Every address here comes from ergebnisliste, so Anzahl is at least 1 and the average
        ' never divides by zero. Example: entries of 100 and 300 for address 42 give Honorar 400,
        ' Anzahl 2 and 200 per Akte.
        Return (From s In adressliste
                Group Join j In umsätze.ToList() On s.sortfield Equals j.iAdressnummer Into Honorar = Sum(j.cHonorar), Fremdgeld = Sum(j.cFremdgeld), Anzahl = Count()
                Select New ListUmsätze("", Honorar, Fremdgeld, s.iAdressnummer, "", Anzahl, Honorar / Anzahl, "", "")).ToList()
    End Function

End Class
