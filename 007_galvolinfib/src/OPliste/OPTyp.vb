Namespace OPliste
''' <summary>
''' Values are not in numeric order, and some combine bits. For example, 26 = 16 + 10, 48 = 16 + 32,
''' 11 = 10 + 1.
''' </summary>
Public Enum OPTyp
    optNormal = 0                   ' Normale Rechnung
    optVorschuss = 1
    optGutschrift = 10                  ' Gutschrift
    optGutschriftaufVorschuss = 11
    optBruttoNetto_Abzug = 4
    optSammelabrechnung = 16        ' Sammelabrechnung neu
    optGutschrift_Sammelabrechnung = 26     ' Gutschrift auf Sammelabrechnung neu, 
    optZeithonorar = 48
    optZwangsvollstreckung = 32     ' Zwangsvollstreckungsrechnung
    optVorschussforderung = 64      ' Vorschussforderung
    optmehrereBeteiligte = 128      'auch eine Gutschrift
End Enum
End Namespace
