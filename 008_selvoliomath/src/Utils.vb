''' <summary>
''' Range helpers; every overload throws ArgumentException when min exceeds max.
''' </summary>
Public NotInheritable Class Utils
    ''' <summary>
    ''' Wenn das Element zwischen min und max ist, wird true returnt; sonst false.
    ''' </summary>
    Public Shared Function Between(x As Integer, min As Integer, max As Integer) As Boolean
        If min > max Then
            Throw New ArgumentException("Der Min-Wert darf nicht größer sein als der Max-Wert.")
        End If
        ' Both bounds are inclusive: Between(5, 1, 5) is True.
        Return (x >= min) AndAlso (Not (x > max))
    End Function

    Public Shared Function Between(x As Double, min As Double, max As Double, delta As Double) As Boolean
        If min > max Then
            Throw New ArgumentException("Der Min-Wert darf nicht größer sein als der Max-Wert.")
        End If
        ' Delta widens both ends: Between(1.05, 0, 1, 0.1) is True.
        Return (x >= (min - delta)) AndAlso (x <= (max + delta))
    End Function

    ''' <summary>
    ''' Wenn das Element zwischen min und max ist, wird es returnt;
    ''' sonst min oder max, je nachdem was näher liegt.
    ''' </summary>
    Public Shared Function Range(x As Integer, min As Integer, max As Integer) As Integer
        If min > max Then
            Throw New ArgumentException("Der Min-Wert darf nicht größer sein als der Max-Wert.")
        End If
        ' Clamps into the range: Range(12, 0, 10) returns 10, and Range(-3, 0, 10) returns 0.
        Return System.Math.Max(System.Math.Min(x, max), min)
    End Function

    Public Shared Function Range(x As Double, min As Double, max As Double) As Double
        If min > max Then
            Throw New ArgumentException("Der Min-Wert darf nicht größer sein als der Max-Wert.")
        End If
        Return System.Math.Max(System.Math.Min(x, max), min)
    End Function
End Class
