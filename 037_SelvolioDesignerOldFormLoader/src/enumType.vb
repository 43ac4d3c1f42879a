Friend Enum enumModus
    Editieren = 0
    DatenEingabe = 1
    TabStop = 2
End Enum

''' <summary>
''' Numbers are explicit and not contiguous, and UStNr = 23 follows Durchwahl = 24, so code that
''' stores or compares the integer relies on each value staying as written.
''' </summary>
Public Enum enumType
    Variable = 0
    Aktenkurzbezeichnung = 1
    Aktennummer = 3
    Anrede = 4
    Betreff = 5
    Sachbearbeiter = 6
    Datum = 7
    Adresse1 = 10
    Adresse2 = 12
    Rechnungsnummer = 14
    Durchwahl = 24
    UStNr = 23

    SB_77 = 77 'Sachbearbeiter Freitexte
    SB_78 = 78
    SB_79 = 79
    BT_81 = 81 'Betreff Freier Betreff
    BT_82 = 82
    BT_83 = 83
    BT_84 = 84
    BT_85 = 85
    BT_86 = 86
    BT_87 = 87
    BT_88 = 88
    BT_89 = 89
    BT_90 = 90
    BT_91 = 91
    BT_92 = 92
    BT_93 = 93
    BT_94 = 94
    BT_95 = 95
    BT_96 = 96
    BT_97 = 97
    BT_98 = 98
    BT_99 = 99
    '=> Neuer
    CheckBox = 100
    Text = 800  'TEXT, der nicht geändert werden kann, und nicht umgebrochen wird.
    BarCodeAktennummer = 999 'Barcode mit Aktennummer/PB99
    LineVert = 1000   'Linie
    LineHoriz = 1001
    Line = 1002
    Rectangle = 1003
    Picture = 1004
    Circle = 1007
End Enum

Public Enum enumVarType
    [String] = 0
    CheckBox = 1
End Enum
