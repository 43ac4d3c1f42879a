' Walks a list of case-number strings that a derived class supplies through GetFokos, exposing
' each one as Current along with its parsed year. The list is fetched lazily on the first
' MoveNext. InitFokos then replaces the start and end values with the first and last entries and
' recomputes StartYear and EndYear. Before that, those values come from built-in defaults or from
' the filter's AkteVon and AkteBis. Reset rewinds the index but keeps the fetched list, so
' GetFokos runs once per instance.
Option Strict On

Imports selvolio.zv.Akten

Namespace Foko
''' <summary>
''' Enumeration of <c>Foko</c>s inclusive the ability to check start and end of Enumerable.
''' </summary>
Public MustInherit Class FokoEnumerator
    Implements IEnumerator(Of String)

#Region "Private fields"
    Private _current As String
    ''' <summary>
    ''' The default range starts at "1/70" and ends at "1/" followed by the two-digit form of next
    ''' year.
    ''' </summary>
    Private _startFoko As String = "1/70"
    Private _endFoko As String = $"1/{Date.Today.AddYears(1):yy}"
    Private _fokoIdx As Integer = 0
    Private _fokos As String() = Nothing
    Protected ReadOnly _aktenFailed As IList(Of String) = New List(Of String)
    Private _currentYear As Integer
    Private _startYear As Integer
    Private _endYear As Integer
    Private _filter As FokoFilter = Nothing
#End Region

#Region "Private Sub New()"
    ''' <summary>
    ''' This computes StartYear and EndYear from the defaults. The filter constructor changes the
    ''' start and end strings afterwards without recomputing the years, so they match the filter
    ''' only after InitFokos has run.
    ''' </summary>
    Private Sub New()
        _current = _startFoko
        _startYear = GetYear(_startFoko)
        _endYear = GetYear(_endFoko)
    End Sub
#End Region

#Region "Constructors"
    Protected Sub New(ByVal filter As FokoFilter)
        Me.New()
        ' Without a filter, the defaults stay and GetFokos later receives Nothing.
        If filter IsNot Nothing Then
            _filter = filter
            _startFoko = filter.AkteVon.ToString
            _endFoko = filter.AkteBis.ToString
        End If
    End Sub
#End Region

#Region "Public Properties"
    Public ReadOnly Property Current As String Implements IEnumerator(Of String).Current
        Get
            Return _current
        End Get
    End Property

    Private ReadOnly Property NonGenericCurrent As Object Implements IEnumerator.Current
        Get
            Return Me.Current
        End Get
    End Property
#End Region

#Region "Private methods"
    ''' <summary>
    ''' ermittelt die Jahreszahl aus einer Foko
    ''' </summary>
    ''' <param name="foko">Foko</param>
    ''' <returns>Das Jahr laut Foko</returns>
    Private Function GetYear(ByVal foko As String) As Integer
        ' Returns the Jahrgang of the parsed number, or 0 when the string does not parse.
        Dim z As ZvAktennummer = Nothing
        If ZvAktennummer.TryParse(foko, z) Then
            Return z.Jahrgang
        Else
            Return 0
        End If
    End Function

    Private Sub InitFokos()
        _fokos = GetFokos(_filter)
        ' An empty list keeps the earlier start and end values, and MoveNext then returns False at
        ' once.
        If _fokos.Length > 0 Then
            _startFoko = _fokos(0).ToString
            _endFoko = _fokos(_fokos.Count - 1).ToString
        End If
        _current = _startFoko
        _startYear = GetYear(_startFoko)
        _endYear = GetYear(_endFoko)
    End Sub

    ''' <summary>
    ''' Derived classes supply the strings in walking order. The first and last entries become the
    ''' start and end values.
    ''' </summary>
    Protected MustOverride Function GetFokos(ByVal filter As FokoFilter) As String()
#End Region

#Region "Public methods"
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext

        If _fokos Is Nothing Then InitFokos()

        If _fokoIdx >= _fokos.Count Then
            Return False
        Else
            _current = _fokos(_fokoIdx)
            ' CurrentYear changes only here, so it stays 0 until the first successful MoveNext.
            _currentYear = GetYear(_current)
            _fokoIdx += 1
            Return True
        End If
    End Function

    ''' <summary>
    ''' Current returns to the start value. The cached list and CurrentYear are kept.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator.Reset
        _current = _startFoko
        _fokoIdx = 0
    End Sub

    ''' <summary>
    ''' Das aktuelle Abrechnungsjahr
    ''' </summary>
    ''' <returns>das aktuelle Jahr</returns>
    Public ReadOnly Property CurrentYear As Integer
        Get
            Return _currentYear
        End Get
    End Property

    ''' <summary>
    ''' StartYear
    ''' </summary>
    ''' <returns>StartYear</returns>
    Public ReadOnly Property StartYear As Integer
        Get
            Return _startYear
        End Get
    End Property

    ''' <summary>
    ''' EndYear
    ''' </summary>
    ''' <returns>EndYear</returns>
    Public ReadOnly Property EndYear As Integer
        Get
            Return _endYear
        End Get
    End Property

    Public ReadOnly Property CurrentPosition As Integer
        Get
            Return _fokoIdx + 1
        End Get
    End Property

    ''' <summary>
    ''' Anzahl Fokos, die aufgeführt werden
    ''' </summary>
    ''' <returns>Anzahl Foko, oder 0, wenn keine ausgewählt wurden</returns>
    Public ReadOnly Property FokoQuantity As Integer
        Get
            ' Returns zero until the first MoveNext has fetched the list.
            If _fokos IsNot Nothing Then Return _fokos.Count
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Exposes the protected list that derived classes fill; this class never adds to it.
    ''' </summary>
    Public ReadOnly Property AktenFailed As IEnumerable(Of String)
        Get
            Return _aktenFailed
        End Get
    End Property
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ''' <summary>
    ''' Needed because IEnumerator(Of T) inherits IDisposable.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
End Namespace
