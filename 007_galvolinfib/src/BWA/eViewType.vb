Namespace BWA
''' <summary>
''' Steuert in verschiedenen Methoden und Funktionen die Farbgebung von Zeilen
''' </summary>
''' <remarks></remarks>
Public Enum eViewType
    ''' <summary>
    ''' Starts at 1, so an unset value of 0 matches no view type.
    ''' </summary>
    vtKurzfrist = 1
    vtVorjahr = 2
    vtEntwicklung = 3
    vtDreiJahr = 4
    vtEA = 5
    vtLiquiditaet = 6
End Enum
End Namespace
