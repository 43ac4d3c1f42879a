''' <summary>
''' Adresstyp.
''' </summary>
<Flags>
Public Enum AdressTyp

    ''' <summary>
    ''' Adresstyp - Undefiniert
    ''' </summary>
    Undefiniert = 0

    ''' <summary>
    ''' Adresstyp - Normale Adresse
    ''' </summary>
    Normal = 1

    ''' <summary>
    ''' Adresstyp - Gerichtsort
    ''' </summary>
    Gerichtsort = 2

    ''' <summary>
    ''' Adresstyp - Offizielle Adressen (Gerichtsorte), as SELVOLIO.Central's GetAddresses_Officials reads them
    ''' </summary>
    [OF] = Gerichtsort

End Enum
