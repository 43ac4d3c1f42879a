' Holds the outcome of one interest calculation, or of several calculations chained together: the
' date range, interest amount, day count, rate, interest per day and a list of partial results.
' Clone copies the values and, on request, a flat copy of each partial result. The + operator
' builds a new object from x, adds y's amount and day count, and takes the remaining values from
' y. It also appends a copy of y to the partial results, so repeated += records one entry per
' part.
Namespace Financial


Public Class Zinsergebnis

    ''' <summary>
    ''' Key is the first day and Value the last day of the range, as Zinsrechner sets them.
    ''' </summary>
    Private _Zeitintervall As KeyValuePair(Of DateTime, DateTime)
    Private _Ergebnis As Double
    Private _Tageszins As Double
    Private _Zinstage As Integer
    Private _Zinssatz As Double
    ''' <summary>
    ''' Filled by the + operator with one copy per added part; each copy has no partial results of
    ''' its own.
    ''' </summary>
    Private _Teilergebnisse As IList(Of Zinsergebnis)

    Public Sub New()
        _Teilergebnisse = New List(Of Zinsergebnis)()
    End Sub


    Public Property Zeitintervall() As KeyValuePair(Of DateTime, DateTime)
        Get
            Return _Zeitintervall
        End Get
        Set(value As KeyValuePair(Of DateTime, DateTime))
            _Zeitintervall = value
        End Set
    End Property

    Public Property Ergebnis() As Double
        Get
            Return _Ergebnis
        End Get
        Set(value As Double)
            _Ergebnis = value
        End Set
    End Property

    Public Property Tageszins() As Double
        Get
            Return _Tageszins
        End Get
        Set(value As Double)
            _Tageszins = value
        End Set
    End Property

    Public Property Zinstage() As Integer
        Get
            Return _Zinstage
        End Get
        Set(value As Integer)
            _Zinstage = value
        End Set
    End Property

    Public Property Zinssatz() As Double
        Get
            Return _Zinssatz
        End Get
        Set(value As Double)
            _Zinssatz = value
        End Set
    End Property

    Public ReadOnly Property Teilergebnisse() As IList(Of Zinsergebnis)
        Get
            Return _Teilergebnisse
        End Get
    End Property


    ''' <summary>
    ''' Partial results are copied with Clone(False), so only one level is carried over. The list is
    ''' new, so adding to the copy leaves this object's list unchanged.
    ''' </summary>
    Public Function Clone(mitTeilergebnisse As Boolean) As Zinsergebnis
        Dim result As New Zinsergebnis()
        result.Ergebnis = Ergebnis
        result.Tageszins = Tageszins
        result.Zinstage = Zinstage
        result.Zinssatz = Zinssatz
        result.Zeitintervall = Zeitintervall

        If mitTeilergebnisse Then
            For Each x As Zinsergebnis In Teilergebnisse
                result.Teilergebnisse.Add(x.Clone(False))
            Next x
        End If

        Return result
    End Function

    ''' <summary>
    ''' Works on a clone of x, so neither operand is changed. With an empty x, for example new
    ''' Zinsergebnis(), the result holds y's values plus y as its only partial result.
    ''' </summary>
    Public Shared Operator +(x As Zinsergebnis, y As Zinsergebnis) As Zinsergebnis

        Dim result As Zinsergebnis = x.Clone(True)
        result.Ergebnis += y.Ergebnis
        ' After this, Tageszins, Zinssatz and Zeitintervall describe y alone, not the combined
        ' range, while Ergebnis and Zinstage are totals.
        result.Tageszins = y.Tageszins
        result.Zinssatz = y.Zinssatz
        result.Zeitintervall = y.Zeitintervall
        result.Zinstage += y.Zinstage

        result.Teilergebnisse.Add(y.Clone(False))
        Return result

    End Operator

    Public Overrides Function ToString() As String
        Return String.Format("ZinsErgebnis({0:F})", _Ergebnis)
    End Function

End Class

End Namespace
