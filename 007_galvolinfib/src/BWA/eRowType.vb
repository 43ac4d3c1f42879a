' Row kinds of a BWA view, with explicit codes 0 to 8 that can be stored or compared as integers.
Namespace BWA
Public Enum eRowType
    rtUnknown = 0
    rtText = 1
    rtKonto = 2
    rtSumme = 3
    rtBerech = 4
    rtNewPage = 5
    rtHeadline = 6
    rtZwischensumme = 7
    rtUebertrag = 8

End Enum
End Namespace
