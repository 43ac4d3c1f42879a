Namespace Financial

''' <summary>
''' IRundung for the engines: mathematisch rounds a 5 to the even digit, kaufmännisch away from
''' zero, 10 Cent to one decimal (kaufmännisch). Works in Decimal, so 2.675 stays 2.675.
''' </summary>
Friend Class Rundungsrechner
    Implements IRundung

    Public Function Runde(wert As Double, Optional nachkommastellen As Byte = 2,
                          Optional methode As TRundungsmethode = TRundungsmethode.rmKaufmaennisch) As Double Implements IRundung.Runde
        Select Case methode
            Case TRundungsmethode.rmMathematisch
                Return CDbl(System.Math.Round(CDec(wert), nachkommastellen, MidpointRounding.ToEven))
            Case TRundungsmethode.rmKaufmaennisch
                Return CDbl(System.Math.Round(CDec(wert), nachkommastellen, MidpointRounding.AwayFromZero))
            Case TRundungsmethode.rm10Cent
                Return CDbl(System.Math.Round(CDec(wert), 1, MidpointRounding.AwayFromZero))
            Case Else
                Throw New ArgumentException("Unbekannte Rundungsmethode: " & methode.ToString())
        End Select
    End Function

End Class

End Namespace
