Namespace Financial

''' <summary>
''' Lookups in a special-rate table (SonderzinsEintrag rows sorted by ErsterTag) for the engines.
''' </summary>
Public NotInheritable Class ZinsHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' A copy of the table sorted by ErsterTag, closed by an entry on DateTime.MaxValue that keeps
    ''' the last rate, so every real entry has a successor that ends its period.
    ''' </summary>
    Public Shared Function ClearSonderzinsTabelle(sonderzinsTabelle As IList(Of SonderzinsEintrag)) As IList(Of SonderzinsEintrag)
        Dim result As List(Of SonderzinsEintrag) = sonderzinsTabelle.OrderBy(Function(x) x.ErsterTag).ToList()
        Dim letzterSatz As Double = If(result.Count = 0, 0.0, result(result.Count - 1).Zinssatz)
        result.Add(New SonderzinsEintrag(DateTime.MaxValue.Date, letzterSatz))
        Return result
    End Function

    ''' <summary>
    ''' Index of the entry in force on datum (the last one whose ErsterTag is on or before it);
    ''' -1 when the table has none.
    ''' </summary>
    Public Shared Function FindZinsIndex(sonderzinsTabelle As IList(Of SonderzinsEintrag), datum As Date) As Integer
        Dim result As Integer = -1
        For i As Integer = 0 To sonderzinsTabelle.Count - 1
            If sonderzinsTabelle(i).ErsterTag.Date <= datum.Date Then
                result = i
            End If
        Next
        Return result
    End Function

    ''' <summary>The rate of the entry in force on datum, 0 when there is none.</summary>
    Public Shared Function GetZinssatz(sonderzinsTabelle As IList(Of SonderzinsEintrag), datum As Date) As Double
        Dim index As Integer = FindZinsIndex(sonderzinsTabelle, datum)
        Return If(index < 0, 0.0, sonderzinsTabelle(index).Zinssatz)
    End Function

    ''' <summary>Applies schwelle as minimum or maximum rate; Unbekannt leaves the rate.</summary>
    Friend Shared Function RespectBorders(zinssatz As Double, schwelle As Double, minMax As Types.TMinMax) As Double
        Select Case minMax
            Case Types.TMinMax.Minimum
                Return System.Math.Max(zinssatz, schwelle)
            Case Types.TMinMax.Maximum
                Return System.Math.Min(zinssatz, schwelle)
            Case Else
                Return zinssatz
        End Select
    End Function

End Class

End Namespace
