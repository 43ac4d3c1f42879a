' Holds a list of cost entries that can be bound to the UI, and hands loading, saving, locking and
' lookups to one storage backend picked in the constructor from the global data-source setting;
' that backend's Status and Progress events are raised again here. The report methods each build a
' new BindingList of report rows from the current entries, and the amount totals they compute
' leave out dtKopie entries. Two nested comparers sort the inner list in place: one orders by case
' handler, file and date, the other by a named column. m_iSorted records the last numeric sort so
' SachbearbeiterAbrechnung can skip re-sorting; Fill resets it. Convert moves every record from
' the file backend to the cloud backend, first current records and then archived ones.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Forms
Imports galvolin.common
Imports galvolin.fib.Kosten
Imports System.Xml.Serialization
Imports galvolin.fib.Definitions

Namespace Kosten
    ''' <summary>
    ''' When the list is written with XmlSerializer, the root element is named "Kosten".
    ''' </summary>
    <XmlRoot("Kosten")>
    Public Class clsKostenDaten
        Inherits BindingList(Of IKostenItem)
        Implements IKostenDaten

        ''' <summary>
        ''' Cache list handed to GetAktenInfo on every AktenDetailsOK call; it is created on first
        ''' use and kept for the lifetime of this instance.
        ''' </summary>
        Private m_lstAktenDetails As List(Of strucAktenDetails)
        ''' <summary>
        ''' Created on first use in AktenDetailsOK, with record locking switched off before the
        ''' first lookup.
        ''' </summary>
        Private m_AktenRoutinen As stm.clsAktenroutinen
        ''' <summary>
        ''' -1 means not sorted, which holds after construction and after every Fill. Sort(Integer)
        ''' stores its type here only when the list has entries.
        ''' </summary>
        Private m_iSorted As Integer = -1
        ''' <summary>
        ''' Picks the concrete entry class from Kostenart; any kind not listed falls back to the
        ''' plain clsKostenItem. All fields are set before Add, and the new entry is then read back
        ''' from the last index, which works because BindingList.Add appends.
        ''' </summary>
        Public Function NewItem(ByVal Akte As String, ByVal Datum As Date, ByVal SB As String, ByVal Text As String, ByVal Kostenart As eKostenArt, ByVal Betrag As Decimal) As IKostenItem
            Dim CKi As IKostenItem
            Select Case Kostenart
                Case eKostenArt.dtZeithonorar
                    CKi = New Zeithonorar(Me)
                Case eKostenArt.dtReise
                    CKi = New Reisekosten(Me)
                Case eKostenArt.dtKopie
                    CKi = New Kopien(Me)
                Case eKostenArt.dtHebegebuehr
                    CKi = New Hebegebuehr(Me)
                Case Else
                    CKi = New clsKostenItem(Me)
            End Select
            CKi.Akte = Akte
            CKi.Datum = Datum
            CKi.SB = SB
            CKi.Text = Text
            CKi.Type = Kostenart
            CKi.Betrag = Betrag
            Me.Add(CKi)
            ' State is assigned after Add, so it replaces the entry's whole state value instead of
            ' OR-ing a flag into it.
            Me(Me.Count - 1).State = eKostenState.keStateNew
            Return Me(Me.Count - 1)
        End Function
        ''' <summary>
        ''' BindingList.AddNew calls this; AllowNew is switched on in the constructor so bound grids
        ''' can create rows, and the backend creates the new object.
        ''' </summary>
        Protected Overrides Function AddNewCore() As Object Implements IKostenDaten.AddNewCore
            Return m_CDaten.AddNewCore
        End Function
        Public Event Progress(ByVal iPosition As Integer) Implements IKostenDaten.Progress
        Public Event Status(ByVal sStatus As String) Implements IKostenDaten.Status
        ''' <summary>
        ''' Declared WithEvents so that the Handles clauses at the end of the class can forward the
        ''' backend's Status and Progress events.
        ''' </summary>
        Private WithEvents m_CDaten As IKostenDaten

        ''' <summary>
        ''' Builds one report row per entry and passes this list to each row. The loop variable is
        ''' typed clsKostenItem, so each entry is cast to that class.
        ''' </summary>
        Public Function MainReport() As BindingList(Of clsMainReport)
            Dim l As New BindingList(Of clsMainReport)
            For Each k As clsKostenItem In Me
                Dim lk As New clsMainReport(Me, k)
                l.Add(lk)
            Next
            Return l
        End Function
        ''' <summary>
        ''' Builds one row per entry; unlike the other reports, the row is not given this list.
        ''' </summary>
        Public Function AktoKostenReport() As BindingList(Of clsAktoKostenReport)
            Dim l As New BindingList(Of clsAktoKostenReport)
            For Each k As clsKostenItem In Me
                Dim lk As New clsAktoKostenReport(k)
                l.Add(lk)
            Next
            Return l
        End Function
        ''' <summary>
        ''' Builds one postal-outbox row per entry, passing this list and the entry.
        ''' </summary>
        Public Function Postausgangsbuch() As BindingList(Of clsPostausgangsbuch)
            Dim l As New BindingList(Of clsPostausgangsbuch)
            For Each k As clsKostenItem In Me
                Dim lk As New clsPostausgangsbuch(Me, k)
                l.Add(lk)
            Next
            Return l
        End Function
        ''' <summary>
        ''' Builds one summary row per file number (Akte), in the order each Akte first appears.
        ''' Example: Akte A with a Zeithonorar of 100 and a Kopie of 5 gives one row with Betrag
        ''' 100, because copies are skipped.
        ''' </summary>
        Public Function Sammelabrechnung() As BindingList(Of clsSammelAbr)
            Dim l As New BindingList(Of clsSammelAbr)

            ' A VB Collection keyed by Akte groups the entries; its key lookup ignores case.
            Dim c As New Collection
            For Each k As clsKostenItem In Me
                If Not c.Contains(k.Akte) Then
                    c.Add(New clsSammelAbr(Me, k), k.Akte)
                    ' The seed row starts from the first entry of its Akte. Its totals are reset
                    ' so that this entry is counted once, by the adding step below, like every
                    ' other entry.
                    With DirectCast(c(k.Akte), clsSammelAbr)
                        .Betrag = 0
                        .MwStBetrag = 0
                        .BruttoBetrag = 0
                    End With
                End If
                With DirectCast(c(k.Akte), clsSammelAbr)
                    ' The summary row is marked dtAlle because it covers all kinds of cost.
                    .Type = eKostenArt.dtAlle
                    If k.Type <> eKostenArt.dtKopie Then
                        .Betrag += k.Betrag
                        .MwStBetrag += k.MwStBetrag
                        .BruttoBetrag += k.BruttoBetrag
                    End If
                End With
            Next

            For Each i As clsSammelAbr In c
                l.Add(i)
            Next
            Return l
        End Function
        ''' <summary>
        ''' Returns each entry as a detail row, and after each handler's block adds a subtotal row
        ''' (Datum = MinValue, billable flag set) summing Min, Betrag, BruttoBetrag and MwStBetrag
        ''' over the entries that are not dtKopie. Example: SB sequence A, A, B gives A1, A2,
        ''' subtotal A, B1, subtotal B. An empty list returns no rows.
        ''' </summary>
        Public Function SachbearbeiterAbrechnung() As BindingList(Of clsSBAbr)
            Dim l As New BindingList(Of clsSBAbr)
            Dim sLastSb As String = String.Empty
            Dim sbabr As New clsSBAbr(Me, Nothing)
            sbabr.Datum = Date.MinValue
            ' The billable flag is OR-ed in, so any other state bits stay as they are.
            DirectCast(sbabr, IKostenItem).State = DirectCast(sbabr, IKostenItem).State Or eKostenState.keStateBillable
            ' Grouping needs entries of the same SB next to each other; sort type 1 orders by
            ' handler first, and the sort is skipped when the list is already in that order.
            If m_iSorted <> 1 Then Me.Sort(1)
            For Each k As clsKostenItem In Me
                ' A block ends only when the SB changes and the previous SB was not empty, so
                ' leading entries with an empty SB are added to the first subtotal.
                If sLastSb <> k.SB And sLastSb.Length > 0 Then
                    l.Add(sbabr)
                    sbabr = New clsSBAbr(Me, Nothing)
                    sbabr.Datum = Date.MinValue
                    DirectCast(sbabr, IKostenItem).State = DirectCast(sbabr, IKostenItem).State Or eKostenState.keStateBillable
                End If
                Dim s As New clsSBAbr(Me, k)
                l.Add(s)

                If s.Type <> eKostenArt.dtKopie Then
                    With sbabr
                        .Min += s.Min
                        .Betrag += s.Betrag
                        .BruttoBetrag += s.BruttoBetrag
                        .MwStBetrag += s.MwStBetrag
                    End With
                End If
                sLastSb = k.SB
            Next
            ' Adds the subtotal of the last block; the Count check stops an empty subtotal row
            ' when there are no entries.
            If Me.Count > 0 Then l.Add(sbabr)
            Return l
        End Function
        ''' <summary>
        ''' Builds one statistics row per handler and then fills in each row's percentage shares.
        ''' The list is always re-sorted by type 1 here, whatever m_iSorted holds. Datum, RgNr and
        ''' Betrag are assigned to the row from each entry that is not a copy, and Summe and
        ''' Summe_Abgerechnet are read back from the row.
        ''' </summary>
        Public Function ZHStatistik() As BindingList(Of clsZHStatistik)
            Dim l As New BindingList(Of clsZHStatistik)
            Dim sLastSb As String = String.Empty
            Dim db As Decimal
            Dim da As Decimal

            Dim zh As clsZHStatistik = Nothing
            Me.Sort(1)
            For Each k As IKostenItem In Me
                ' When the handler changes, the finished row's sums are added to the running
                ' totals db and da, and the row is closed so the next entry starts a new one.
                If sLastSb <> k.SB And sLastSb.Length > 0 Then
                    db += zh.Summe
                    da += zh.Summe_Abgerechnet
                    l.Add(zh)
                    zh = Nothing
                End If
                If zh Is Nothing Then
                    zh = New clsZHStatistik(Me, Nothing)
                    zh.SachbearbeiterName = DirectCast(k, clsKostenItem).SachbearbeiterName
                    DirectCast(zh, IKostenItem).State = DirectCast(zh, IKostenItem).State Or eKostenState.keStateBillable
                    zh.Type = eKostenArt.dtZeithonorar
                End If

                If k.Type <> eKostenArt.dtKopie Then
                    zh.Datum = k.Datum
                    DirectCast(zh, IKostenItem).RgNr = k.RgNr
                    zh.Betrag = k.Betrag
                End If
                sLastSb = k.SB
            Next

            ' Closes the last handler's row, which no SB change follows; zh stays Nothing when the
            ' list is empty.
            If Not zh Is Nothing Then
                db += zh.Summe
                da += zh.Summe_Abgerechnet
                l.Add(zh)
            End If

            For Each k In l
                ' Share in percent of the row's Summe against db + da, rounded to 2 places with
                ' banker's rounding. The divisor is at least 1, so zero totals do not divide by
                ' zero. Example: Summe 300, db + da 1200 gives 25.00.
                k.Anteil = CType(Math.Round(Decimal.Divide((k.Summe * 100), Math.Max(Decimal.One, db + da)), 2, MidpointRounding.ToEven), Single)
                ' Uses the same divisor db + da as Anteil, so both shares are measured against the
                ' combined total.
                k.Anteil_Abgerechnet = CType(Math.Round(Decimal.Divide((k.Summe_Abgerechnet * 100), Math.Max(Decimal.One, da + db)), 2, MidpointRounding.ToEven), Single)
            Next
            Return l
        End Function
        ''' <summary>
        ''' In VB, And binds tighter than Or, so the test reads: type equals Kostenart, or
        ''' (Kostenart is dtAlle and the type is not dtKopie). Example: asking for dtKopie sums only
        ''' copies; asking for dtAlle sums everything except copies.
        ''' </summary>
        Public Function GetSumme(ByVal Kostenart As eKostenArt) As Decimal
            GetSumme = 0
            For Each k As IKostenItem In Me
                If k.Type = Kostenart Or Kostenart = eKostenArt.dtAlle And Not k.Type = eKostenArt.dtKopie Then
                    GetSumme += k.Betrag
                End If
            Next
        End Function

        Private Function GetValIfType(ByVal bIsType As Boolean, ByVal Value As Decimal) As Decimal
            ' For a Decimal result, Nothing becomes 0, so a false flag returns 0.
            GetValIfType = If(bIsType, Value, Nothing)
        End Function

        ''' <summary>
        ''' Attached in Convertiere to the status events of both the source and the target backend,
        ''' so their messages reach this list's listeners.
        ''' </summary>
        Private Sub statuschanged(ByVal sText As String)
            RaiseEvent Status(sText)
        End Sub
        ''' <summary>
        ''' Loads every record from the source with a filter that takes billed and unbilled,
        ''' billable and non-billable, and entries not tied to a file, restricted to archived
        ''' records when bAbgelegte is set. It then moves the records into the target's list, saves
        ''' the target and returns a message with the number saved.
        ''' </summary>
        Private Function Convertiere(ByVal bAbgelegte As Boolean, ByVal kdSrc As IKostenDaten, ByVal kdDest As IKostenDaten) As String
            RaiseEvent Status(If(bAbgelegte, "Archivierte", "") & "Daten werden eingelesen ...")
            Cursor.Current = Cursors.WaitCursor
            AddHandler kdSrc.Status, AddressOf statuschanged
            kdSrc.ListItems.Clear()
            kdSrc.Fill(New clsKostenFilter() With {.bAbgelegteAkten = bAbgelegte, _
                                                   .bNichtAktenBezogene = True, _
                                                   .eAbgerechnete = CheckState.Indeterminate, _
                                                   .eAbrechenbare = CheckState.Indeterminate, _
                                                   .bNurArchivierte = bAbgelegte})
            RaiseEvent Status("Daten werden verarbeitet ...")
            ' The entries are copied to an array before the source list is cleared, so they can
            ' still be moved. An empty source gives a zero-length array and the loop does nothing.
            Dim arr(kdSrc.ListItems.Count - 1) As IKostenItem
            kdSrc.ListItems.CopyTo(arr, 0)
            kdSrc.ListItems.Clear()
            AddHandler kdDest.Status, AddressOf statuschanged
            For Each ki As IKostenItem In arr
                ' The Changed bit is set and the Archived bit cleared with bitwise operations; all
                ' other state flags are kept.
                ki.State = ki.State Or eKostenState.keStateChanged
                ki.State = ki.State And Not eKostenState.keStateArchived
                kdDest.ListItems.Add(ki)
            Next
            RaiseEvent Status("Daten werden gespeichert ...")
            Dim iNumber As Integer = kdDest.Save()
            Cursor.Current = Cursors.Default

            Return iNumber & If(bAbgelegte, " Archivierte", "") & " Datensätze konvertiert"
        End Function
        ''' <summary>
        ''' Only file system to cloud is handled; any other source and target pair does nothing. The
        ''' file backend is put into conversion mode, current records go first, and the cloud
        ''' backend's archiviert flag is set before the archived pass. Both result messages are
        ''' raised together, separated by a tab.
        ''' </summary>
        Public Function Convert(ByVal src As eDataSource, ByVal dest As eDataSource) As Integer
            If src.Equals(eDataSource.dsFileSystem) AndAlso dest.Equals(eDataSource.dsCloud) Then
                Dim f As IKostenDaten = New clsFile(Me)
                Dim c As IKostenDaten = New clsCloud(Me)
                Dim s As String
                f.konvertierung = True
                s = Convertiere(False, f, c)
                c.archiviert = True
                s &= vbTab & Convertiere(True, f, c)
                RaiseEvent Status(s)
            End If
        End Function
        ''' <summary>
        ''' InitGlobalVars runs first because g_eDataSource is read right after it. A data source
        ''' not listed leaves m_CDaten as Nothing, and every call that passes through to the backend
        ''' needs it.
        ''' </summary>
        Public Sub New()
            InitGlobalVars()
            Select Case g_eDataSource
                Case eDataSource.dsFileSystem
                    Me.m_CDaten = New clsFile(Me)
                Case eDataSource.dsCloud
                    Me.m_CDaten = New clsCloud(Me)
                Case eDataSource.dsSQLServer
                    Me.m_CDaten = New clsSQL(Me)
                Case eDataSource.dsSQLite
                    Me.m_CDaten = New clsSQLite(Me)
            End Select
            MyBase.AllowNew = True
        End Sub
        ''' <summary>
        ''' Sorts the inner List directly, which does not raise BindingList's ListChanged. m_iSorted
        ''' is updated only when there was something to sort.
        ''' </summary>
        Public Sub Sort(ByVal SortType As Integer) Implements IKostenDaten.Sort
            Dim lst As List(Of IKostenItem) = TryCast(Me.Items, List(Of IKostenItem))
            If lst.Count > 0 Then
                Dim KC As New KostenComparer(SortType)
                lst.Sort(KC)
                m_iSorted = SortType
            End If
        End Sub

        ''' <summary>
        ''' Sort type 1 orders by handler, then by file and date; every other type orders by file
        ''' and date only. When x has extended properties, both keys are built as "Name (SB)", so
        ''' handlers are ordered by display name, and equal names are then ordered by code.
        ''' </summary>
        Private Class KostenComparer
            Implements IComparer(Of IKostenItem)

            Private m_SortType As Integer = 0
            Public Sub New(ByVal SortType As Integer)
                m_SortType = SortType
            End Sub
            Public Function Compare(x As IKostenItem, y As IKostenItem) As Integer Implements IComparer(Of IKostenItem).Compare
                If m_SortType = 1 Then
                    Dim sX As String = x.SB
                    Dim sY As String = y.SB
                    If GetType(IExtendedProperties).IsAssignableFrom(x.GetType) Then
                        sX = DirectCast(x, IExtendedProperties).SachbearbeiterName & " (" & x.SB & ")"
                        sY = DirectCast(y, IExtendedProperties).SachbearbeiterName & " (" & y.SB & ")"
                    End If
                    ' String.CompareTo compares using the current culture, not character codes.
                    If sX.CompareTo(sY) = 0 Then
                        Return CompareAkteDatum(x, y)
                    Else
                        Return sX.CompareTo(sY)
                    End If
                Else
                    Return CompareAkteDatum(x, y)
                End If
            End Function
            ''' <summary>
            ''' Orders by AktenValue, then by Datum. For two entries that are both exactly of type
            ''' Zeithonorar, it then orders by start time, and only if x has a start time set;
            ''' otherwise they count as equal.
            ''' </summary>
            Private Function CompareAkteDatum(ByVal x As IKostenItem, ByVal y As IKostenItem) As Integer
                If x.AktenValue > y.AktenValue Then
                    'Akten mit ausschliesslich Zeiteinträgen nach unten
                    Return 1
                ElseIf x.AktenValue < y.AktenValue Then
                    Return -1
                Else
                    If x.Datum > y.Datum Then
                        Return 1
                    ElseIf x.Datum < y.Datum Then
                        Return -1
                    Else
                        ' GetType Is compares exact types, so subclasses of Zeithonorar do not
                        ' take part in the start-time comparison.
                        If x.GetType Is GetType(Zeithonorar) And y.GetType Is GetType(Zeithonorar) Then
                            If DirectCast(x, Zeithonorar).ZeitVon > Date.MinValue Then
                                If DirectCast(x, Zeithonorar).ZeitVon > DirectCast(y, Zeithonorar).ZeitVon Then
                                    Return 1
                                ElseIf DirectCast(x, Zeithonorar).ZeitVon < DirectCast(y, Zeithonorar).ZeitVon Then
                                    Return -1
                                Else
                                    Return 0
                                End If
                            End If
                        End If
                        Return 0
                    End If
                End If
            End Function
        End Class
        ''' <summary>
        ''' Orders entries by a grid column name. For the cost columns, an entry of another kind
        ''' counts as 0 when at least one of the two entries has that column's kind. Example for
        ''' "Reisekosten": Reise 50 against Porto 10 compares 50 with 0. When neither entry has that
        ''' kind, or the name is unknown, both values stay Nothing and the pair counts as equal.
        ''' </summary>
        Private Class KostendatenComparer
            Implements IComparer(Of IKostenItem)
            Private m_sPropertyName As String = String.Empty
            Private m_Direction As ListSortDirection = ListSortDirection.Ascending
            Public WriteOnly Property SortPropertyName As String
                Set(ByVal value As String)
                    m_sPropertyName = value
                End Set
            End Property
            Public WriteOnly Property SortDirection As ListSortDirection
                Set(ByVal value As ListSortDirection)
                    m_Direction = value
                End Set
            End Property
            Public Sub New(ByVal propertyname As String, ByVal Direction As ListSortDirection)
                m_sPropertyName = propertyname
                m_Direction = Direction
            End Sub

            Public Function Compare(ByVal x As IKostenItem, ByVal y As IKostenItem) As Integer Implements IComparer(Of IKostenItem).Compare
                Dim xVal As Object = Nothing
                Dim yVal As Object = Nothing
                ' Swapping the arguments reverses the order, so the comparisons below only need
                ' the ascending case.
                If m_Direction = ListSortDirection.Descending Then
                    Dim i As IKostenItem = x
                    x = y
                    y = i
                End If
                Try
                    ' DisplayBetrag is sorted by the underlying Betrag value.
                    If m_sPropertyName.Equals("DisplayBetrag") Then
                        xVal = x.Betrag
                        yVal = y.Betrag
                    ElseIf m_sPropertyName = "Postauslagen" And (x.Type = eKostenArt.dtPorto Or y.Type = eKostenArt.dtPorto) Then
                        xVal = If(x.Type = eKostenArt.dtPorto, x.Betrag, 0)
                        yVal = If(y.Type = eKostenArt.dtPorto, y.Betrag, 0)
                    ElseIf m_sPropertyName = "Ablichtungen" And (x.Type = eKostenArt.dtKopie Or y.Type = eKostenArt.dtKopie Or x.Type = eKostenArt.dtEDatei Or y.Type = eKostenArt.dtEDatei) Then
                        ' Copies and electronic files are grouped together in the Ablichtungen
                        ' column.
                        xVal = If(x.Type = eKostenArt.dtKopie Or x.Type = eKostenArt.dtEDatei, x.Betrag, 0)
                        yVal = If(y.Type = eKostenArt.dtKopie Or y.Type = eKostenArt.dtEDatei, y.Betrag, 0)
                    ElseIf m_sPropertyName = "Reisekosten" And (x.Type = eKostenArt.dtReise Or y.Type = eKostenArt.dtReise) Then
                        xVal = If(x.Type = eKostenArt.dtReise, x.Betrag, 0)
                        yVal = If(y.Type = eKostenArt.dtReise, y.Betrag, 0)
                    ElseIf m_sPropertyName = "Zeithonorar" And (x.Type = eKostenArt.dtZeithonorar Or y.Type = eKostenArt.dtZeithonorar) Then
                        xVal = If(x.Type = eKostenArt.dtZeithonorar, x.Betrag, 0)
                        yVal = If(y.Type = eKostenArt.dtZeithonorar, y.Betrag, 0)
                    ElseIf m_sPropertyName = "Internet" And (x.Type = eKostenArt.dtOnline Or y.Type = eKostenArt.dtOnline) Then
                        xVal = If(x.Type = eKostenArt.dtOnline, x.Betrag, 0)
                        yVal = If(y.Type = eKostenArt.dtOnline, y.Betrag, 0)
                    ElseIf m_sPropertyName = "Hebegebuehren" And (x.Type = eKostenArt.dtHebegebuehr Or y.Type = eKostenArt.dtHebegebuehr) Then
                        xVal = If(x.Type = eKostenArt.dtHebegebuehr, x.Betrag, 0)
                        yVal = If(y.Type = eKostenArt.dtHebegebuehr, y.Betrag, 0)
                    ElseIf m_sPropertyName = "Honorarauslagen" And (x.Type = eKostenArt.dtHonorarauslagen Or y.Type = eKostenArt.dtHonorarauslagen) Then
                        xVal = If(x.Type = eKostenArt.dtHonorarauslagen, x.Betrag, 0)
                        yVal = If(y.Type = eKostenArt.dtHonorarauslagen, y.Betrag, 0)
                    ElseIf m_sPropertyName = "SB" And (GetType(IExtendedProperties).IsAssignableFrom(x.GetType) Or GetType(IExtendedProperties).IsAssignableFrom(x.GetType)) Then
                        xVal = DirectCast(x, IExtendedProperties).SachbearbeiterName
                        yVal = DirectCast(y, IExtendedProperties).SachbearbeiterName
                    ElseIf m_sPropertyName = "Mandant" And (GetType(IExtendedProperties).IsAssignableFrom(x.GetType) Or GetType(IExtendedProperties).IsAssignableFrom(x.GetType)) Then
                        xVal = DirectCast(x, IExtendedProperties).Mandant
                        yVal = DirectCast(y, IExtendedProperties).Mandant
                    Else
                        'Anderweitige Versuche sortieren zu wollen werden abgefangen!!
                    End If
                Catch ex As Exception

                End Try
                ' Values are compared only when both have the same supported runtime type; mixed
                ' or other types, and any exception, give 0. For Booleans, True sorts after False.
                Try
                    If TypeOf xVal Is Decimal And TypeOf yVal Is Decimal Then
                        Return Decimal.Compare(CDec(xVal), CDec(yVal))
                    ElseIf TypeOf xVal Is String And TypeOf yVal Is String Then
                        Return String.Compare(CStr(xVal), CStr(yVal))
                    ElseIf TypeOf xVal Is Date And TypeOf yVal Is Date Then
                        Return Date.Compare(CDate(xVal), CDate(yVal))
                    ElseIf TypeOf xVal Is Boolean And TypeOf yVal Is Boolean Then
                        If CBool(xVal) And Not CBool(yVal) Then
                            Return 1
                        ElseIf Not CBool(xVal) And CBool(yVal) Then
                            Return -1
                        Else
                            Return 0
                        End If
                    End If
                Catch ex As Exception

                End Try
                Return 0
            End Function

            ''' <summary>
            ''' Finds a property of clsMainReport by exact name and returns Nothing when there is no
            ''' such property.
            ''' </summary>
            Private Function GetPropertyDescriptor(ByVal sName As String) As PropertyDescriptor
                Dim Props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(clsMainReport))
                For Each pd As PropertyDescriptor In Props
                    If pd.Name.Equals(sName) Then
                        Return pd
                    End If
                Next
                Return Nothing
            End Function
        End Class

        ''' <summary>
        ''' Passes reads and writes straight through to the backend.
        ''' </summary>
        Public Property bReadOnly As Boolean Implements IKostenDaten.bReadOnly
            Set(ByVal value As Boolean)
                m_CDaten.bReadOnly = value
            End Set
            Get
                Return m_CDaten.bReadOnly
            End Get
        End Property

        ''' <summary>
        ''' Write-only flag passed to the backend; Convert sets it on the cloud backend before the
        ''' archived pass.
        ''' </summary>
        Public WriteOnly Property archiviert As Boolean Implements IKostenDaten.archiviert
            Set(ByVal value As Boolean)
                m_CDaten.archiviert = value
            End Set
        End Property

        ''' <summary>
        ''' Write-only flag passed to the backend; Convert sets it on the file backend.
        ''' </summary>
        Public WriteOnly Property konvertierung As Boolean Implements IKostenDaten.konvertierung
            Set(ByVal value As Boolean)
                m_CDaten.konvertierung = value
            End Set
        End Property

        ''' <summary>
        ''' Clears the list and resets the sort marker before loading. Time entries are read
        ''' directly through a SqlDataReader only when the filter asks for Zeithonorar, the ZHII
        ''' licence is present and the filter allows it; all other cases go to the backend, whose
        ''' return value is passed back. The direct path returns 0.
        ''' </summary>
        Private Function Fill(ByRef CFilter As clsKostenFilter) As Integer Implements IKostenDaten.Fill
            Me.Clear()
            m_iSorted = -1
            If CFilter.eKostenart = eKostenArt.dtZeithonorar AndAlso bLizenzZHII AndAlso CFilter.AutoZHLicence Then
                'Nur am Rande aktuell wenn überhaupt gebraucht!!
                Using dr As SqlClient.SqlDataReader = LoadFromZHII(CFilter)
                    While dr.Read
                        Dim Zh As New Zeithonorar(Me)
                        Zh.Type = eKostenArt.dtZeithonorar
                        ' Reader columns are read by position, 0 to 8. Column 0 holds an ID that
                        ' AF_GetRA32AktenNrFromID turns into the file number.
                        Zh.Akte = AF_GetRA32AktenNrFromID(System.Convert.ToInt64(dr.Item(0).ToString))
                        Zh.Datum = System.Convert.ToDateTime(dr.Item(1))
                        Zh.SB = dr.Item(2).ToString
                        Zh.SachbearbeiterName = dr.Item(3).ToString
                        Zh.Text = dr.Item(4).ToString
                        Zh.Minuten = System.Convert.ToInt32(dr.Item(5))
                        Zh.Stundensatz = dr.Item(6).ToString
                        Zh.Betrag = System.Convert.ToDecimal(dr.Item(7))
                        ' Gross is net plus rounded VAT at the rate for the entry's date. Example:
                        ' Betrag 100 at a rate of 19 gives 100 + 19 = 119.
                        Zh.BruttoBetrag = Zh.Betrag + System.Convert.ToDecimal(RAMain.RARundeKaufm(System.Convert.ToSingle(Zh.Betrag) * MwST_fuer_Datum(Zh.Datum) / 100))
                        ' Column 8 holds the invoice number. The "0" prefix makes an empty value
                        ' parse as 0, meaning not billed.
                        Zh.abgerechnet = (System.Convert.ToInt32("0" & dr.Item(8).ToString) > 0)
                        Zh.RgNr = dr.Item(8).ToString
                        Me.Add(Zh)
                    End While
                End Using
                Return 0
            Else
                Return m_CDaten.Fill(CFilter)
            End If
        End Function
        ''' <summary>
        ''' Writes through the backend and returns the count it reports.
        ''' </summary>
        Public Function Save() As Integer Implements IKostenDaten.Save
            Return m_CDaten.Save
        End Function

        ''' <summary>
        ''' Each entry takes 10 consecutive strings in sZeilen, and iP counts entries, so parent and
        ''' iState need at least one element per block of 10. Without a parent, "0" is used as the
        ''' parent ID. The entries are built by a file backend and gathered in a new list whose own
        ''' backend, chosen from the global data source, saves them.
        ''' </summary>
        Public Function Save(ByVal sZeilen() As String, ByVal parent As System.Collections.Generic.IList(Of IKostenItem), ByVal iState() As Integer) As Boolean
            Dim c As clsFile, p As clsKostenDaten
            c = New clsFile(Nothing)
            p = New clsKostenDaten

            Dim iP As Integer
            For i As Integer = 0 To sZeilen.Length - 1 Step 10
                Dim sP As String
                If parent IsNot Nothing Then
                    sP = parent(iP).ID
                Else
                    sP = "0"
                End If
                p.Add(c.ConvertToItem(sZeilen, sP, i, iState(iP)))
                iP += 1

            Next
            Dim cloud As New clsCloud(p)
            p.Save()


        End Function
        ''' <summary>
        ''' Always goes through a new cloud backend, whatever data source is set.
        ''' </summary>
        Public Function ReaktivierenXML(ByVal sAktennummer As String) As Boolean
            Dim CH As New clsCloud(Nothing)
            Return CH.ReakiviereKosten(sAktennummer)
        End Function
        ''' <summary>
        ''' Collects the IDs of all given entries, in list order, and hands them to a new cloud
        ''' backend to archive.
        ''' </summary>
        Public Function ArchiviereXML(ByVal parent As IList(Of IKostenItem)) As Boolean
            Dim sKID As New List(Of String)
            For i As Integer = 0 To parent.Count - 1
                sKID.Add(parent(i).ID)
            Next
            Dim CH As New clsCloud(Nothing)
            CH.ArchiviereKosten(sKID)
        End Function
        Public Function ListOfStundensaetze() As System.Collections.Generic.List(Of strucStundensatz) Implements IKostenDaten.ListOfStundensaetze
            Return m_CDaten.ListOfStundensaetze()
        End Function

        ''' <summary>
        ''' Raises the backend's status text again so listeners of this list receive it.
        ''' </summary>
        Private Sub m_CDaten_Status(ByVal sText As String) Handles m_CDaten.Status
            RaiseEvent Status(sText)
        End Sub
        ''' <summary>
        ''' Raises the backend's progress position again for listeners of this list.
        ''' </summary>
        Private Sub m_CDaten_Progress(ByVal iPosition As Integer) Handles m_CDaten.Progress
            RaiseEvent Progress(iPosition)
        End Sub

        ''' <summary>
        ''' Checks one entry against the filter. As a side effect, it copies the file's short and
        ''' long name, handler, client, department and minimum time into the entry. Example: an
        ''' entry with no file, bNichtAktenBezogene off, lstRef {3} and department 0 fails.
        ''' </summary>
        Friend Function AktenDetailsOK(ByVal Item As IKostenItem, ByVal Filter As clsKostenFilter) As Boolean
            Dim bsv As Integer = 0
            Dim iMdt As Integer = 0
            Dim iAblNr As Integer = 0
            If m_lstAktenDetails Is Nothing Then m_lstAktenDetails = New List(Of strucAktenDetails)
            If m_AktenRoutinen Is Nothing Then
                m_AktenRoutinen = New stm.clsAktenroutinen
                m_AktenRoutinen.AktenDLL_KeinenDatensatzLock = True
            End If
            With GetAktenInfo(m_lstAktenDetails, Item.Akte, m_AktenRoutinen)
                bsv = .iRef
                iMdt = .iMdtAdr
                iAblNr = .iAblageNr
                Dim ki As clsKostenItem = DirectCast(Item, clsKostenItem)
                ki.Aktenkurzbez = .sKurzBez
                ki.Aktenbezeichnung = .sLangBez
                ki.AktensachbearbeiterName = .sSB
                ki.Mandant = .sMdtName
                ki.Referat = .iRef.ToString
                ki.Mindestzeit = .iMindestzeit
            End With
            Dim ok As Boolean = False
            ' The department test below can only set ok to True, never back to False, so an entry
            ' with no file passes it whenever bNichtAktenBezogene is set.
            If Item.Akte = String.Empty And Filter.bNichtAktenBezogene Then
                ok = True
            End If
            If Filter.lstRef Is Nothing Then
                ok = True
            ElseIf Filter.lstRef.Exists(Function(x) x = bsv) Then
                ok = True
            End If
            ' The name filter is a case-insensitive substring test on the short name, with the
            ' search text trimmed.
            If ok And Filter.sNameAusKBZ.Trim.Length > 0 Then
                ok = DirectCast(Item, clsKostenItem).Aktenkurzbez.ToLower.Contains(Filter.sNameAusKBZ.ToLower.Trim)
            End If
            If ok And Filter.iMandantAdrNr > 0 Then
                ok = (iMdt = Filter.iMandantAdrNr)
            End If
            ' A file with a filing number above 0 counts as archived and passes only when the
            ' filter includes archived files.
            If ok And iAblNr > 0 Then
                ok = Filter.bAbgelegteAkten
            End If
            Return ok
        End Function

        ''' <summary>
        ''' Gives access to the inner list itself. Convertiere adds and clears entries through this
        ''' property, which does not raise BindingList change events.
        ''' </summary>
        Private ReadOnly Property ListItems As IList(Of IKostenItem) Implements IKostenDaten.ListItems
            Get
                Return Me.Items
            End Get
        End Property
        ''' <summary>
        ''' Sorts by column name. It does not update m_iSorted, so that keeps the value from the
        ''' last Sort(Integer) or Fill.
        ''' </summary>
        Public Sub Sort(ByVal Name As String, ByVal Direction As System.ComponentModel.ListSortDirection) Implements IKostenDaten.Sort
            Dim lst As List(Of IKostenItem) = TryCast(Me.Items, List(Of IKostenItem))
            Dim KC As KostendatenComparer = New KostendatenComparer(Name, Direction)
            lst.Sort(KC)
        End Sub
        ''' <summary>
        ''' Finds a property of IKostenItem by exact name and returns Nothing when there is none.
        ''' </summary>
        Private Function GetPropertyDescriptor(ByVal sName As String) As PropertyDescriptor
            Dim Props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(IKostenItem))
            For Each pd As PropertyDescriptor In Props
                If pd.Name.Equals(sName) Then
                    Return pd
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Asks the backend whether its data is locked.
        ''' </summary>
        Public ReadOnly Property isLocked As Boolean Implements IKostenDaten.isLocked
            Get
                Return m_CDaten.isLocked()
            End Get
        End Property

        ''' <summary>
        ''' Passes the generic read straight to the backend with the same type argument.
        ''' </summary>
        Public Function FastReader(Of T)(searchproperty As String, returnproperty As String) As T() Implements IKostenDaten.FastReader
            Return m_CDaten.FastReader(Of T)(searchproperty, returnproperty)
        End Function

        ''' <summary>
        ''' Returns the list of cost kinds from the backend.
        ''' </summary>
        Private Function ListOfKostenarten() As List(Of clsKostenArt) Implements IKostenDaten.ListOfKostenarten
            Return m_CDaten.ListOfKostenarten
        End Function
    End Class

End Namespace
