Namespace UI
    ''' <summary>
    ''' Layout kind of a row, read by the views that print or show it.
    ''' </summary>
    Public Enum RowType
        Normal
        NormalRow
        DataRow
        HeaderRow
        Header
        Text
        InternalText
        TwoColumns
        ThreeColumns
        Info
        Info1
        UnderlinedInfo
        Infozeile
        Zahlungsinfo
        Zahlungssumme
        SummeZahlung
        Summe
        FokoSumme
        Gesamtforderung
        Buchung
        Kosten
        Merkposten
        Storno
        InternalStorno
        Zinszeile
        VerzinslicheForderung
        ForderungsBez
        Forderungsbezeichnung
        Einzelposition
        Zugehoerigkeitsstern
        RubrumGläubiger
        RubrumSchuldner
        RubrumGläubigerHauptAdresse
        RubrumSchuldnerHauptAdresse
        RubrumGläubigerSchuldnerUeberschrift
        RubrumSchuldnerUeberschrift
        RubrumGlaeubigerschuldnerTitel
        RubrumGlaeubigerschuldnerTitelZeile
        RubrumGuthaben
        RubrumTrennstrich
    End Enum

    ''' <summary>
    ''' One cell: text, alignment, span and width (percent where AutoWidth is off).
    ''' </summary>
    Public Class UiColumn
        Public Property Value As String
        Public Property Alignment As HorizontalAlignment
        Public Property ColumnSpan As UShort = 1
        Public Property AutoWidth As Boolean = True
        Public Property Width As Integer

        Public Sub New(text As String, Optional alignment As HorizontalAlignment = HorizontalAlignment.Left)
            Me.Value = If(text, "")
            Me.Alignment = alignment
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    ''' <summary>
    ''' One row of cells. Kind is the caller's own row kind (RowTypeFoko, RowTypeInterest);
    ''' Tag carries what the row stands for (a booking).
    ''' </summary>
    Public Class UiRow
        Public Property Kind As [Enum]
        Public Property Format As RowType
        Public ReadOnly Property Columns As IList(Of UiColumn)
        Public Property Tag As Object
        ''' <summary>Marked (e.g. the last row of a case in a balance list).</summary>
        Public Property Tagged As Boolean
        Public Property Visible As Boolean = True

        Public Shared ReadOnly Property Leerzeile As UiRow
            Get
                Return New UiRow(RowType.Text, New UiColumn(""))
            End Get
        End Property

        Public Sub New(rowType As RowType, ParamArray columns As UiColumn())
            Me.New(Nothing, rowType, DirectCast(columns, IEnumerable(Of UiColumn)))
        End Sub

        Public Sub New(rowType As RowType, columns As IEnumerable(Of UiColumn))
            Me.New(Nothing, rowType, columns)
        End Sub

        Public Sub New(kind As [Enum], rowType As RowType, ParamArray columns As UiColumn())
            Me.New(kind, rowType, DirectCast(columns, IEnumerable(Of UiColumn)))
        End Sub

        Public Sub New(kind As [Enum], rowType As RowType, ParamArray texts As String())
            Me.New(kind, rowType, texts.Select(Function(t) New UiColumn(t)))
        End Sub

        Public Sub New(kind As [Enum], rowType As RowType, columns As IEnumerable(Of UiColumn))
            Me.Kind = kind
            Me.Format = rowType
            Me.Columns = If(columns, Enumerable.Empty(Of UiColumn)).ToList()
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join(" | ", Columns.Select(Function(c) c.Value))
        End Function
    End Class

    ''' <summary>
    ''' A table with a fixed number of columns: a header row and the rows below it.
    ''' </summary>
    Public Class UiTable
        Public ReadOnly Property Spaltenzahl As Integer
        Public Property Header As UiRow
        Public ReadOnly Property Rows As IList(Of UiRow) = New List(Of UiRow)

        Public Sub New(spaltenzahl As Integer)
            Me.Spaltenzahl = spaltenzahl
        End Sub

        Public Sub AddRow(row As UiRow)
            Rows.Add(row)
        End Sub
    End Class

    ''' <summary>
    ''' A protocol of a run: title, blocks (intro text and table) and a closing summary.
    ''' </summary>
    Public Class Protokoll
        Public Property Titel As String
        Public Property Blöcke As IList(Of Protokollblock) = New List(Of Protokollblock)
        Public Property Zusammenfassung As IList(Of UiRow) = New List(Of UiRow)
    End Class

    Public Class Protokollblock
        Public Property Intro As UiColumn
        Public Property Table As IList(Of UiRow) = New List(Of UiRow)
    End Class
End Namespace

Namespace UI.ViewModel
    ''' <summary>
    ''' Kind of a row in the claim account view.
    ''' </summary>
    Public Enum RowTypeFoko
        None
        Header
        Buchung
        Buchungstext
        Text
        TextIntern
        Kosten
        Merkposten
        Storno
        Hinweis
        Infozeile
        Zinszeile
        Zahlungssumme
        SummeZahlung
        FokoSumme
        VerzinslicheForderung
        Forderungsbez
        Forderungsbezeichnung
        AktuelleBetraege
        SummenUeberschrift
        EinzelschuldnerGuthaben
        EinzelschuldnerPosition
        EinzelschuldnerSumme
        RubrumAktennummer
        RubrumGläubigerInfo
        RubrumSchuldnerInfo
        RubrumSummenInfo
        RubrumHauptAdresse
        RubrumGläubigerschuldnerHauptUeberschrift
        RubrumGlaeubigerschuldnerTitelZeile
        RubrumHauptforderungZeile
    End Enum

    ''' <summary>
    ''' The claim account as rows: title, rubrum, bookings and sums. Payment and interest rows
    ''' wait in their buffers until the booking they belong to is added.
    ''' </summary>
    Public Class FokoVm
        Public Property Title As String
        Public ReadOnly Property Rubrum As IList(Of UiRow) = New List(Of UiRow)
        Public ReadOnly Property Buchungen As IList(Of UiRow) = New List(Of UiRow)
        Public ReadOnly Property Summen As IList(Of UiRow) = New List(Of UiRow)
        Public ReadOnly Property Zahlungspuffer As IList(Of UiRow) = New List(Of UiRow)
        Public ReadOnly Property Zinspuffer As IList(Of UiRow) = New List(Of UiRow)

        ''' <summary>
        ''' The buffered interest rows go below the bookings.
        ''' </summary>
        Public Sub AddZinszeilen()
            For Each row In Zinspuffer
                Buchungen.Add(row)
            Next
            Zinspuffer.Clear()
        End Sub

        ''' <summary>
        ''' The buffered rows of the line-by-line payment allocation go below the bookings.
        ''' </summary>
        Public Sub AddZeilenweiseZahlungsverrechnung()
            For Each row In Zahlungspuffer
                Buchungen.Add(row)
            Next
            Zahlungspuffer.Clear()
        End Sub

        Public Sub Clear()
            Title = Nothing
            Rubrum.Clear()
            Buchungen.Clear()
            Summen.Clear()
            Zahlungspuffer.Clear()
            Zinspuffer.Clear()
        End Sub
    End Class
