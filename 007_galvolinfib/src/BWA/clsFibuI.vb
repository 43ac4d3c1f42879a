' Reads binary journal data for a year and the two years before it, for the main pool and any
' extra pools, into one FibuDataset. Views, month lists, years, accounts and journal rows are then
' served from that dataset. Fill must run before View or getJournalData, because both use
' _Journal, the default view of the journal table; getMonth calls Fill itself when nothing is
' loaded yet. View narrows that shared view with a RowFilter on the pool path, and getJournalData
' reads the same filter back to pick rows. Filter.dtDatum.bis decides which years Fill reads, and
' Filter.Spezial.iFlag decides whether earlier years are added.
Imports galvolin.fib.Fibu

Namespace BWA
Friend Class clsFibuI
    Implements IData

    ''' <summary>
    ''' Default view of the loaded journal table; Nothing until Fill succeeds. Its RowFilter is the
    ''' pool selection shared by View and getJournalData.
    ''' </summary>
    Private _Journal As DataView

    ''' <summary>
    ''' Aktuell eingestelltes View-Object
    ''' </summary>
    Private WithEvents _View As clsView


    Private RAPlatz As common.ramain.RAclsPlatz =
        common.ramain.RARuntime.Instance.RAPlatz
    Public Event Progress(ByVal iPercent As Integer, ByVal sStatusText As String) Implements IData.Progress
    Public Event ShowMessage(ByVal sText As String, ByVal eButton As System.Windows.Forms.MessageBoxButtons, ByVal eIcon As System.Windows.Forms.MessageBoxIcon, ByRef res As System.Windows.Forms.DialogResult) Implements IData.ShowMessage
    Property Filter() As Fibu.clsFilter Implements IData.Filter
    Property Pools As List(Of String) Implements IData.Pools
    Property DataCheckErrMsg As Boolean Implements Global.galvolin.fib.BWA.IData.DataCheckErrMsg
    Public Sub Fill() Implements IData.Fill
        Try


            Dim afibuds As New FibuDataset()

            Dim cjournal As New JournalDaten(RAPlatz.sPoolPath)
            cjournal.DataCheckErrMsg = Me.DataCheckErrMsg

            cjournal.afibuds = afibuds

            RaiseEvent Progress(0, "Journal " & Me.Filter.dtDatum.bis.Year.ToString & " wird gelesen ...")
            ' Only this first main-pool read passes True as the second argument. Earlier years are
            ' read only when this read returns True and iFlag is 0, so for a bis year Y the years
            ' Y, Y-1 and Y-2 are read.
            If cjournal.journalFillBinary(Filter.dtDatum.bis.Year.ToString, True, True, True, clsFunktionen.eJournalGruppensummen.Keine, "") = True AndAlso Me.Filter.Spezial.iFlag = 0 Then
                RaiseEvent Progress(33, "Journal " & (Me.Filter.dtDatum.bis.Year - 1).ToString & " wird gelesen ...")
                cjournal.journalFillBinary((Filter.dtDatum.bis.Year - 1).ToString, False, True, True, clsFunktionen.eJournalGruppensummen.Keine, "")
                RaiseEvent Progress(66, "Journal " & (Me.Filter.dtDatum.bis.Year - 2).ToString & " wird gelesen ...")
                cjournal.journalFillBinary((Filter.dtDatum.bis.Year - 2).ToString, False, True, True, clsFunktionen.eJournalGruppensummen.Keine, "")
            End If
            If _Pools IsNot Nothing AndAlso _Pools.Count > 0 Then
                For Each sPool As String In _Pools
                    ' A bare pool name is placed under the data path, and sPoolname is the text
                    ' after the last backslash. For example, Pool1 becomes sDatPath\Pool1 and is
                    ' read under the name Pool1.
                    If sPool.Contains("\") = False Then
                        sPool = System.IO.Path.Combine(RAPlatz.sDatPath, sPool)
                    End If
                    Dim sPoolname As String = sPool.Substring(sPool.LastIndexOf("\") + 1)

                    RaiseEvent Progress(0, "Journal " & sPoolname & " " & Me.Filter.dtDatum.bis.Year.ToString & " wird gelesen ...")
                    If cjournal.journalFillBinary(Filter.dtDatum.bis.Year.ToString, False, True, True, clsFunktionen.eJournalGruppensummen.Keine, sPoolname) Then
                        '...vorheriges Jahr
                        RaiseEvent Progress(33, "Journal " & sPoolname & " " & (Me.Filter.dtDatum.bis.Year - 1).ToString & " wird gelesen ...")
                        cjournal.journalFillBinary((Filter.dtDatum.bis.Year - 1).ToString, False, True, True, clsFunktionen.eJournalGruppensummen.Keine, sPoolname)
                        '...2 Jahre zuvor
                        RaiseEvent Progress(66, "Journal " & sPoolname & " " & (Me.Filter.dtDatum.bis.Year - 2).ToString & " wird gelesen ...")
                        cjournal.journalFillBinary((Filter.dtDatum.bis.Year - 2).ToString, False, True, True, clsFunktionen.eJournalGruppensummen.Keine, sPoolname)
                    End If
                Next
            End If

            RaiseEvent Progress(100, "Daten erfolgreich gelesen")


            ' The dataset is taken back from the reader and its error flag copied here, so a check
            ' message raised while reading is reflected in DataCheckErrMsg.
            afibuds = cjournal.afibuds

            _Journal = afibuds.JournalTab.DefaultView
            Me.DataCheckErrMsg = cjournal.DataCheckErrMsg

        Catch ex As Exception
            ' Errors are shown directly in a message box rather than through ShowMessage, and
            ' _Journal keeps whatever it held before.
            MessageBox.Show(ex.Message, "Journaldaten einlesen", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Function getMonth(ByVal iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getMonth

        If _Journal Is Nothing Then
            'Daten sind noch nicht gefüllt
            If Me.Filter Is Nothing Then
                Me.Filter = New galvolin.fib.Fibu.clsFilter()
                'Datum setzen
            End If
            Me.Filter.dtDatum.von = New Date(iYear, 1, 1)
            Me.Filter.dtDatum.bis = New Date(iYear, 12, 31)
            ' iFlag 1 makes Fill read only the given year. It is reset to 0 afterwards, while the
            ' full-year date range written here stays in the filter.
            Me.Filter.Spezial.iFlag = 1
            Me.Fill()
            Me.Filter.Spezial.iFlag = 0
        End If

        Dim aReturn As New System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))()

        Dim aMonthsOfYear As New List(Of Integer)()
        Dim iFrom As Integer = 1
        Dim iTo As Integer = 12

        ' For the current year, the list ends at the highest month found in any row of the whole
        ' journal table, ignoring the RowFilter. With rows only in January and May it lists
        ' January to May, gaps included. Month names come from the current culture.
        If iYear = Today.Year Then
            Dim _t As List(Of Integer) = CType(_Journal.Table, FibuDataset.JournalTabDataTable).Select(Function(x) x.Datum.Month).Distinct().ToList()
            _t.Sort()
            iTo = _t(_t.Count - 1)
        End If

        For iMonth As Integer = iFrom To iTo
            aMonthsOfYear.Add(iMonth)
        Next

        For Each iMonth As Integer In aMonthsOfYear
            aReturn.Add(New System.Collections.Generic.KeyValuePair(Of Integer, String)(iMonth, New Date(iYear, iMonth, 1).ToString("MMMM")))
        Next

        Return aReturn
    End Function


    Default Public ReadOnly Property View(ByVal eType As eViewType, ByVal sPool As String) As clsView Implements IData.View
        Get
            ' The pool argument may be a full path or a bare name. Stripping sDatPath and a
            ' leading backslash turns sDatPath\Pool1 into Pool1, which gives the filter
            ' Poolpath='Pool1'; [all] clears the filter instead.
            sPool = sPool.Replace(RAPlatz.sDatPath, String.Empty)
            If sPool.StartsWith("\") Then
                sPool = sPool.Substring(1)
            End If
            _Journal.RowFilter = If(sPool.Equals("[all]"), "", "Poolpath='" & sPool & "'")
            ' A new view is built on every call. An eType of 0 keeps the previous view's type, and
            ' the previous LastRowValues are carried over into the new view.
            If _View IsNot Nothing Then
                If eType = 0 Then
                    eType = _View.Type
                End If


                _View = New clsView(eType, Me, _View.LastRowValues, AddressOf ShowMessageHandler)
            Else
                _View = New clsView(eType, Me, Nothing, AddressOf ShowMessageHandler)
            End If
            Return _View
        End Get


    End Property

    Private Sub ShowMessageHandler(sText As String, eButton As MessageBoxButtons, eIcon As MessageBoxIcon, ByRef res As System.Windows.Forms.DialogResult)
        RaiseEvent ShowMessage(sText, eButton, eIcon, res)
    End Sub

    Public Function getYears() As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getYears
        Dim aReturn As New ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))

        Dim jdaten As New JournalDaten

        Try
            Dim slYears As New SortedList(Of String, Integer)
            ' Year names are keyed as strings in a SortedList, so the order is textual, which
            ' matches numeric order for years of equal length. A non-numeric or duplicate name
            ' throws, the message box is shown and the list comes back empty.
            Dim children() As String = jdaten.listBuchungsjahre(RAPlatz.sPoolPath, 0)
            For Each file As String In children
                slYears.Add(file, CInt(file))
            Next

            For Each kvp As KeyValuePair(Of String, Integer) In slYears
                aReturn.Add(New KeyValuePair(Of Integer, String)(kvp.Value, kvp.Key))
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Journaljahrgänge ermitteln", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return aReturn
    End Function
    Public Function getKonten(ByVal iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getKonten
        Dim aReturn As New System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))
        Dim kdaten As New KontenDaten

        ' Accounts are fetched for the range 1 to 9999. Each entry's key is the account number as
        ' an integer, and its text is the number followed by the name.
        For Each kzeile As KontenZeile In kdaten.holesachkonten(iYear.ToString, 1, 9999)
            aReturn.Add(New KeyValuePair(Of Integer, String)(CInt(kzeile.sKontonummer), kzeile.sKontonummer & " " & kzeile.sBezeichnung))

        Next
        Return aReturn
    End Function

    Public ReadOnly Property CurrentView() As clsView Implements IData.CurrentView
        Get
            Return _View
        End Get
    End Property

    Public Function getJournalData() As FibuDataset.JournalTabRow() Implements IData.getJournalData
        Dim aReturn() As FibuDataset.JournalTabRow

        ' The pool name is recovered from the filter string that View set. It is then matched
        ' case-insensitively over the whole typed table rather than through the view.
        If _Journal.RowFilter.Length > 0 Then
            Dim sPool As String = _Journal.RowFilter.Replace("Poolpath=", "").Replace("'", "")

            aReturn = CType(_Journal.Table, FibuDataset.JournalTabDataTable).Where(Function(x) x.Poolpath.ToLower = sPool.ToLower).ToArray
        Else
            aReturn = CType(_Journal.Table, FibuDataset.JournalTabDataTable).ToArray
        End If

        Return aReturn
    End Function
End Class
End Namespace
