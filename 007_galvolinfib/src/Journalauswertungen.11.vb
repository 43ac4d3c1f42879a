' Builds a cash-book view for one financial account from the year's journal data, and forwards
' progress events from the helper object. zeigeKassenbuch loads the start year's accounts and
' journal into fibuds when the year changes. If the period does not start on 1 January,
' ermittele_übertrag first totals earlier bookings as a carry-over. kasse_filtern then filters the
' journal to the period, and summenbildenKasse turns it into rows with a running balance, a period
' total and a closing line. Both filtering steps set RowFilter on the same JournalTab.DefaultView,
' so the later call decides what the view shows.
Imports talrevik.business.windowsdatamanager
Imports Selvolio.ZV.Definitions
Imports selvolio.datasources
Imports galvolin.common.ramain
Imports talrevik.business.stammdaten

Partial Public Class Journalauswertungen

#Region "Declarations"

    ''' <summary>
    ''' Returns the address of the first part record (index 0) of the open item loaded for the given
    ''' invoice number.
    ''' </summary>
    Private Function getAdressnummer(ByVal sRechnungsnummer As String) As String
        Dim m_marrec As OPliste.OPFunktionen
        m_marrec = New OPliste.OPFunktionen
        'getRechnung laden
        getAdressnummer = m_marrec.Get_OPsatz(sRechnungsnummer).listOPBuchTeilSatz(0).Adresse
    End Function

    Dim umsätzeErgebnis As New List(Of ListUmsätze)
