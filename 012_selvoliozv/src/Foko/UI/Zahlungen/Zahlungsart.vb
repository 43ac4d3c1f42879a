' Payment kinds numbered 0 to 3 in declaration order, Keine last.
Namespace Foko.UI.Zahlungen
Public Enum Zahlungsart

    Schuldner

    Schluessel

    Kosten

    Keine

End Enum
End Namespace
