' Builds the account statement listing for one finance account and reloads the year's data for the
' ledger sheets. baueFilterKontoauszug turns m_filter into a journal row filter and, through its
' ByRef arguments, the cut-off day or statement number before the selected range.
' bildezwischensummenKontoauszug walks the filtered journal view and starts from the account's
' opening balance plus the carry-over from UebertragberechnenKontoauszug. It writes entry rows
' framed by Altersaldo and Neuersaldo rows into a new AnzeigeDataset, and stores the per-statement
' closing balances in m_AuszugDataZeile. zeigeKontenblätter reloads account and journal data only
' when the year of the from-date changes.
Imports galvolin.clsFunktionen
Imports galvolin.clsGlobalVars

Partial Public Class Journalauswertungen


    ''' <summary>
    ''' Sums EinnahmeBrutto minus Ausgabebrutto over all journal rows of the account dated up to
    ''' datumbis. query2 holds one distinct entry for the account, so the group join yields a single
    ''' total, and Item(0) expects the account to have at least one journal row.
    ''' </summary>
    Private Function UebertragberechnenKontoauszug(ByVal datumbis As Date, ByVal Finanzkonto As String) As Decimal
        Dim query = (From s In fibuds.JournalTab.ToList
                     Where s.Datum <= datumbis And s.Fiko = Finanzkonto) _
                      .Select(Function(s) New With {.Datum = s.Datum, .Fiko = s.Fiko, .EinnahmeBrutto = s.EinnahmeBrutto, .Ausgabebrutto = s.Ausgabebrutto}).ToList
        Dim query2 = (From j In fibuds.JournalTab.ToList.OrderBy(Function(j) j.Fiko)
                         Let sortfield = j.Fiko
                         Where j.Fiko = Finanzkonto
                         Select j.Fiko, sortfield
                         Distinct).ToList
        Dim query4 =
            From s In query2
            Group Join a In query.ToList
                 On s.sortfield Equals a.Fiko Into Bestand = Sum(a.EinnahmeBrutto - a.Ausgabebrutto)
        Dim query5 = query4.Select(Function(a) New ListUebertrag(a.s.Fiko, a.Bestand, 0)).ToList
        Return query5.Item(0).Bestand

    End Function

    ''' <summary>
    ''' Same total as the date overload, but cut off by statement number: rows with Auszugnummer up
    ''' to bisAuszugsnummer are summed.
    ''' </summary>
    Private Function UebertragberechnenKontoauszug(ByVal bisAuszugsnummer As Integer, ByVal Finanzkonto As String) As Decimal
        Dim query = (From s In fibuds.JournalTab.ToList
                     Where s.Auszugnummer <= bisAuszugsnummer And s.Fiko = Finanzkonto) _
                      .Select(Function(s) New With {.Datum = s.Datum, .Fiko = s.Fiko, .EinnahmeBrutto = s.EinnahmeBrutto, .Ausgabebrutto = s.Ausgabebrutto}).ToList
        Dim query2 = (From j In fibuds.JournalTab.ToList.OrderBy(Function(j) j.Fiko)
                         Let sortfield = j.Fiko
                         Where j.Fiko = Finanzkonto
                         Select j.Fiko, sortfield
                         Distinct).ToList
        Dim query4 =
            From s In query2
            Group Join a In query.ToList
                 On s.sortfield Equals a.Fiko Into Bestand = Sum(a.EinnahmeBrutto - a.Ausgabebrutto)
        Dim query5 = query4.Select(Function(a) New ListUebertrag(a.s.Fiko, a.Bestand, 0)).ToList
        Return query5.Item(0).Bestand
    End Function

    ''' <summary>
    ''' Returns a detached row; the caller must add it to KontoauszugTab. The prefix "B" plus the
    ''' statement number is the sort key that groups this opening line with its statement.
    ''' </summary>
    Private Function Altersaldo(ByVal dsanzeige As AnzeigeDataset, ByVal csaldo As Decimal, ByVal sort As String) As AnzeigeDataset.KontoauszugTabRow
        Dim drsa As AnzeigeDataset.KontoauszugTabRow
        drsa = dsanzeige.KontoauszugTab.NewKontoauszugTabRow
        drsa.Buchungstext = "Alter Saldo     " & toStringN2(csaldo)
        drsa.sortasc = "B" & sort
        Return drsa
    End Function

    ''' <summary>
    ''' Closing counterpart of Altersaldo: the prefix "Y" plus the statement number keys the closing
    ''' balance row, which is also not added here.
    ''' </summary>
    Private Function Neuersaldo(ByVal dsanzeige As AnzeigeDataset, ByVal csaldo As Decimal, ByVal sort As String) As AnzeigeDataset.KontoauszugTabRow
        Dim drsa As AnzeigeDataset.KontoauszugTabRow
        drsa = dsanzeige.KontoauszugTab.NewKontoauszugTabRow
        drsa.Buchungstext = "Neuer Saldo     " & toStringN2(csaldo)
        drsa.sortasc = "Y" & sort
        Return drsa
    End Function

    ''' <summary>
    ''' Expects kontoauszugview to be ordered by statement number, because a new statement block
    ''' starts whenever Auszugnummer differs from the previous row's.
    ''' </summary>
    Private Function bildezwischensummenKontoauszug(ByVal kontoauszugview As DataView, ByVal datumbis As Date, ByVal Finanzkonto As String, ByVal Vonauszug As Integer) As DataView
        Dim rowalterauszug As String = String.Empty
        Dim dsanzeige As AnzeigeDataset = New AnzeigeDataset
        Dim drsa As AnzeigeDataset.KontoauszugTabRow
        Dim restsaldo As Decimal
        drsa = dsanzeige.KontoauszugTab.NewKontoauszugTabRow
        restsaldo = 0
        Dim betrag As Decimal
        Dim betragstring As String = String.Empty
        Dim saldoList As New List(Of ListAuszugSalden)

        Dim view As DataView = fibuds.KontoTab.DefaultView
        view.RowFilter = "sSachkonto=" & m_filter.Spezial.sFinanzkonto
        ' Opening balance of the account; the filter value is not quoted and a matching KontoTab
        ' row is required for Item(0).
        restsaldo = (CType(view.Item(0).Row, FibuDataset.KontoTabRow).dAnfang)
        ' The year-start line is shown only when no start statement is given, since a carry-over
        ' by statement number already includes it.
        If Vonauszug <= 0 Then
            drsa.Buchungstext = "Jahresanfangsbestand     " & toStringN2(restsaldo)
            drsa.Blatt = ""
            drsa.sortasc = "A1"
            dsanzeige.KontoauszugTab.AddKontoauszugTabRow(drsa)
        End If
        For i As Integer = 0 To kontoauszugview.Count - 1
            Dim row As FibuDataset.JournalTabRow
            row = CType(kontoauszugview.Item(i).Row, FibuDataset.JournalTabRow)
            If row.Auszugnummer.ToString <> rowalterauszug Then
                ' Only before the first row is the carry-over added: by date when Val(datumbis) is
                ' positive, otherwise by statement number when Vonauszug is above zero.
                If i = 0 Then
                    If Val(datumbis) > 0 Then
                        restsaldo = restsaldo + UebertragberechnenKontoauszug(datumbis, Finanzkonto)
                        dsanzeige.KontoauszugTab.AddKontoauszugTabRow(Altersaldo(dsanzeige, restsaldo, row.Auszugnummer.ToString))
                    Else
                        If Vonauszug > 0 Then
                            restsaldo = restsaldo + UebertragberechnenKontoauszug(Vonauszug, Finanzkonto)
                            dsanzeige.KontoauszugTab.AddKontoauszugTabRow(Altersaldo(dsanzeige, restsaldo, row.Auszugnummer.ToString))
                        End If
                    End If
                End If
                ' On each later statement change: close the previous statement with its balance,
                ' record it in saldoList, add an empty spacer row keyed "Z", and open the new
                ' statement with the same running balance.
                If rowalterauszug.Length > 0 Then
                    dsanzeige.KontoauszugTab.AddKontoauszugTabRow(Neuersaldo(dsanzeige, restsaldo, rowalterauszug))
                    Dim l As New ListAuszugSalden(rowalterauszug, restsaldo)
                    saldoList.Add(l)
                    drsa = dsanzeige.KontoauszugTab.NewKontoauszugTabRow
                    drsa.Buchungstext = ""
                    drsa.sortasc = "Z"
                    dsanzeige.KontoauszugTab.AddKontoauszugTabRow(drsa)

                    dsanzeige.KontoauszugTab.AddKontoauszugTabRow(Altersaldo(dsanzeige, restsaldo, row.Auszugnummer.ToString))
                End If
                rowalterauszug = row.Auszugnummer.ToString()
            End If
            ' Journal rows without a statement amount are skipped entirely and do not change the
            ' balance.
            If row.Auszugbetrag.Length > 0 Then
                drsa = dsanzeige.KontoauszugTab.NewKontoauszugTabRow
                drsa.Auszug = row.Auszugnummer.ToString
                drsa.Blatt = row.Blattnummer.ToString
                drsa.Datum = toStringDatum(row.Datum)
                drsa.Buchungstext = row.Buchtext
                ' A trailing "v" marks an amount spread over several accounts: it shows "Div." as
                ' the account and is cut off before conversion.
                If row.Auszugbetrag.Substring(row.Auszugbetrag.Length - 1, 1) = "v" Then
                    drsa.Konto = "Div."
                    betragstring = row.Auszugbetrag.Substring(0, row.Auszugbetrag.Length - 1)
                Else
                    If (row.Aktennummer.Length > 0) Then
                        drsa.Konto = row.Aktennummer
                    Else
                        drsa.Konto = row.Sako
                    End If
                    betragstring = row.Auszugbetrag
                End If
                ' Dots become commas before CType, so the text is read with a comma decimal
                ' separator; for example "12.50v" gives "12,50" and the amount 12.5.
                betragstring = betragstring.Replace(".", ",")
                betrag = CType(betragstring, Decimal)
                ' The balance always adds the stored amount; only the display is negated for "S"
                ' rows, so a stored -20 on an "S" row appears as 20 under Ausgaben and lowers the
                ' balance by 20.
                If row.HabenSoll = "S" Then
                    drsa.Ausgaben = toStringN2(betrag * -1)
                    drsa.Einnahmen = String.Empty
                Else
                    drsa.Ausgaben = String.Empty
                    drsa.Einnahmen = toStringN2(betrag)
                End If
                restsaldo = restsaldo + betrag
                ' Key is "w", then the statement number, then the loop index, which keeps entries
                ' in view order within their statement.
                drsa.sortasc = "w" & row.Auszugnummer.ToString & i.ToString
                dsanzeige.KontoauszugTab.AddKontoauszugTabRow(drsa)
            End If
            row = Nothing
        Next
        ' Closes the last statement using drsa.Auszug from the last row built in the loop;
        ' m_AuszugDataZeile is left untouched when the view is empty.
        If kontoauszugview.Count > 0 Then
            dsanzeige.KontoauszugTab.AddKontoauszugTabRow(Neuersaldo(dsanzeige, restsaldo, drsa.Auszug))
            Dim l As New ListAuszugSalden(drsa.Auszug, restsaldo)
            saldoList.Add(l)
            m_AuszugDataZeile = saldoList
        End If
        Dim view1 As DataView = dsanzeige.KontoauszugTab.DefaultView
        Dim filter As String = String.Empty
        ' Amount filters compare the formatted text exactly and are joined with "or"; balance and
        ' spacer rows have no amounts, so they drop out when a filter is set.
        If m_filter.Spezial.sBetragAusgabe.Length > 0 Then
            filter = "Ausgaben='" & toStringN2(Val(m_filter.Spezial.sBetragAusgabe)) & "'"
        End If
        If m_filter.Spezial.sBetragEinnahme.Length > 0 Then
            If filter.Length > 0 Then filter = filter & " or "
            filter = filter & "Einnahmen='" & toStringN2(Val(m_filter.Spezial.sBetragEinnahme)) & "'"
        End If
        If filter.Length > 0 Then
            view1.RowFilter = filter
        End If
        Return view1
    End Function


    ''' <summary>
    ''' sdatumbis holds the from-date and sdatum the to-date. The statement numbers are compared as
    ''' quoted text in the filter.
    ''' </summary>
    Private Function baueFilterKontoauszug(ByRef vortag As Date, ByRef vorauszug As Integer) As String
        Dim filter As String
        With m_filter
            Dim sdatumbis As String = toStringDatum(.dtDatum.von)
            Dim sdatum As String = toStringDatum(.dtDatum.bis)
            filter = "Fiko='" & .Spezial.sFinanzkonto & "'"
            If .Optionen.bNachAuszug Then
                If Val(.Spezial.sAuszug.von) > 0 Then
                    filter = filter & " and auszugnummer>='" & .Spezial.sAuszug.von & "'"
                End If
                If Val(.Spezial.sAuszug.bis) > 0 Then
                    filter = filter & " and auszugnummer<='" & .Spezial.sAuszug.bis & "'"
                End If
                ' In statement mode the carry-over runs up to the statement before the start, at
                ' least 0; vortag is cleared so the caller does not use a date carry-over.
                vorauszug = CInt(Val(.Spezial.sAuszug.von)) - 1
                If vorauszug < 0 Then
                    vorauszug = 0
                End If
                vortag = Date.MinValue
                Return filter
            End If
            ' In date mode vortag is the day before the range. If that day falls in an earlier
            ' year than the end date, for example when the range starts on 1 January, it becomes
            ' Date.MinValue. vorauszug keeps the caller's value.
            vortag = DateAdd("d", -1, sdatumbis)
            If Year(vortag) < Year(CDate(sdatum)) Then
                vortag = Date.MinValue
            End If
            filter = filter & " and Datum>='" & sdatumbis & "' and Datum<='" & sdatum & "'"
            Return filter
        End With
    End Function

    Public Function zeigeKontenblätter() As AnzeigeDataset.SakoKontenblattTabDataTable
        Dim v As galvolin.fib.Fibu.clsFilterItem(Of Date) = m_filter.dtDatum
        Dim jahr As String = v.von.Year.ToString
        ' Reloads only when the from-date's year differs from the cached m_smerkjahr. fibuds must
        ' be handed to cjour before journalFillBinary and taken back afterwards, so the loaded
        ' journal ends up in fibuds.
        If m_smerkjahr <> jahr Then
            m_smerkjahr = jahr
            Application.DoEvents()
            cFibu.kontenFillBinary(fibuds, jahr)
            cjour.afibuds = fibuds
            Call cjour.journalFillBinary(jahr, True, False, True, clsFunktionen.eJournalGruppensummen.Keine, "")
            fibuds = cjour.afibuds
        End If
        Return erstelleSakoKontenblätter(toStringDatum(v.von), toStringDatum(v.bis))
    End Function


End Class
