Namespace common.contracts
''' <summary>
''' Dieser Enum beschreibt, welsches UI geladen wird (Klassisches oder AlternativeMenueUI).
''' </summary>
<Flags()>
Public Enum RAUI As Short
    ''' <summary>
    ''' Flags enum without a zero member: 0 means no UI bit and has no name.
    ''' </summary>
    RAUISTANDARD = &H1                          'Klassisches 3-Spalten-Menue-UI
    RAUIALTERNATIVE_TILES = &H2                 'Tilesmenue UI
    RAUIMENUE_3COLUMNS = &H4                    '3-Spalten-Menue
    ' Named by callers in other parts.
    Anwendungsmodul
    Euro
    EuroInaktiv
End Enum
End Namespace
