''' <summary>
''' Mit Hilfe dieser Schnittstelle werden mehrere Adressen gelesen.
''' Die Suche erfolgt nach Adressart.
''' </summary>
Public Interface IAdressenMassenLeser

    ''' <summary>
    ''' Liefert die Adressen vom angegebenem Typ.
    ''' </summary>
    ''' <param name="adressTyp">Gibt den Typ der zu lesenden Adressen an.</param>
    ''' <returns>Adressen</returns>
    Function GetAdressen(Optional ByVal adressTyp As AdressTyp = AdressTyp.Normal) As IList(Of Adresse)

End Interface
