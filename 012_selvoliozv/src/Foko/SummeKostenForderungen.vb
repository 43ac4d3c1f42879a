' Holds three Decimal totals; the constructor calls Clear, so a new instance starts with all three
' at zero.
Option Strict On

Namespace Foko
Public Class SummeKostenForderungen
	Public Property KostenVerzinslich As Decimal
	Public Property KostenUnverzinslich As Decimal
	Public Property Kostenzinsen As Decimal

	Public Sub New()
        Clear()
	End Sub

	Public Sub Clear()
        KostenUnverzinslich = 0D
        KostenVerzinslich = 0D
        Kostenzinsen = 0D
	End Sub
End Class
End Namespace
