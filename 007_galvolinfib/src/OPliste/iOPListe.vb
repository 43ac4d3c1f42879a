' Open-item list contracts. IOpliste is one invoice row with amounts, dunning data, status and
' type. IOPTeil is a part record that repeats the dunning fields and the open amount per
' TeilsatzID. OPStatus holds the status codes.
Namespace OPliste
Public Interface IOPTeil
    Property RgNr() As Integer
    Property Adresse() As String
    Property Mahnstufe() As String
    Property LetzteMahnung() As String
    Property Mahnung1() As String
    Property Mahnung2() As String
    Property Empfart() As Byte
    Property TeilsatzID() As Integer

    Property BetragOffen() As Decimal
    Property Status() As OPStatus

End Interface
Public Interface IOpliste
    'mehrslotig
    Property RgNr() As String
    Property Akte() As String
    Property Aktenbezeichnung() As String
    Property SB() As String
    Property Ref() As String
    Property Adresse() As String
    Property Adressdaten() As String
    Property RgDatum() As String
    Property RgBetrag() As Decimal
    Property BetragOffen() As Decimal
    Property RGAuslagen() As Decimal
    Property AuslagenOffen() As Decimal
    Property Stornobetrag() As Decimal
    Property MwSt() As String
    Property Fälligkeit() As String
    Property Kennzeichen() As String
    Property Mahnstufe() As String
    Property LetzteMahnung() As String
    Property Mahnung1() As String
    Property Mahnung2() As String
    Property Empfart() As Byte
    Property TeilsatzID() As Integer
    ''' <summary>
    ''' RgNr and Akte are strings, so SortRGNr and SortAkte hold numeric copies for ordering; as
    ''' text, "10" would sort before "9".
    ''' </summary>
    Property SortRGNr() As Integer
    Property SortAkte() As Decimal

    Property Status() As OPStatus
    Property Typ() As OPTyp
    Property Abzugsbetrag() As Decimal

End Interface

''' <summary>
''' The codes are explicit and not contiguous, with 4, 5 and 7 unused; the negative values mark
''' Korrektur and an undefined state.
''' </summary>
Public Enum OPStatus
    nicht_definiert = -2
    Korrektur = -1      'vorführung
    offen = 0           '0
    deaktiviert = 1     '1            
    bezahlt = 2         '2               
    storniert = 3
    korrigiert = 6
    verrechnet = 8
End Enum
End Namespace
