' Formats Double and Decimal values as grouped number strings with a fixed number of decimals and
' an optional unit suffix. The InEuro overloads take the current user's currency sign from
' RARuntime and pass it to the matching InUnit overload.
Namespace Core
Public Module OutputUtils

    <Runtime.CompilerServices.Extension()>
    Public Function InUnit(ByVal value As Double, ByVal decimals As Integer, ByVal unit As String) As String

        ' The base format groups thousands and has no decimals, so decimals of zero or less round
        ' to a whole number. A value of 2 gives "#,0.00", which turns 1234.5 into 1,234.50 using
        ' the culture's separators.
        Dim lFormat As String = "#,0"

        If decimals > 0 Then
            lFormat = String.Format("{0}.{1}", lFormat, New String("0"c, decimals))
        End If

        If Not String.IsNullOrEmpty(unit) Then
            ' ChrW(160) is a non-breaking space, so the number and the unit stay on one line; a
            ' null or empty unit returns the number alone.
            Return String.Format("{0}{1}{2}", value.ToString(lFormat), ChrW(160), unit)
        Else
            Return value.ToString(lFormat)
        End If

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function InEuro(ByVal value As Double, Optional ByVal decimals As Integer = 2) As String

        ' If the sign setting is Nothing, ?.Trim yields Nothing and InUnit takes its branch
        ' without a unit.
        Return InUnit(value, decimals, galvolin.common.ramain.RARuntime.Instance.RABenutzer.sEuroZeichen?.Trim)

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function InUnit(ByVal value As Decimal, ByVal decimals As Integer, ByVal unit As String) As String

        Dim lFormat As String = "#,0"

        If decimals > 0 Then
            lFormat = String.Format("{0}.{1}", lFormat, New String("0"c, decimals))
        End If

        If Not String.IsNullOrEmpty(unit) Then
            Return String.Format("{0}{1}{2}", value.ToString(lFormat), ChrW(160), unit)
        Else
            Return value.ToString(lFormat)
        End If

    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function InEuro(ByVal value As Decimal, Optional ByVal decimals As Integer = 2) As String

        Return InUnit(value, decimals, galvolin.common.ramain.RARuntime.Instance.RABenutzer.sEuroZeichen?.Trim)

    End Function

End Module
End Namespace
