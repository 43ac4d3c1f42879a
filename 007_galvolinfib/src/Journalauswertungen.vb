' Builds a journal evaluation for one case file. It loads that file's journal postings, year by
' year, into a shared FibuDataset and appends five summary rows. It then filters the JournalTab
' view to the file's postings plus those summary rows and fills them with expense and income
' totals and a posting count. SetFilter must be called first, because every step reads the filter
' for the file number and output options. The summary rows must exist before summenbilden runs,
' since it writes into the last five rows of the view.
Imports talrevik.business.fib.Rechnungen
Imports talrevik.business.stammdaten
Imports talrevik.central.routines
Imports System.Data.OleDb
Imports talrevik.business.zwangsvollstreckung
Imports galvolin.common.ramain

Partial Public Class Journalauswertungen
    ''' <summary>
    ''' Holds the file number and the output options. Every evaluation method reads it, so it must
    ''' be set before any of them is called.
    ''' </summary>
    Private m_filter As Fibu.clsFilter
    Private cjour As JournalDaten
    Private cFibu As KontenDaten
    Private WithEvents clsfkt As clsFunktionen
    ''' <summary>
    ''' Shared dataset. It is handed to cjour for loading and replaced by whatever cjour hands back.
    ''' </summary>
    Private fibuds As FibuDataset
    Private m_SBDataZeile As List(Of sbzeile)
    Private m_AuszugDataZeile As List(Of ListAuszugSalden)
    Private m_smerkjahr As String

    Public Event zeigeStatustext As zeigeStatustextEventHandler
    Public Event starteProgress As starteProgressEventHandler
    Public Event ZeigeProgress As ZeigeProgressEventHandler
    Public Event beendeProgress As beendeProgressEventHandler

    Public Property aFibuds() As FibuDataset
        Get
            Return fibuds
        End Get
        Set(ByVal value As FibuDataset)
            fibuds = value
        End Set
    End Property

    Public WriteOnly Property SetFilter() As Fibu.clsFilter
        Set(ByVal value As Fibu.clsFilter)
            m_filter = value
        End Set
    End Property

    Public ReadOnly Property SBDatasource() As List(Of sbzeile)
        Get
            Return Me.m_SBDataZeile
        End Get
    End Property

    Public ReadOnly Property getUmsätzeErgebnis() As List(Of ListUmsätze)
        Get
            Return Me.umsätzeErgebnis
        End Get
    End Property

    Public ReadOnly Property AuszugDatasource() As List(Of ListAuszugSalden)
        Get
            Return Me.m_AuszugDataZeile
        End Get
    End Property

    Private Sub bildesummenblock()
        ' The sortAsc values Z1 to Z5 and the sortDesc values A5 to A1 keep these five rows in the
        ' same order in either sort direction: blank, Brutto, USt, Netto, count.
        Dim NeueRow As FibuDataset.JournalTabRow = fibuds.JournalTab.NewJournalTabRow()
        NeueRow.Buchtext = String.Empty : NeueRow.sortAsc = "Z1" : NeueRow.sortDesc = "A5"
        fibuds.JournalTab.AddJournalTabRow(NeueRow)
        'Brutto
        NeueRow = fibuds.JournalTab.NewJournalTabRow()
        NeueRow.Buchtext = "Brutto" : NeueRow.sortAsc = "Z2" : NeueRow.sortDesc = "A4"
        fibuds.JournalTab.AddJournalTabRow(NeueRow)
        'USt
        NeueRow = fibuds.JournalTab.NewJournalTabRow()
        NeueRow.Buchtext = "USt" : NeueRow.sortAsc = "Z3" : NeueRow.sortDesc = "A3"
        fibuds.JournalTab.AddJournalTabRow(NeueRow)
        'Netto
        NeueRow = fibuds.JournalTab.NewJournalTabRow()
        NeueRow.Buchtext = "Netto" : NeueRow.sortAsc = "Z4" : NeueRow.sortDesc = "A2"
        fibuds.JournalTab.AddJournalTabRow(NeueRow)
        'Anzahl
        NeueRow = fibuds.JournalTab.NewJournalTabRow()
        NeueRow.Buchtext = "Anzahl Buchungen:" : NeueRow.sortAsc = "Z5" : NeueRow.sortDesc = "A1"
        fibuds.JournalTab.AddJournalTabRow(NeueRow)
    End Sub

    Private Function summenbilden(ByVal jourview As DataView) As DataView
        Dim BruttoSumAusgabe, USTSumAusgabe, NettoSumAusgabe, BruttoSumEinnahme, USTSumEinnahme, NettoSumEinnahme As Decimal
        Dim i As Integer

        ' The bound Count - 6 stops before the five summary rows. For example, a view of 12 rows
        ' runs i from 0 to 6, covering the seven postings.
        For i = 0 To jourview.Count - 6
            Dim row As FibuDataset.JournalTabRow = CType(jourview.Item(i).Row, FibuDataset.JournalTabRow)
            Try
                ' A row with a nonzero expense gross counts as an expense and every other row as
                ' income. Its VAT is added to whichever side was chosen.
                If row.Ausgabebrutto <> 0 Then
                    BruttoSumAusgabe = BruttoSumAusgabe + row.Ausgabebrutto
                    NettoSumAusgabe = NettoSumAusgabe + row.Ausgabenetto
                    USTSumAusgabe = USTSumAusgabe + row.MwStBetrag
                Else
                    BruttoSumEinnahme = BruttoSumEinnahme + row.EinnahmeBrutto
                    NettoSumEinnahme = NettoSumEinnahme + row.Einnahmenetto
                    USTSumEinnahme = USTSumEinnahme + row.MwStBetrag
                End If
            Catch ex As Exception
            End Try
            row = Nothing
        Next

        Dim bruttoausweis As Boolean
        bruttoausweis = m_filter.Optionen.bBruttoAusweis

        If m_filter.Optionen.bOhneSummen = False Then
            ' Rows Count - 4, Count - 3 and Count - 2 are the Brutto, USt and Netto rows. With
            ' bBruttoAusweis the totals go into the brutto columns, otherwise into the netto
            ' columns.
            Dim Row5 As FibuDataset.JournalTabRow = CType(jourview.Item(jourview.Count - 4).Row, FibuDataset.JournalTabRow)
            If m_filter.Optionen.bBruttoAusweis Then
                Row5.Ausgabebrutto = BruttoSumAusgabe
                Row5.EinnahmeBrutto = BruttoSumEinnahme
            Else
                Row5.Ausgabenetto = BruttoSumAusgabe
                Row5.Einnahmenetto = BruttoSumEinnahme
            End If
            Row5 = Nothing
            Row5 = CType(jourview.Item(jourview.Count - 3).Row, FibuDataset.JournalTabRow)
            If m_filter.Optionen.bBruttoAusweis Then
                Row5.Ausgabebrutto = USTSumAusgabe
                Row5.EinnahmeBrutto = USTSumEinnahme
            Else
                Row5.Ausgabenetto = USTSumAusgabe
                Row5.Einnahmenetto = USTSumEinnahme
            End If
            Row5 = Nothing
            Row5 = CType(jourview.Item(jourview.Count - 2).Row, FibuDataset.JournalTabRow)
            If m_filter.Optionen.bBruttoAusweis Then
                Row5.Ausgabebrutto = NettoSumAusgabe
                Row5.EinnahmeBrutto = NettoSumEinnahme
            Else
                Row5.Ausgabenetto = NettoSumAusgabe
                Row5.Einnahmenetto = NettoSumEinnahme
            End If
            Row5 = Nothing
            ' Column 4 of the last row receives the count text. Count - 5 leaves out the summary
            ' rows, so 12 rows give "Anzahl Buchungen: 7".
            jourview.Item(jourview.Count - 1).Row.Item(4) = "Anzahl Buchungen: " & (jourview.Count - 5).ToString
        End If
        Application.DoEvents()
        ' This replaces whatever RowFilter the view had before with this expression.
        If m_filter.Optionen.bNurSummen Then jourview.RowFilter = "sortasc<>'W'"
        Return jourview
    End Function

    Public Function zeigeAktenkontoJournalBuchungen() As DataView
        Dim Aktenjahr As Integer
        Dim sAktennr As String = m_filter.sAktenNr.von
        Dim suchfirst As Boolean = True
        Dim liste() As String
        Dim Aktennr As Integer = 0
        Dim Nebenakte As Byte = 0

        ' Aktenjahr is used below as the start year for both the year list and the loop, so this
        ' split is expected to fill it.
        clsfkt.trenneAkte(sAktennr, Aktennr, Aktenjahr, Nebenakte, False, True)
        liste = cjour.listBuchungsjahre(RARuntime.Instance.RAPlatz.sPoolPath, Aktenjahr)

        ' Loads every year from the file's year through the current year that the pool lists.
        ' suchfirst is True only for the first year actually loaded.
        For j As Integer = Aktenjahr To Date.Today.Year
            If liste.Contains(j.ToString) Then
                Application.DoEvents()
                ' Each load works on the dataset the previous load returned.
                cjour.afibuds = fibuds
                cjour.journalFillBinary(j.ToString, suchfirst, False, True, clsFunktionen.eJournalGruppensummen.Keine, "")
                suchfirst = False
                fibuds = cjour.afibuds
            End If
        Next
        ' The summary rows are added after all years are loaded, so the view can sort them after
        ' the postings.
        bildesummenblock()
        Return aktenkontoJournal_filtern()
    End Function

    Private Function aktenkontoJournal_filtern() As DataView
        Dim dview As DataView

        Dim auszugsangaben As clsFunktionen.eAktenAngaben
        dview = fibuds.JournalTab.DefaultView

        ' In string comparison 'Z1' to 'Z5' are greater than 'W', so the summary rows pass this
        ' filter together with the file's postings.
        dview.RowFilter = "Aktennummer='" & m_filter.sAktenNr.von & "' or sortasc>'W'"

        If m_filter.Optionen.bMitAktenKurzBezeichnung Then
            auszugsangaben = clsFunktionen.eAktenAngaben.Aktenkurzbezeichnung
        End If

        dview = clsfkt.leseAktenangaben(dview, auszugsangaben, fibuds, False, False)
        ' This is JournalTab's shared DefaultView, so the filter and sort stay in place for anyone
        ' reading that view later.
        dview.Sort = "sortasc"
        m_SBDataZeile = SBSummieren(fibuds)
        Return summenbilden(dview)
    End Function

    Private Function holeReferatName(ByVal Referat As String) As String
        Dim dview As DataView
        dview = fibuds.KontoTab.DefaultView
        ' For example, Referat "12" looks up account '8012'. At least one account must match,
        ' otherwise Item(0) throws.
        dview.RowFilter = "sSachkonto='80" & Referat & "'"
        holeReferatName = CType(dview.Item(0).Row, FibuDataset.KontoTabRow).sBezeichnung
        ' Clears the filter on the shared KontoTab view. The result is the account description
        ' with a leading space.
        dview.RowFilter = String.Empty
        holeReferatName = " " & holeReferatName
    End Function

End Class 'Journalausw
