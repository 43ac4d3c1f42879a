''' <summary>
''' Callers inside the namespace selvolio (selvolio.zv) write Math.Min and the like; there Math
''' names this namespace, so its functions hand on to System.Math.
''' </summary>
Public Module MathFunctions
    Public Function Min(a As Double, b As Double) As Double
        Return System.Math.Min(a, b)
    End Function
    Public Function Min(a As Integer, b As Integer) As Integer
        Return System.Math.Min(a, b)
    End Function
    Public Function Min(a As Decimal, b As Decimal) As Decimal
        Return System.Math.Min(a, b)
    End Function
    Public Function Max(a As Double, b As Double) As Double
        Return System.Math.Max(a, b)
    End Function
    Public Function Max(a As Integer, b As Integer) As Integer
        Return System.Math.Max(a, b)
    End Function
    Public Function Max(a As Decimal, b As Decimal) As Decimal
        Return System.Math.Max(a, b)
    End Function
    ''' <summary>
    ''' Without a mode, System.Math rounds a midpoint to the even digit, so Round(2.5) gives 2 and
    ''' Round(3.5) gives 4; use the overload with a mode for AwayFromZero.
    ''' </summary>
    Public Function Round(a As Double, Optional digits As Integer = 0) As Double
        Return System.Math.Round(a, digits)
    End Function
    Public Function Round(a As Double, digits As Integer, mode As MidpointRounding) As Double
        Return System.Math.Round(a, digits, mode)
    End Function
    ''' <summary>
    ''' Decimal holds 2.675 exactly, so Round(2.675D, 2) gives 2.68 by the even rule, while the
    ''' Double 2.675 lies just below it and gives 2.67.
    ''' </summary>
    Public Function Round(a As Decimal, Optional digits As Integer = 0) As Decimal
        Return System.Math.Round(a, digits)
    End Function
    Public Function Round(a As Decimal, digits As Integer, mode As MidpointRounding) As Decimal
        Return System.Math.Round(a, digits, mode)
    End Function
    ''' <summary>
    ''' Floor goes toward negative infinity: Floor(-1.5) is -2, whereas Truncate gives -1.
    ''' </summary>
    Public Function Floor(a As Double) As Double
        Return System.Math.Floor(a)
    End Function
    Public Function Floor(a As Decimal) As Decimal
        Return System.Math.Floor(a)
    End Function
    Public Function Abs(a As Double) As Double
        Return System.Math.Abs(a)
    End Function
    Public Function Abs(a As Decimal) As Decimal
        Return System.Math.Abs(a)
    End Function
    ''' <summary>
    ''' System.Math.Abs throws OverflowException for Integer.MinValue, because its positive value
    ''' does not fit in an Integer.
    ''' </summary>
    Public Function Abs(a As Integer) As Integer
        Return System.Math.Abs(a)
    End Function
    Public Function Truncate(a As Double) As Double
        Return System.Math.Truncate(a)
    End Function
    ''' <summary>
    ''' Ceiling goes toward positive infinity: Ceiling(-1.5) is -1.
    ''' </summary>
    Public Function Ceiling(a As Double) As Double
        Return System.Math.Ceiling(a)
    End Function
    ''' <summary>
    ''' Sin and Cos take the angle in radians.
    ''' </summary>
    Public Function Sin(a As Double) As Double
        Return System.Math.Sin(a)
    End Function
    Public Function Cos(a As Double) As Double
        Return System.Math.Cos(a)
    End Function
End Module
