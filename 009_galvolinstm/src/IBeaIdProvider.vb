''' <summary>
''' Liefert die BEAID für die abgefragte Adresse.
''' </summary>
Public Interface IBeaIdProvider

    ''' <summary>
    ''' Liefert die beaId für die abgefragte Adresse.
    ''' </summary>
    ''' <param name="addressId">Adressnummer</param>
    Function Read(ByVal addressId As Integer) As String

    ''' <summary>
    ''' Liefert die beaId für die abgefragten Adressen.
    ''' </summary>
    ''' <param name="addressIds">Adressnummer</param>
    Function Read(ByVal addressIds As IEnumerable(Of Integer)) As IReadOnlyDictionary(Of Integer, String)

End Interface
