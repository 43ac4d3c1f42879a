' Lists search options, where Suche_TabUndButton 3 equals Suche_Button 1 plus Suche_Tab 2.
Partial Public Class WDMClass
    Public Enum EnumSuche
        Suche_Keine = 0
        Suche_Button = 1
        Suche_Tab = 2
        Suche_TabUndButton = 3
    End Enum

End Class
