' Loads and saves two interest rate tables, Basiszins and Korrentzins, each as SonderzinsEintrag
' entries.
Imports selvolio.math.Financial

Namespace Interest
Public Interface IInterestTableManager

    Function LoadBasiszinstabelle() As IEnumerable(Of SonderzinsEintrag)

    Function LoadKorrentzinstabelle() As IEnumerable(Of SonderzinsEintrag)


    Sub SaveBasiszinstabelle(table As IEnumerable(Of SonderzinsEintrag))

    Sub SaveKorrentzinstabelle(table As IEnumerable(Of SonderzinsEintrag))

End Interface
End Namespace
