' Groups Decimal balance totals with a per-key clsSaldenMwSt list and a BetragMwSt value, and
' holds data only, with no logic.
Namespace Aktenkonto
Public Class clsSalden
    Public dGesamt As Decimal
    Public dAuslagen As Decimal
    Public dGebuehren As Decimal
    Public dFremdgeld As Decimal
    Public dVorschussrng As Decimal
    Public dGebUmsatz As Decimal
    Public dOffen As Decimal
    Public lstGebuehrenMwSt As New List(Of clsSaldenMwSt)
    Public dGebStorno As Decimal
    Public GebAbrech As BetragMwSt
End Class
End Namespace
