' Builds an operating-result report (Betriebsergebnis) as a bindable list of net and gross
' revenue, cost and profit rows for the filtered period. The journal year in m_filter.dtDatum.von
' is reloaded into fibuds only when it differs from the last loaded year. Journal rows are
' narrowed to that year up to dtDatum.bis and kept in two lists gated by the filter's bErloes and
' bAufwand flags. Per-account detail rows are added under the revenue and cost totals. Revenue
' accounts also get a breakdown per SB, whose keys are replaced by Sachbearbeiter descriptions.
Imports System.ComponentModel
Imports galvolin.sys
Imports galvolin.fib.Rechnungen
Imports Stammdaten = galvolin.stm
Imports Kassenbuch = galvolin.fib
Imports galvolin.fib.FibuDataset
Imports galvolin.stm.Sachbearbeiter

Partial Public Class Journalauswertungen


    ''' <summary>
    ''' Rows are added in a fixed order: Netto-Erlöse, Netto-Kosten, Netto-Gewinn, an empty
    ''' separator, Brutto-Erlöse, Brutto-Kosten, Brutto-Gewinn.
    ''' </summary>
    Public Function zeigeBetriebsergebnis() As BindingList(Of ListBetriebsergebnis)
        Dim lst As New BindingList(Of ListBetriebsergebnis)

        ' The year is taken from the start date only, so both the reload check and the row filters
        ' use the year of dtDatum.von.
        Dim sJahr = m_filter.dtDatum.von.Year.ToString


        Dim filter = m_filter.cBetriebsergebnis


        ' Account list for numbers 1 to 9999, used only to look up the display name (sBezeichnung)
        ' for each account number in the filter lists.
        Dim lstKonten As List(Of KontenZeile) = cFibu.holesachkonten(cjour.afibuds, "", True, False, 1, 9999, False, False)

        ' m_smerkjahr caches the last loaded year, so repeated calls for the same year reuse the
        ' journal already in fibuds instead of reloading it.
        If m_smerkjahr <> sJahr Then
            m_smerkjahr = sJahr

            ' Lets the UI process pending messages before the binary loads run.
            Application.DoEvents()

            cFibu.kontenFillBinary(fibuds, sJahr)
            ' journalFillBinary works on cjour.afibuds, so the freshly filled dataset is handed
            ' over first and then read back into fibuds.
            cjour.afibuds = fibuds
            cjour.journalFillBinary(sJahr, True, False, True, clsFunktionen.eJournalGruppensummen.Keine, "")
            fibuds = cjour.afibuds

        End If

        ' Both journal lists use identical date conditions; they differ only in the filter flag.
        ' When bErloes is False this list is empty and every sum over it is 0.
        Dim nettoJourErlöse = (From row In fibuds.JournalTab.ToList Where filter.bErloes AndAlso
                               row.Datum.Year = m_filter.dtDatum.von.Year AndAlso
                               row.Datum <= m_filter.dtDatum.bis Select Sako = row.Sako, EinnahmeBrutto = row.EinnahmeBrutto, Ausgabebrutto = row.Ausgabebrutto, Einnahmenetto = row.Einnahmenetto, Ausgabenetto = row.Ausgabenetto, Aktenkennzeichen = row.Aktenkennzeichen, SB = row.SB).ToList

        ' Same rows as the revenue list when both flags are set, empty when bAufwand is False.
        ' Each "...Monat..." total and each cMonat or Monat value below is summed from this list.
        Dim nettoJourAufwände = (From row In fibuds.JournalTab.ToList Where filter.bAufwand AndAlso
                               row.Datum.Year = m_filter.dtDatum.von.Year AndAlso
                               row.Datum <= m_filter.dtDatum.bis Select Sako = row.Sako, EinnahmeBrutto = row.EinnahmeBrutto, Ausgabebrutto = row.Ausgabebrutto, Einnahmenetto = row.Einnahmenetto, Ausgabenetto = row.Ausgabenetto, Aktenkennzeichen = row.Aktenkennzeichen, SB = row.SB).ToList


        ' Only rows with an empty Aktenkennzeichen enter the totals. Brutto costs are
        ' Ausgabebrutto of rows without an EinnahmeBrutto amount.
        Dim bruttoMonatAuf = (From row In nettoJourErlöse Where
                               row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto = 0 Select row.Ausgabebrutto).Sum
        Dim nettoMonatAuf = (From row In nettoJourErlöse Where row.Einnahmenetto <> 0 AndAlso
             row.Aktenkennzeichen = "" AndAlso row.Einnahmenetto <> 0 AndAlso row.EinnahmeBrutto <> 0 AndAlso row.Ausgabebrutto = 0 Select row.Ausgabenetto).Sum
        Dim bruttoMonatErl = (From row In nettoJourErlöse Where row.Einnahmenetto <> 0 AndAlso
                              row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto <> 0 Select row.EinnahmeBrutto).Sum
        ' AndAlso binds tighter than OrElse, so this reads (Einnahmenetto <> 0 AndAlso
        ' Aktenkennzeichen = "" AndAlso EinnahmeBrutto <> 0) OrElse Ausgabebrutto = 0. For
        ' example, a row with Einnahmenetto 50, Aktenkennzeichen "X" and Ausgabebrutto 0 still
        ' adds 50. The same grouping applies to nettoJahrErl.
        Dim nettoMonatErl = (From row In nettoJourErlöse Where row.Einnahmenetto <> 0 AndAlso
             row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto <> 0 OrElse row.Ausgabebrutto = 0 Select row.Einnahmenetto).Sum

        Dim bruttoJahrAuf = (From row In nettoJourAufwände Where
                              row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto = 0 Select row.Ausgabebrutto).Sum
        Dim nettoJahrAuf = (From row In nettoJourAufwände Where row.Einnahmenetto <> 0 AndAlso
             row.Aktenkennzeichen = "" AndAlso row.Einnahmenetto <> 0 AndAlso row.EinnahmeBrutto <> 0 AndAlso row.Ausgabebrutto = 0 Select row.Ausgabenetto).Sum
        Dim bruttoJahrErl = (From row In nettoJourAufwände Where row.Einnahmenetto <> 0 AndAlso
                             row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto <> 0 Select row.EinnahmeBrutto).Sum
        Dim nettoJahrErl = (From row In nettoJourAufwände Where row.Einnahmenetto <> 0 AndAlso
             row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto <> 0 OrElse row.Ausgabebrutto = 0 Select row.Einnahmenetto).Sum

        ' The second argument is summed from nettoJourAufwände and the third from nettoJourErlöse,
        ' matching the lists used for each account's cMonat and cJahr below.
        Dim nettoRow = New ListBetriebsergebnis("Netto-Erlöse", nettoJahrErl, nettoMonatErl)
        lst.Add(nettoRow)


        ' Sachbearbeiter collection used to translate SB keys into "Beschreibung
        ' (AktenSachbearbeiter)" labels.
        Dim sachbearbeiter = New colSachbearbeiter


        For Each kontonummer In filter.lstErloes
            Dim lst1 = lstKonten.Where(Function(x) x.sKontonummer = kontonummer).Select(Function(x) x.sBezeichnung).FirstOrDefault

            ' An account missing from lstKonten gets Nothing as its name, so the label is just the
            ' number followed by two spaces. cMonat and cJahr sum Einnahmenetto of that account's
            ' rows without Aktenkennzeichen; with no matching rows both are 0.
            Dim itmNetto = nettoRow.AddSaldo(New ListBetriebsergebnis With {.Was = kontonummer & "  " & lst1,
                                                                            .cMonat = (From row In nettoJourAufwände Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" Select row.Einnahmenetto).Sum,
                                                                            .cJahr = (From row In nettoJourErlöse Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" Select row.Einnahmenetto).Sum})

            If itmNetto IsNot Nothing Then

                ' SB breakdown only when AddSaldo returned an item. Rows are grouped by SB key,
                ' one group per distinct SB.
                Dim nettoSBMonat = (From row In nettoJourAufwände Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" Order By row.SB
                                    Group row By Key = row.SB Into Group Select value = Key, item = Group
                                    ).ToList

                Dim nettoSBJahr = (From row In nettoJourErlöse Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" Order By row.SB
                                    Group row By Key = row.SB Into Group Select value = Key, item = Group
                                    ).ToList

                For Each SB In nettoSBMonat
                    itmNetto.AddSB(New ListBetriebsergebnisSaldenSB With {.Was = SB.value, .Monat = SB.item.Sum(Function(x) x.Einnahmenetto).ToString("N2"), .Jahr = ""})
                Next

                ' Merges the year sums into the entries already created from the month groups by
                ' matching the raw SB key. SBs found only here get an entry with an empty Monat.
                ' lstSB?. covers the case where no month entry was added yet.
                For Each SB In nettoSBJahr
                    Dim itmSB = itmNetto.lstSB?.FirstOrDefault(Function(x) x.Was = SB.value)

                    If itmSB IsNot Nothing Then
                        itmSB.Jahr = SB.item.Select(Function(x) x.Einnahmenetto).Sum.ToString("N2")
                    Else
                        Dim newsb As New ListBetriebsergebnisSaldenSB With {.Was = SB.value, .Monat = ""}
                        newsb.Jahr = SB.item.Select(Function(x) x.Einnahmenetto).Sum.ToString("N2")
                        itmNetto.AddSB(newsb)
                    End If

                Next

                ' Runs after both merges, because the matching above needs the raw SB keys. Keys
                ' not found in sachbearbeiter become "<unbekannt>".
                For Each SB In itmNetto.lstSB
                    Dim sbseek As clsSachbearbeiter = (From x In sachbearbeiter Where x.AktenSachbearbeiter = SB.Was).FirstOrDefault
                    SB.Was = If(sbseek Is Nothing, "<unbekannt>", sbseek.Beschreibung & " (" & sbseek.AktenSachbearbeiter & ")")

                Next

            End If
        Next


        ' Cost details have no per-SB breakdown.
        Dim nettoRow1 = New ListBetriebsergebnis("Netto-Kosten", nettoJahrAuf, nettoMonatAuf)

        lst.Add(nettoRow1)

        For Each kontonummer In filter.lstAufwand
            Dim lst1 = lstKonten.Where(Function(x) x.sKontonummer = kontonummer).Select(Function(x) x.sBezeichnung).FirstOrDefault

            ' Unlike the revenue details, cost sums per account do not exclude rows with an
            ' Aktenkennzeichen.
            nettoRow1.AddSaldo(New ListBetriebsergebnis With {.Was = kontonummer & "  " & lst1,
                                                                            .cMonat = (From row In nettoJourAufwände Where row.Sako = kontonummer Select row.Ausgabenetto).Sum,
                                                                            .cJahr = (From row In nettoJourErlöse Where row.Sako = kontonummer Select row.Ausgabenetto).Sum})

        Next

        ' Profit is the revenue total minus the cost total, taken separately for each column. For
        ' example, Erlöse 1000 and Kosten 400 give 600.
        lst.Add(New ListBetriebsergebnis("Netto-Gewinn", nettoJahrErl - nettoJahrAuf, nettoMonatErl - nettoMonatAuf))

        ' A default-constructed item serves as a blank separator between the net and gross blocks.
        lst.Add(New ListBetriebsergebnis)

        Dim bruttoRow = New ListBetriebsergebnis("Brutto-Erlöse", bruttoJahrErl, bruttoMonatErl)

        lst.Add(bruttoRow)


        For Each kontonummer In filter.lstErloes
            Dim lst1 = lstKonten.Where(Function(x) x.sKontonummer = kontonummer).Select(Function(x) x.sBezeichnung).FirstOrDefault

            ' Same structure as the net revenue block, but summing EinnahmeBrutto of rows with a
            ' non-zero gross revenue.
            Dim itmBrutto = bruttoRow.AddSaldo(New ListBetriebsergebnis With {.Was = kontonummer & "  " & lst1,
                                                                            .cMonat = (From row In nettoJourAufwände Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto <> 0 Select row.EinnahmeBrutto).Sum,
                                                                            .cJahr = (From row In nettoJourErlöse Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto <> 0 Select row.EinnahmeBrutto).Sum})

            If itmBrutto IsNot Nothing Then

                Dim bruttoSBMonat = (From row In nettoJourAufwände Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" AndAlso row.EinnahmeBrutto <> 0 Order By row.SB
                                    Group row By Key = row.SB Into Group Select value = Key, item = Group
                                    ).ToList

                ' Unlike the month grouping, this does not require EinnahmeBrutto <> 0. Rows with
                ' zero gross add nothing to the sum but can produce an SB entry showing 0,00 in
                ' the year column.
                Dim bruttoSBJahr = (From row In nettoJourErlöse Where row.Sako = kontonummer AndAlso row.Aktenkennzeichen = "" Order By row.SB
                                    Group row By Key = row.SB Into Group Select value = Key, item = Group
                                    ).ToList

                For Each SB In bruttoSBMonat
                    itmBrutto.AddSB(New ListBetriebsergebnisSaldenSB With {.Was = SB.value, .Monat = SB.item.Sum(Function(x) x.EinnahmeBrutto).ToString("N2"), .Jahr = ""})
                Next

                For Each SB In bruttoSBJahr
                    Dim itmSB = itmBrutto.lstSB?.FirstOrDefault(Function(x) x.Was = SB.value)

                    If itmSB IsNot Nothing Then
                        itmSB.Jahr = SB.item.Select(Function(x) x.EinnahmeBrutto).Sum.ToString("N2")
                    Else
                        Dim newsb As New ListBetriebsergebnisSaldenSB With {.Was = SB.value, .Monat = ""}
                        newsb.Jahr = SB.item.Select(Function(x) x.EinnahmeBrutto).Sum.ToString("N2")
                        itmBrutto.AddSB(newsb)
                    End If

                Next

                For Each SB In itmBrutto.lstSB
                    Dim sbseek As clsSachbearbeiter = (From x In sachbearbeiter Where x.AktenSachbearbeiter = SB.Was).FirstOrDefault
                    SB.Was = If(sbseek Is Nothing, "<unbekannt>", sbseek.Beschreibung & " (" & sbseek.AktenSachbearbeiter & ")")

                Next

            End If

        Next


        ' Gross cost details sum Ausgabebrutto per account, again without the Aktenkennzeichen
        ' condition used for the total.
        Dim bruttoRow1 = New ListBetriebsergebnis("Brutto-Kosten", bruttoJahrAuf, bruttoMonatAuf)

        lst.Add(bruttoRow1)

        For Each kontonummer In filter.lstAufwand
            Dim lst1 = lstKonten.Where(Function(x) x.sKontonummer = kontonummer).Select(Function(x) x.sBezeichnung).FirstOrDefault

            bruttoRow1.AddSaldo(New ListBetriebsergebnis With {.Was = kontonummer & "  " & lst1,
                                                                            .cMonat = (From row In nettoJourAufwände Where row.Sako = kontonummer Select row.Ausgabebrutto).Sum,
                                                                            .cJahr = (From row In nettoJourErlöse Where row.Sako = kontonummer Select row.Ausgabebrutto).Sum})

        Next

        ' The gross profit is computed from the same four totals as the Brutto-Erlöse and
        ' Brutto-Kosten rows.
        lst.Add(New ListBetriebsergebnis("Brutto-Gewinn", bruttoJahrErl - bruttoJahrAuf, bruttoMonatErl - bruttoMonatAuf))


        Return lst

    End Function

End Class
