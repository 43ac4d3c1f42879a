' Builds the filtered and sorted journal view for the evaluation from the shared m_filter and the
' fibuds journal table. journal_filtern first rewrites sortAsc on the journal rows for the chosen
' group totals, then sets the RowFilter text that baueFilter builds and lets
' clsfkt.leseAktenangaben add file details. It may then wrap that filter again with Diktatzeichen
' and Aktenkennzeichen conditions, computes the SB totals, applies the sort field and returns the
' view from summenbilden.
Imports galvolin.common.ramain

Partial Public Class Journalauswertungen


    ''' <summary>
    ''' Erstellt Bedingung fuer RowFilter
    ''' </summary>
    ''' <returns>Bedingung</returns>
    Private Function baueFilter() As String
        Dim sBedingung As String = ""
        Try
            ' The whole condition has the form ((datum range and further tests) or sortdesc<'W'),
            ' so any row whose sortdesc sorts below "W" passes no matter which other criteria are
            ' set.
            With m_filter
                'Datum immer mit
                sBedingung = "((datum>='" & toStringDatum(.dtDatum.von) & "' and datum<='" & toStringDatum(.dtDatum.bis) & "'"
                'Konten
                If .iKontoNr.von > 0 Then sBedingung &= " and sako>='" & .iKontoNr.von.ToString.PadLeft(4, "0"c) & "'"
                If .iKontoNr.bis > 0 Then sBedingung &= " and sako<='" & .iKontoNr.bis.ToString.PadLeft(4, "0"c) & "'"
                If .Spezial.sFinanzkonto.Length > 0 Then sBedingung &= " and fiko='" & .Spezial.sFinanzkonto.Replace("'", "''") & "'" 'LZ 9414
                If .sAktenNr.von.Length > 0 Then sBedingung &= " and aktennummer='" & .sAktenNr.von.Replace("'", "''") & "'" 'kein Datentyp Long!
                ' When RADat(184) contains "200" the Diktatzeichen is left out here;
                ' journal_filtern then tests it against ssozien and SB after leseAktenangaben.
                If (.Spezial.sDiktatzeichen.Length > 0) AndAlso (RARuntime.Instance.RADat(184).Contains("200") = False) Then sBedingung &= " and diktatzeichen='" & .Spezial.sDiktatzeichen.Replace("'", "''") & "'"

                ' Semicolon-separated Kuerzel become an OR group, e.g. "AB;CD" gives " and (
                ' sb='AB' or  sb='CD')".
                If .AktenDetails.sSachbearbeiter.Length > 0 Then
                    '[Kuerzel];[Kuerzel];[Kuerzel]
                    Dim saSB As List(Of String) = Split(.AktenDetails.sSachbearbeiter, ";").ToList
                    Dim sSplit As String = String.Empty
                    For Each kuerzel As String In saSB
                        If sSplit.Length > 0 Then sSplit &= " or "
                        sSplit &= " sb='" & kuerzel.Replace("'", "''") & "'"
                    Next
                    sBedingung &= " and (" & sSplit & ")"
                End If
                If .AktenDetails.sKurzBezName.Length > 0 Then sBedingung &= " and AktKurzBez like '*" & .AktenDetails.sKurzBezName.Replace("'", "''") & "*'"

                With .Spezial
                    If .sBuchungstext.Length > 0 Then sBedingung &= " and buchtext like '*" & .sBuchungstext.Replace("'", "''") & "*'"
                    ' Only a start Beleg means an exact match; start and end give a range; an end
                    ' without a start adds no condition.
                    If (.Beleg.von.Length > 0 And .Beleg.bis.Length = 0) Then sBedingung &= " and beleg='" & .Beleg.von.Replace("'", "''") & "'"
                    If (.Beleg.von.Length > 0 And .Beleg.bis.Length > 0) Then sBedingung &= " and (beleg>='" & .Beleg.von.Replace("'", "''") & "' and beleg<='" & .Beleg.bis.Replace("'", "''") & "')" 'Bereich
                    ' Val reads the leading number of the text, and toStringN2 formats it in the
                    ' form the mwstsatz column is compared with.
                    If .MwSt.Length > 0 Then sBedingung &= " and mwstsatz='" & toStringN2(Val(.MwSt)) & "'"
                    ' An amount matches with either sign; if both amounts are set, a row passes
                    ' when any of the four comparisons holds.
                    If (.sBetragEinnahme.Length > 0 And .sBetragAusgabe.Length = 0) Then sBedingung &= " And (einnahmebrutto=" & .sBetragEinnahme & " or einnahmebrutto=-" & .sBetragEinnahme & ")"
                    If .sBetragEinnahme.Length = 0 And .sBetragAusgabe.Length > 0 Then sBedingung &= " And (ausgabebrutto=" & .sBetragAusgabe & " or ausgabebrutto=-" & .sBetragAusgabe & ")"
                    If (.sBetragEinnahme.Length > 0 And .sBetragAusgabe.Length > 0) Then sBedingung &= " And (einnahmebrutto=" & .sBetragEinnahme & " or einnahmebrutto=-" & .sBetragEinnahme & " or ausgabebrutto=" & .sBetragAusgabe & " or ausgabebrutto=-" & .sBetragAusgabe & ")"
                End With
                sBedingung &= ") or sortdesc<'W')"
            End With
        Catch ex As Exception
        End Try
        ' If an exception is thrown, the text built up to that point is returned.
        Return sBedingung
    End Function

    ''' <summary>
    ''' Filtern der Sachen die in das Journal gehen
    ''' und Summe bilden mit aktenkuerzel
    ''' </summary>
    ''' <returns>gefiltertes DataView</returns>
    ''' <remarks>nur orig Daten bisher -> andere Verweisdaten aufbereiten siehe modkanzei!</remarks>
    Private Function journal_filtern() As DataView
        ' Flag values are combined with Or, so any mix of the chosen file details is requested in
        ' one call.
        Dim viewAktenangaben As clsFunktionen.eAktenAngaben = clsFunktionen.eAktenAngaben.Keine
        With m_filter.Optionen
            If .bMitAktenKurzBezeichnung Then
                viewAktenangaben = clsFunktionen.eAktenAngaben.Aktenkurzbezeichnung
            End If
            If .bMitBetreffMandant Then
                viewAktenangaben = viewAktenangaben Or clsFunktionen.eAktenAngaben.BetreffMandant
            End If
            If .bMitBetreffGegner Then
                viewAktenangaben = viewAktenangaben Or clsFunktionen.eAktenAngaben.BetreffGegner
            End If
            If .bMitBetreffRSV Then
                viewAktenangaben = viewAktenangaben Or clsFunktionen.eAktenAngaben.BetreffRSV
            End If
            ' A non-empty Aktenkennzeichen filter also requests that detail, because the later
            ' filter compares the Aktenkennzeichen column.
            If m_filter.AktenDetails.sAktenkennzeichen.Length > 0 Or .bMitAktenKennzeichen Then
                viewAktenangaben = viewAktenangaben Or clsFunktionen.eAktenAngaben.Aktenkennzeichen
            End If
        End With

        'Sortierfeld analog der Reihenfolge im Auswahlbereich
        'A-> Datensatz analyse spaeter im SortFeld:
        'Aktenverweise analog aufbereiten siehe modkanzei
        For Fortlaufend As Integer = 0 To fibuds.JournalTab.Count - 1
            With fibuds.JournalTab.Item(Fortlaufend)
                ' Rows whose sortDesc starts with "A" keep their sortAsc; every other row keeps
                ' only its first sortAsc character and gets the group key appended, e.g. "B123"
                ' grouped by Sako "4000" becomes "B4000".
                If .sortDesc.RASubString(0, 1) <> "A" Then
                    .sortAsc = .sortAsc.RASubString(0, 1)

                    Select Case m_filter.Optionen.Gruppensummen
                        Case clsFunktionen.eJournalGruppensummen.Fiko
                            .sortAsc &= .Fiko
                        Case clsFunktionen.eJournalGruppensummen.Sako
                            .sortAsc &= .Sako
                        Case clsFunktionen.eJournalGruppensummen.MwStSatz
                            .sortAsc &= .MwStSatz
                        Case clsFunktionen.eJournalGruppensummen.Datum
                            .sortAsc &= .Datum.ToString("yyyy.MM.dd")
                        Case clsFunktionen.eJournalGruppensummen.SB
                            ' An empty SB is replaced by "0", so all rows without a Sachbearbeiter
                            ' sort into one group.
                            .sortAsc &= If(.SB.Length > 0, .SB, "0")
                        Case clsFunktionen.eJournalGruppensummen.Akte
                            .sortAsc &= toStringN2(.SortAkte)
                        Case clsFunktionen.eJournalGruppensummen.Aktenkennzeichen
                            .sortAsc &= .Aktenkennzeichen
                        Case Else
                            ' Without a group total the whole key becomes "W".
                            .sortAsc = "W"
                    End Select
                End If
            End With
        Next
        Dim vwjournal As DataView = fibuds.JournalTab.DefaultView
        vwjournal.RowFilter = baueFilter()

        RaiseEvent zeigeStatustext("Lese Aktenangaben")
        vwjournal = clsfkt.leseAktenangaben(vwjournal, viewAktenangaben, fibuds, True, False)

        'siehe kanzplatz.modkanzei
        If RARuntime.Instance.RADat(184).Contains("200") And m_filter.Spezial.sDiktatzeichen.Length > 0 Then
            'Filter für DocInfo per "Lesearbeiten"
            vwjournal.RowFilter = "(((ssozien like '*" & m_filter.Spezial.sDiktatzeichen.Replace("'", "''") & "*' or SB='" & m_filter.Spezial.sDiktatzeichen.Replace("'", "''") & "') and " & RARuntime.Instance.RASubString(vwjournal.RowFilter, 2)
            vwjournal = clsfkt.leseAktenangaben(vwjournal, viewAktenangaben, fibuds, False, False)
        End If

        If m_filter.AktenDetails.sAktenkennzeichen.Length > 0 Then
            '[Kennzeichen];[Kennzeichen];[Kennzeichen]
            Dim saKennzeichen() As String = m_filter.AktenDetails.sAktenkennzeichen.Split(";"c)
            Dim sSplit As String = String.Empty
            For TmpVal As Integer = 0 To saKennzeichen.GetUpperBound(0)
                If TmpVal > 0 Then sSplit &= " or "
                sSplit &= "Aktenkennzeichen='" & saKennzeichen(TmpVal).Replace("'", "''") & "'"
            Next
            ' Each Kennzeichen becomes an equality test, joined by or, and is placed in front of
            ' the existing filter in the same way as the Diktatzeichen test.
            vwjournal.RowFilter = "(((" & sSplit & ") and " & RARuntime.Instance.RASubString(vwjournal.RowFilter, 2)
        End If

        'Sortierung aufbereitete Daten (vormals im PrepareReport)
        m_SBDataZeile = SBSummieren(fibuds)
        vwjournal.Sort = m_filter.Spezial.sSortfeld

        RaiseEvent zeigeStatustext("Anzeigen")

        'Summen zusammenrechnen
        Return summenbilden(vwjournal)
    End Function

End Class
