' Row kinds in an interest calculation report, None being 0.
Namespace Interest
Public Enum RowTypeInterest
    None
    Rubrum
    TabellenUeberschrift
    TabellenEintrag
    TabellenSumme
    Zusammenfassung
End Enum
End Namespace
