' Works out the expenses attributable to an account's dunning-procedure dispute value through the
' injected Gebührenmanager. The result is zero when that value is not positive. A Nothing manager
' is rejected at construction.
Namespace Gebühr
Public Class FokoGebuehrenrechner
    Private ReadOnly _gebuehrenmanager As Gebührenmanager

    Public Sub New(gebuehrenmanager As Gebührenmanager)
        If gebuehrenmanager Is Nothing Then
            Throw New ArgumentNullException("gebuehrenmanager")
        End If
        _gebuehrenmanager = gebuehrenmanager
    End Sub

    Public Function GetBezahlteAuslagenMb(foko As Foko.Forderungskonto) As Double
        Dim bezahlteAuslagen As Double = 0

        If foko.Summe.StreitwertMahnbescheid > 0 Then
            bezahlteAuslagen = _gebuehrenmanager.GetRvgAuslagenAusStreitwert(foko, foko.Summe.StreitwertMahnbescheid, _gebuehrenmanager.GetDefaultBerechnungsgrundlage)
        End If
        Return bezahlteAuslagen
    End Function

End Class
End Namespace