End Namespace

Namespace UI
    Public Enum Alignment
        Left
        Center
        Right
    End Enum

    ''' <summary>
    ''' Columns of a table over items of type T: per key a header, an alignment, the text of a
    ''' cell and the value behind it.
    ''' </summary>
    Public MustInherit Class TableFillBase(Of T)
        Public Class Entry
            Public Property Key As String
            Public Property Header As String
            Public Property Alignment As Alignment
            Public Property GetText As Func(Of T, String)
            Public Property GetValue As Func(Of T, Object)
        End Class

        Private ReadOnly _entries As New List(Of Entry)

        Public ReadOnly Property Entries As IEnumerable(Of Entry)
            Get
                Return _entries
            End Get
        End Property

        Protected Sub AddEntry(key As String, getText As Func(Of T, String), header As String, alignment As Alignment)
            AddEntry(key, getText, Function(item) getText(item), header, alignment)
        End Sub

        Protected Sub AddEntry(key As String, getText As Func(Of T, String), getValue As Func(Of T, Object), header As String, alignment As Alignment)
            _entries.Add(New Entry With {.Key = key, .GetText = getText, .GetValue = getValue, .Header = header, .Alignment = alignment})
        End Sub

        ''' <summary>
        ''' The header row and one row per item, in the order of the given keys.
        ''' </summary>
        Public Function Fill(items As IEnumerable(Of T), keys As IEnumerable(Of String)) As IList(Of UiRow)
            Dim cols = keys.Select(Function(k) _entries.First(Function(e) e.Key = k)).ToList()
            Dim rows As New List(Of UiRow) From {New UiRow(RowType.HeaderRow, cols.Select(Function(c) New UiColumn(c.Header, ToHorizontal(c.Alignment))))}
            For Each item In items
                rows.Add(New UiRow(RowType.DataRow, cols.Select(Function(c) New UiColumn(c.GetText(item), ToHorizontal(c.Alignment)))) With {.Tag = item})
            Next
            Return rows
        End Function

        Private Shared Function ToHorizontal(a As Alignment) As HorizontalAlignment
            Return If(a = Alignment.Right, HorizontalAlignment.Right, If(a = Alignment.Center, HorizontalAlignment.Center, HorizontalAlignment.Left))
        End Function
    End Class

    ''' <summary>
    ''' A table for a spreadsheet: each column also has a cell format and whether it is summed.
    ''' </summary>
    Public MustInherit Class ExcelFillBase(Of T)
        Inherits TableFillBase(Of T)

        Public ReadOnly Property Formats As New Dictionary(Of String, String)
        Public ReadOnly Property Summed As New Dictionary(Of String, Boolean)

        Protected Overloads Sub AddEntry(key As String, getText As Func(Of T, String), header As String, alignment As Alignment, format As String, summieren As Boolean)
            AddEntry(key, getText, header, alignment)
            Formats(key) = format
            Summed(key) = summieren
        End Sub

        Protected Overloads Sub AddEntry(key As String, getText As Func(Of T, String), getValue As Func(Of T, Object), header As String, alignment As Alignment, format As String, summieren As Boolean)
            AddEntry(key, getText, getValue, header, alignment)
            Formats(key) = format
            Summed(key) = summieren
        End Sub
    End Class
End Namespace
