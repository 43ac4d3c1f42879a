' Immutable range of rates with a default value. The constructor rejects min ≥ max or a default
' outside min..max. For example, (1.0, 2.5, 1.3) is accepted, while (1, 1, 1) throws
' ArgumentOutOfRangeException.
Namespace Gebühr
Public Class Quote
    Private _Min As Decimal
    Private _Max As Decimal
    Private _Default As Decimal

    Public ReadOnly Property Min() As Decimal
        Get
            Return _Min
        End Get
    End Property
    Public ReadOnly Property Max() As Decimal
        Get
            Return _Max
        End Get
    End Property
    Public ReadOnly Property [Default]() As Decimal
        Get
            Return _Default
        End Get
    End Property
    Public Sub New(min As Decimal, max As Decimal, [default] As Decimal)
        If min >= max OrElse [default] < min OrElse max < [default] Then 'min=max ist nicht erlaubt
            Throw New ArgumentOutOfRangeException(String.Format("min: {0}; max: {1}; default: {2} inconsistent", min, max, [default]))
        End If
        _Min = min
        _Max = max
        _Default = [default]
    End Sub
End Class
End Namespace
