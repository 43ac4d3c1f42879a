''' <summary>
''' Aktualisiert eine Addresse.
''' </summary>
Public Interface IAddressUpdater

    ''' <summary>
    ''' Aktualisiert die angegebene Adresse und speichert diese.
    ''' </summary>
    ''' <param name="addressNr">Eindeutige Nummer der zu aktualisierenden Adresse.</param>
    ''' <param name="modifyAddress">Delegates, mittels denen die Änderungen der Adresse erfolgen können.</param>
    Sub UpdateAddress(addressNr As Integer, modifyAddress As Action(Of Adresse))

End Interface
