''' <summary>
''' The change date is a DateTimeOffset, so dates saved in different time zones compare by instant.
''' </summary>
Friend Interface IInfoTextProvider

    ''' <summary>
    ''' Liefert die Info-Texte des Moduls 'Adressen' in einem Dictionary.
    ''' </summary>
    ''' <returns>Dictionary mit den Info-Texten.
    '''  Key: Eindeutiger Wert, der sich aus 'AdressStruktur.enumServicetype + Abfragegruppe + Abfrageschlüssel' ergibt.
    '''  Value: Info-Text. Bei NULL in der Datenbank soll hier 'vbNullString' zurückgegeben werden.
    ''' </returns>
    Function Read() As Dictionary(Of Integer, String)

    ''' <summary>
    ''' Gibt an, wann die Info-Texte zuletzt geändert wurden.
    ''' </summary>
    Function ReadDataLastChangedDate() As DateTimeOffset

End Interface