#End Region

    Public Function zeigeKassenbuch() As DataView
        Dim datum As Fibu.clsFilterItem(Of Date)
        Dim lDatumVon As Date
        Dim lDatumBis As Date
        Dim cuebertrageinnahme As Decimal = 0
        Dim cuebertragausgabe As Decimal = 0
        Dim sjahr As String

        datum = m_filter.dtDatum
        sjahr = datum.von.Year.ToString

        lDatumVon = datum.von
        lDatumBis = datum.bis

        ' Journal and account data are reloaded only when the start year differs from the cached
        ' m_smerkjahr. A period that crosses into the next year is still served from the start
        ' year's data.
        If m_smerkjahr <> sjahr Then
            m_smerkjahr = sjahr
            cFibu.kontenFillBinary(fibuds, sjahr)
            'getJournal
            cjour.afibuds = fibuds
            cjour.journalFillBinary(sjahr, True, False, True)
            fibuds = cjour.afibuds
        End If


        'bei Zeiträumen berücksichtigen
        If (lDatumVon.Month <> 1 Or lDatumVon.Day <> 1) Then
            ' Example: a period starting 15 March totals the bookings from 1 January to 14 March.
            ' The two accumulators start at zero here because ermittele_übertrag adds to them by
            ' reference.
            ermittele_übertrag(cuebertrageinnahme, cuebertragausgabe, datum.von)
        End If

        ' ermittele_übertrag has already run, so the RowFilter set by kasse_filtern replaces its
        ' filter on the shared default view.
        zeigeKassenbuch = summenbildenKasse(kasse_filtern(lDatumVon, lDatumBis), cuebertrageinnahme, cuebertragausgabe, lDatumVon, lDatumBis)
    End Function

    Private Function kasse_filtern(ByVal ldatumvon As Date, ByVal ldatumbis As Date) As DataView
        Dim dv As DataView

        dv = fibuds.JournalTab.DefaultView
        ' This changes the shared default view of JournalTab, not a copy, so every other user of
        ' that view sees the new filter.
        dv.RowFilter = baueFilterKasse(ldatumvon, ldatumbis)
        dv.Sort = "sortasc"
        kasse_filtern = dv
    End Function

    Private Function baueFilterKasse(ByVal ldatumvon As Date, ByVal ldatumbis As Date) As String
        baueFilterKasse = "(datum>='" & toStringDatum(ldatumvon) & "' and datum<='" & toStringDatum(ldatumbis) & "'"
        ' With no financial account selected, the filter is on date only.
        If m_filter.Spezial.sFinanzkonto.Length > 0 Then
            baueFilterKasse = baueFilterKasse & " and fiko='" & m_filter.Spezial.sFinanzkonto & "'"
        End If
        baueFilterKasse = baueFilterKasse & ") or sortasc>'W' or sortasc<'W'"
    End Function

    ''' <summary>
    ''' Builds the KasseTab rows in this order: an opening row, one row per journal entry with a
    ''' running balance, a "Summe Zeitraum" row and an "Endsaldo" row.
    ''' </summary>
    Private Function summenbildenKasse(ByVal Journalview As DataView, ByVal cuebertrageinnahme As Decimal, ByVal cuebertragausgabe As Decimal, ByVal ldatumvon As Date, ByVal ldatumbis As Date) As DataView
        Dim ds As New AnzeigeDataset
        Dim i As Integer
        Dim drSel As FibuDataset.JournalTabRow
        Dim rowKasse As AnzeigeDataset.KasseTabRow
        Dim dvKonto As DataView
        Dim cAnfang As Decimal
        Dim cgdbetrag As Decimal
        Dim cgdbezahlt As Decimal

        cgdbezahlt = 0
        cgdbetrag = 0
        Dim lakte As clsFunktionen.eAktenAngaben = clsFunktionen.eAktenAngaben.Keine
        If m_filter.Optionen.bMitAktenKurzBezeichnung = True Then
            lakte = clsFunktionen.eAktenAngaben.ActenMitKurzBez
        End If
        ' leseAktenangaben receives the journal view, with optional short file descriptions when
        ' bMitAktenKurzBezeichnung is set.
        clsfkt.leseAktenangaben(Journalview, lakte, fibuds)

        rowKasse = ds.KasseTab.NewKasseTabRow
        dvKonto = fibuds.KontoTab.DefaultView
        dvKonto.RowFilter = "ssachkonto='" & m_filter.Spezial.sFinanzkonto & "'"

        ' Reads the opening balance from the first account matching sFinanzkonto, so at least one
        ' matching account row must exist.
        cAnfang = CType(dvKonto(0).Row, FibuDataset.KontoTabRow).dAnfang
        rowKasse.sortasc = "A1"
        If ldatumvon.Day = 1 And ldatumvon.Month = 1 Then
            rowKasse.Buchungstext = "Jahresanfangsbestand"
        Else
            rowKasse.Buchungstext = "Übertrag"
            rowKasse.Ausgabe = toStringN2(cuebertragausgabe)
            rowKasse.Einnahme = toStringN2(cuebertrageinnahme)
            ' Example: dAnfang 1000, carry-over income 300 and expenses 100 give an opening
            ' balance of 1200.
            cAnfang = cAnfang + cuebertrageinnahme - cuebertragausgabe
        End If
        rowKasse.Saldo = toStringN2(cAnfang)
        ds.KasseTab.AddKasseTabRow(rowKasse)

        For i = 0 To Journalview.Count - 1
            drSel = DirectCast(Journalview(i).Row, FibuDataset.JournalTabRow)
            rowKasse = ds.KasseTab.NewKasseTabRow
            rowKasse.Aktennummer = drSel.Aktennummer
            rowKasse.Ausgabe = toStringN2(drSel.Ausgabebrutto)
            rowKasse.Beleg = drSel.Beleg
            rowKasse.Buchungstext = drSel.Buchtext
            rowKasse.Datum = toStringDatum(drSel.Datum)
            rowKasse.DZ = drSel.Diktatzeichen
            rowKasse.Einnahme = toStringN2(drSel.EinnahmeBrutto)
            rowKasse.MwSt = drSel.MwStSatz
            rowKasse.SaKo = drSel.Sako

            cgdbezahlt = cgdbezahlt + drSel.Ausgabebrutto
            cgdbetrag = cgdbetrag + drSel.EinnahmeBrutto
            ' Running balance: from 1200, a row with income 50 and expenses 20 leaves 1230.
            cAnfang = cAnfang + (drSel.EinnahmeBrutto - drSel.Ausgabebrutto)
            rowKasse.MwSt_Betrag = toStringN2(drSel.MwStBetrag)
            rowKasse.sortasc = "w" & i.ToString
            rowKasse.Saldo = toStringN2(cAnfang)

            ds.KasseTab.AddKasseTabRow(rowKasse)
            drSel = Nothing
        Next

        rowKasse = ds.KasseTab.NewKasseTabRow
        rowKasse.Buchungstext = "Summe Zeitraum"
        rowKasse.sortasc = "Z2"
        rowKasse.Einnahme = toStringN2(cgdbetrag)
        rowKasse.Ausgabe = toStringN2(cgdbezahlt)
        ds.KasseTab.AddKasseTabRow(rowKasse)

        rowKasse = ds.KasseTab.NewKasseTabRow
        rowKasse.Buchungstext = "Endsaldo (" & toStringDatum(ldatumbis) & ")"
        rowKasse.sortasc = "Z3"
        ' The closing line adds the carry-over to the period totals, while "Summe Zeitraum" shows
        ' the period totals alone.
        rowKasse.Einnahme = toStringN2(cgdbetrag + cuebertrageinnahme)
        rowKasse.Ausgabe = toStringN2(cgdbezahlt + cuebertragausgabe)
        rowKasse.Saldo = toStringN2(cAnfang)
        ds.KasseTab.AddKasseTabRow(rowKasse)
        Return ds.KasseTab.DefaultView
    End Function

    Private Sub ermittele_übertrag(ByRef cuebertrageinnahme As Decimal, ByRef cuebertragausgabe As Decimal, ByVal lDatumVon As Date)
        Dim i As Integer
        Dim dv As DataView
        Dim drSel As FibuDataset.JournalTabRow


        dv = fibuds.JournalTab.DefaultView
        ' Totals every booking from 1 January of the start year through the day before the start
        ' date, using the same account filter as the main view.
        dv.RowFilter = baueFilterKasse(DateSerial(lDatumVon.Year, 1, 1), DateAdd(DateInterval.Day, -1, lDatumVon))
        For i = 0 To dv.Count - 1
            drSel = DirectCast(dv(i).Row, FibuDataset.JournalTabRow)

            cuebertragausgabe = cuebertragausgabe + drSel.Ausgabebrutto
            cuebertrageinnahme = cuebertrageinnahme + drSel.EinnahmeBrutto

            drSel = Nothing
        Next
    End Sub

    Public Sub New()
        ' Both data objects work on the pool path of the current runtime workstation.
        cjour = New JournalDaten(RARuntime.Instance.RAPlatz.sPoolPath)
        clsfkt = New clsFunktionen
        cFibu = New KontenDaten(RARuntime.Instance.RAPlatz.sPoolPath)
    End Sub

    ''' <summary>
    ''' The three handlers pass clsfkt's progress events on unchanged to this class's own
    ''' subscribers.
    ''' </summary>
    Private Sub clsfkt_beendeProgress() Handles clsfkt.beendeProgress
        RaiseEvent beendeProgress()
    End Sub

    Private Sub clsfkt_starteProgress(progMin As Integer, progMax As Integer, progValue As Integer) Handles clsfkt.starteProgress
        RaiseEvent starteProgress(progMin, progMax, progValue)
    End Sub

    Private Sub clsfkt_ZeigeProgress(progValue As Integer) Handles clsfkt.ZeigeProgress
        RaiseEvent ZeigeProgress(progValue)
    End Sub

End Class
