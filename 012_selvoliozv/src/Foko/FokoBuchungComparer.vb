' Sorts ClsFokoBuchung entries according to the SortMode passed to the constructor. In
' ByLaufendeNummer mode, entries are ordered by ascending LaufendeNummer, and equal numbers
' compare as equal.
Namespace Foko
  Friend Class FokoBuchungComparer
    Implements IComparer(Of ClsFokoBuchung)

    Enum SortMode
      ByLaufendeNummer
    End Enum

    Private _sortMode As SortMode

    Sub New(ByVal sr As SortMode)
      _sortMode = sr
    End Sub

    Public Function Compare(x As ClsFokoBuchung, y As ClsFokoBuchung) As Integer Implements IComparer(Of ClsFokoBuchung).Compare
      If _sortMode = SortMode.ByLaufendeNummer Then
        If x.LaufendeNummer < y.LaufendeNummer Then
          Return -1
        ElseIf x.LaufendeNummer > y.LaufendeNummer Then
          Return +1
        Else
          Return 0
        End If
      End If
      ' Any mode other than ByLaufendeNummer reports every pair as equal.
      Return 0
    End Function
  End Class
End Namespace
