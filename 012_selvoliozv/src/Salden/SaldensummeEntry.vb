' Holds one category's initial, paid and open amounts and derives the paid share as a percentage.
Namespace Salden
Public Class SaldensummeEntry
  Public Sub New()
    AnfaenglicherBetraege = 0
    GezahlteBetraege = 0
  End Sub

  Public Property AnfaenglicherBetraege As Double
  Public Property GezahlteBetraege As Double
  Public Property OffeneBetraege As Double

  Public ReadOnly Property ZahlungsquoteInProzent As Double
    Get
      ' A zero initial amount returns 0 instead of dividing.
      If AnfaenglicherBetraege = 0 Then Return 0

      Return 100.0 * GezahlteBetraege / AnfaenglicherBetraege
    End Get
  End Property
End Class
End Namespace
