' Sums payment amounts per date range, where the ranges are built by DateRange.GetRanges from the
' given start dates and each starts at zero. Add and GetValue find the range that contains a date,
' and All returns the totals ordered by range start.
Namespace Salden
    Public Class Zahlungssalden
        Private _monatWerte As Dictionary(Of Selvolio.ZV.Core.DateRange, Double)

        Public Sub New(startDates As IEnumerable(Of Date))
            _monatWerte = Selvolio.ZV.Core.DateRange.GetRanges(startDates).ToDictionary(Function(range) range, Function(range) 0.0)
        End Sub

        Public Sub Add(datum As Date, value As Double)
            ' Linear search: the first range containing the date receives the value, so the date
            ' should fall inside one of the ranges built in the constructor.
            Dim range = _monatWerte.Keys.FirstOrDefault(Function(r) r.Contains(datum))
            _monatWerte(range) += value
        End Sub

        Public Function GetValue(datum As Date) As Double
            Dim range = _monatWerte.Keys.FirstOrDefault(Function(r) r.Contains(datum))
            Return _monatWerte(range)
        End Function

        Public ReadOnly Property All As IEnumerable(Of KeyValuePair(Of Selvolio.ZV.Core.DateRange, Double))
            Get
                Return _monatWerte.OrderBy(Function(kvp) kvp.Key.InclusiveStart)
            End Get
        End Property

    End Class

End Namespace
