' Pairs an amount with its VAT (MwSt) share, both as Decimal.
Namespace Aktenkonto
Public Structure BetragMwSt
    Public Betrag As Decimal
    Public MwSt As Decimal
End Structure
End Namespace
