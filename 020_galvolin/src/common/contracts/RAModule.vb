' App_None = 0 is the default value; caller-named Keine and Zentral_Definitionen follow implicitly
' as 9 and 10.
Namespace common.contracts
Public Enum RAModule As Integer
    App_None = 0
    App_Default = 1

    App_RAEuroumrechner = 2
    App_RAInfodesk = 3
    App_RAKostentabelle = 4
    App_RAMain = 5
    App_RAMehrwertsteuerrechner = 6
    App_RATilgungsplan = 7
    App_RAWW2007 = 8
    ' Named by callers in other parts.
    Keine
    Zentral_Definitionen
End Enum
End Namespace
