' Builds the ledger sheet table for a range of accounts and a date range from the in-memory
' journal, with one block of rows per account. Each block starts from a carry-forward balance plus
' the account's opening amount. One of the two LINQ helpers below computes that carry-forward over
' all journal rows up to the day before the start date. The block then lists each matching journal
' row and closes with period totals and the ending balance. The filter flag bFinanzKontenblatt
' decides throughout whether bookings are matched by the Fiko or the Sako column.
Imports galvolin.common.ramain

Partial Public Class Journalauswertungen

    Private Function erstelleSakoKontenblätter(lsDatumvon As String, lsdatumbis As String) As AnzeigeDataset.SakoKontenblattTabDataTable
        Dim von, bis, qry As String
        ' Account numbers are left-padded to four digits so the string comparisons in the row
        ' filter order them like numbers, e.g. 42 becomes 0042.
        von = m_filter.iKontoNr.von.ToString.PadLeft(4, "0"c)
        bis = m_filter.iKontoNr.bis.ToString.PadLeft(4, "0"c)
        'die Selectfunktion ist zu langsam beim Zugriff auf großen Tabellen
        qry = "datum>='" & lsDatumvon & "' and datum<='" & lsdatumbis & "'"
        Dim ds = New AnzeigeDataset
        Dim dviSako = fibuds.KontoTab.DefaultView
        Dim dvijournal = fibuds.JournalTab.DefaultView
        If m_filter.Optionen.bMitAktenKurzBezeichnung Or m_filter.Optionen.bMitAktenKennzeichen Then
            'die aktenkurzbezeichnung muss aus der Akte gelesen werden
            dvijournal = clsfkt.leseAktenangaben(dvijournal, clsFunktionen.eAktenAngaben.AKTENKENNZEICHEN Or clsFunktionen.eAktenAngaben.AKTENKURZBEZEICHNUNG, fibuds, False, False)
        End If
        dviSako.RowFilter = "sSachkonto>='" & von & "' and sSachkonto<='" & bis & "'"
        ' Without the finance-account option, accounts from 1000 up to 1099 are removed from the
        ' list, or up to 1299 when RADat(645) contains E.
        If m_filter.Optionen.bFinanzKontenblatt = False Then
            'finanzkonten ausblenden
            dviSako.RowFilter = dviSako.RowFilter & " and not (ssachkonto>='1000' and sSachkonto<='" & If(RARuntime.Instance.RADat(645).Contains("E"), 1299, 1099) & "')"
        End If
        dviSako.Sort = "sSachkonto"
        If m_filter.Optionen.bSortiertDatum = True Then
            ' Without this option the journal view keeps its existing order.
            dvijournal.Sort = "Datum"
        End If
        Dim ubertraege As List(Of ListUebertrag) = Nothing
        ' A start on 01.01 needs no carry-forward, so ubertraege stays Nothing; the same test
        ' inside the loop guards every use of it.
        If lsDatumvon.RASubString(0, 5) <> "01.01" Then
            If m_filter.Optionen.bFinanzKontenblatt Then
                ' The carry-forward covers bookings up to the day before the start, so bookings on
                ' the start day are counted only once, in the listed entries.
                ubertraege = Fikouebertragberechnen(DateAdd(DateInterval.Day, -1, CDate(lsDatumvon)))
            Else
                ubertraege = Sakouebertragberechnen(DateAdd(DateInterval.Day, -1, CDate(lsDatumvon)))
            End If
        End If
        Dim starttime = Environment.TickCount
        For i = 0 To dviSako.Count - 1
            Dim sako = CType(dviSako.Item(i).Row, FibuDataset.KontoTabRow)
            ' An empty lstKonten means no extra restriction; otherwise the account must appear in
            ' that list.
            If m_filter.lstKonten.Count = 0 OrElse m_filter.lstKonten.FindAll(Function(konto) konto = sako.sSachkonto).Count > 0 Then
                If m_filter.Optionen.bFinanzKontenblatt Then
                    ' The journal view is refiltered for each account, combining the date range
                    ' with either the Fiko or the Sako column.
                    dvijournal.RowFilter = qry & " and fiko='" & sako.sSachkonto & "'"
                Else
                    dvijournal.RowFilter = qry & " and sako='" & sako.sSachkonto & "'"
                End If
                ' Accounts without bookings in the period are skipped unless bOhneBewegung asks
                ' for empty sheets.
                If dvijournal.Count > 0 Or m_filter.Optionen.bOhneBewegung Then

                    Dim bestand As Decimal = 0D

                    ' AndAlso stops before Find runs on a Nothing list, and accounts with no
                    ' earlier bookings keep a carry-forward of 0.
                    If lsDatumvon.Substring(0, 5) <> "01.01" AndAlso ubertraege.Find(Function(s) s.Sako = sako.sSachkonto) IsNot Nothing Then
                        ' The carry-forward uses net or gross to match how the entries below are
                        ' summed.
                        If m_filter.Optionen.bBruttoAusweis = False Then
                            bestand = ubertraege.Find(Function(s) s.Sako = sako.sSachkonto).BestandNetto
                        Else
                            bestand = ubertraege.Find(Function(s) s.Sako = sako.sSachkonto).Bestand
                        End If
                    End If
                    ' Example: a net carry-forward of 500 and dAnfang of 100 give a starting
                    ' balance of 600.
                    bestand += sako.dAnfang
                    Dim neueZeile = ds.SakoKontenblattTab.NewSakoKontenblattTabRow
                    ' The prefixes A, B, C, W, Y and Z order the blank separator, heading,
                    ' carry-forward, entries, period total and final balance of each account when
                    ' sorted by sortasc.
                    neueZeile.sortasc = "A" & sako.sSachkonto
                    neueZeile.sortkonto = String.Empty
                    ds.SakoKontenblattTab.AddSakoKontenblattTabRow(neueZeile)
                    neueZeile = ds.SakoKontenblattTab.NewSakoKontenblattTabRow
                    neueZeile.sortasc = "B" & sako.sSachkonto
                    neueZeile.sortkonto = sako.sSachkonto
                    neueZeile.Buchungstext = "Konto " & sako.sSachkonto & " " & sako.sBezeichnung
                    ds.SakoKontenblattTab.AddSakoKontenblattTabRow(neueZeile)
                    neueZeile = ds.SakoKontenblattTab.NewSakoKontenblattTabRow
                    neueZeile.sortasc = "C" & sako.sSachkonto
                    neueZeile.sortkonto = sako.sSachkonto
                    neueZeile.Datum = lsDatumvon
                    neueZeile.Buchungstext = "Übertrag: " & toStringN2(bestand)
                    ds.SakoKontenblattTab.AddSakoKontenblattTabRow(neueZeile)
                    Dim summeausgabe As Decimal = 0D
                    Dim summeeinnahme As Decimal = 0D
                    Dim summemwst As Decimal = 0D
                    For j = 0 To dvijournal.Count - 1
                        neueZeile = ds.SakoKontenblattTab.NewSakoKontenblattTabRow
                        ' W plus account plus loop index keeps the entries after the C row and
                        ' before the Y row.
                        neueZeile.sortasc = "W" & sako.sSachkonto & j.ToString
                        neueZeile.sortkonto = sako.sSachkonto
                        Dim jz = CType(dvijournal.Item(j).Row, FibuDataset.JournalTabRow)
                        neueZeile.Fiko = jz.Fiko
                        neueZeile.Beleg = jz.Beleg
                        neueZeile.Datum = toStringDatum(jz.Datum)
                        neueZeile.Buchungstext = (jz.Aktennummer & " " & jz.Buchtext).Trim
                        ' The SB column holds either the short file description or the journal's
                        ' SB value, never both.
                        If m_filter.Optionen.bMitAktenKurzBezeichnung Then
                            neueZeile.SB = jz.AktKurzBez
                        End If
                        If m_filter.Optionen.bBruttoAusweis = False Then
                            ' Zero amounts show as blank cells, while the sums still include them.
                            neueZeile.Ausgaben = If(jz.Ausgabenetto <> 0, toStringN2(jz.Ausgabenetto), String.Empty)
                            neueZeile.Einnahmen = If(jz.Einnahmenetto <> 0, toStringN2(jz.Einnahmenetto), String.Empty)
                            summeausgabe = summeausgabe + jz.Ausgabenetto
                            summeeinnahme = summeeinnahme + jz.Einnahmenetto
                        Else
                            neueZeile.Ausgaben = If(jz.Ausgabebrutto <> 0, toStringN2(jz.Ausgabebrutto), String.Empty)
                            neueZeile.Einnahmen = If(jz.EinnahmeBrutto <> 0, toStringN2(jz.EinnahmeBrutto), String.Empty)
                            summeausgabe = summeausgabe + jz.Ausgabebrutto
                            summeeinnahme = summeeinnahme + jz.EinnahmeBrutto
                        End If

                        ' VAT is shown and summed the same way whether gross or net display is
                        ' chosen.
                        neueZeile.MwStBetrag = toStringN2(jz.MwStBetrag)
                        neueZeile.MwStSatz = jz.MwStSatz
                        neueZeile.Sako = jz.Sako
                        If Not m_filter.Optionen.bMitAktenKurzBezeichnung Then
                            neueZeile.SB = jz.SB
                        End If
                        neueZeile.DZ = jz.Diktatzeichen
                        neueZeile.Akz = jz.Aktenkennzeichen
                        summemwst = summemwst + jz.MwStBetrag
                        jz = Nothing
                        ds.SakoKontenblattTab.AddSakoKontenblattTabRow(neueZeile)
                    Next j
                    neueZeile = ds.SakoKontenblattTab.NewSakoKontenblattTabRow
                    neueZeile.sortasc = "Y" & sako.sSachkonto
                    neueZeile.sortkonto = sako.sSachkonto
                    neueZeile.Datum = lsdatumbis
                    neueZeile.Buchungstext = "SUMME Zeitraum "
                    neueZeile.Ausgaben = toStringN2(summeausgabe)
                    neueZeile.Einnahmen = toStringN2(summeeinnahme)
                    neueZeile.MwStBetrag = toStringN2(summemwst)
                    ' Continuing the example, 600 plus income 200 minus expenses 50 gives an
                    ' ending balance of 750.
                    bestand = bestand + (summeeinnahme - summeausgabe)

                    ds.SakoKontenblattTab.AddSakoKontenblattTabRow(neueZeile)
                    neueZeile = ds.SakoKontenblattTab.NewSakoKontenblattTabRow
                    neueZeile.sortasc = "Z" & sako.sSachkonto
                    neueZeile.sortkonto = sako.sSachkonto
                    neueZeile.Datum = lsdatumbis
                    neueZeile.Buchungstext = "ENDSALDO: " & toStringN2(bestand)
                    ds.SakoKontenblattTab.AddSakoKontenblattTabRow(neueZeile)
                End If
            End If
        Next i
        Return ds.SakoKontenblattTab
    End Function


    ''' <summary>
    ''' Sums income minus expenses per Sako over every journal row dated on or before datumbis,
    ''' gross into Bestand and net into bestandNetto. The distinct account list and the summed rows
    ''' pass the same date filter, so each group has at least one row to sum.
    ''' </summary>
    Private Function Sakouebertragberechnen(datumbis As Date) As List(Of ListUebertrag)
        Dim selListdetails = From a In fibuds.JournalTab.ToList
                             Where a.Datum <= datumbis

        Dim qrylasso = (From s In selListdetails
                        Select s.Datum, s.Sako, s.EinnahmeBrutto, s.Ausgabebrutto, s.Einnahmenetto, s.Ausgabenetto).ToList


        Dim qrly = From j In fibuds.JournalTab.ToList
                   Order By j.Sako
                   Let sortfield = j.Sako
                   Where j.Datum <= datumbis
                   Select j.Sako, sortfield
                   Distinct


        ' The group join pairs each distinct Sako with all its projected rows and folds them into
        ' the two sums.
        Dim selListabsaldieren1 = From s In qrly.ToList
                                  Group Join j In qrylasso.ToList
                                  On s.sortfield Equals j.Sako
                                  Into Bestand = Sum(j.EinnahmeBrutto - j.Ausgabebrutto), bestandNetto = Sum(j.Einnahmenetto - j.Ausgabenetto)


        ' The constructor takes the account, the gross balance and the net balance in that order,
        ' read back as Sako, Bestand and BestandNetto by the ledger builder.
        Return selListabsaldieren1.Select(Function(a) New ListUebertrag(a.s.Sako, a.Bestand, a.bestandNetto)).ToList
    End Function

    ''' <summary>
    ''' Performs the same per-account summation keyed by Fiko, but only gross amounts are summed and
    ''' the net balance of each result is passed as 0.
    ''' </summary>
    Private Function Fikouebertragberechnen(datumbis As Date) As List(Of ListUebertrag)
        Dim selListdetails = From a In fibuds.JournalTab.ToList
                             Where a.Datum <= datumbis

        Dim qrylasso = (From s In selListdetails
                        Select s.Datum, s.Fiko, s.EinnahmeBrutto, s.Ausgabebrutto).ToList


        Dim qrly = From j In fibuds.JournalTab.ToList
                   Order By j.Fiko
                   Let sortfield = j.Fiko
                   Where j.Datum <= datumbis
                   Select j.Fiko, sortfield
                   Distinct


        Dim qryVerteileNachFiko1 = From s In qrly.ToList
                                   Group Join j In qrylasso.ToList
                                   On s.sortfield Equals j.Fiko
                                   Into Bestand = Sum(j.EinnahmeBrutto - j.Ausgabebrutto)


        Return qryVerteileNachFiko1.Select(Function(a) New ListUebertrag(a.s.Fiko, a.Bestand, 0)).ToList
    End Function
End Class
