' Extension methods that read an InterestValue's single limit rate as a minimum or a maximum,
' depending on its GrenzwertIndex.
Imports System.Runtime.CompilerServices

Namespace Interest.Extensions
  Public Module InterestValueExtensions

    <Extension>
    Public Function ZinssatzMinimum(ByVal interestValue As InterestValue) As Decimal?
      ' Any other index gives Nothing, so at most one of the two methods returns a rate.
      If (interestValue.GrenzwertIndex <> InterestValue.GrenzwertIndex_Enum.Mindestens) Then
        Return Nothing
      End If
      Return interestValue.ZinssatzGrenzwert
    End Function

    <Extension>
    Public Function ZinssatzMaximum(ByVal interestValue As InterestValue) As Decimal?
      If (interestValue.GrenzwertIndex <> InterestValue.GrenzwertIndex_Enum.Höchstens) Then
        Return Nothing
      End If
      Return interestValue.ZinssatzGrenzwert
    End Function
  End Module


End Namespace
