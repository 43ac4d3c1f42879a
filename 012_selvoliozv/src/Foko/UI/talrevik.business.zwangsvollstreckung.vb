' Small enums for several namespaces: balance list modes, the fee billing reason, protocol sort
' order and interest cycle kinds.
Namespace Foko.UI
Friend Enum SaldenMode
    Saldenliste
    ListeNichtBeschieden
    ListeMitVorschuss
    Summenliste
End Enum
End Namespace

Namespace Gebühr
Public Enum RechnungsAnlassEnum As Integer
    RvG = 0
End Enum
End Namespace

Namespace Protokoll

Public Enum SortCriterion
    Datum
    Aktennummer
End Enum
End Namespace

Namespace Core
Public Enum Zinszyklusart
    Unbekannt = 0
    Taeglich = 1
    Monatlich = 2
    Jaehrlich = 3
End Enum
End Namespace
