''' <summary>
''' Holds a date as separate day, month and year integers, copied from a nullable Date by the
''' constructor or by ok. The properties read and overwrite each part independently without any
''' range check, so values such as month 13 can be stored. Reading .Value of an empty Date? throws,
''' so both the constructor and ok need a value.
''' </summary>
Public Class LocalDate

    Private _day As Integer
    Private _month As Integer
    Private _year As Integer
    Private v As Date?
    Public Sub ok(d As Date?)
        _day = d.Value.Day
        _month = d.Value.Month
        _year = d.Value.Year
    End Sub
    Public Property Day() As Integer
        Get
            Return _day
        End Get
        Set(ByVal Wert As Integer)
            _day = Wert
        End Set
    End Property

    Public Property Month() As Integer
        Get
            Return _month
        End Get
        Set(ByVal Wert As Integer)
            _month = Wert
        End Set
    End Property

    Public Sub New(d As Date?)
        _day = d.Value.Day
        _month = d.Value.Month
        _year = d.Value.Year
    End Sub
    Public Property Year() As Integer
        Get
            Return CType(_year, Integer)
        End Get
        Set(ByVal Wert As Integer)
            _year = Wert
        End Set
    End Property
End Class
