''' <summary>
''' Reads and writes lists of clsWiederZahlung at a given file path, and creates that file, with the
''' writing and creating calls returning success.
''' </summary>
Public Interface iWiederkehrendeZahlungen

    Function lesewiederzahlung(ByVal aFilepath As String) As List(Of clsWiederZahlung)
    Function SchreibeWiederzahlung(ByVal aFilepath As String, ByVal lstWiederZahlung As List(Of clsWiederZahlung)) As Boolean
    Function AnlegenWZahlungFile(ByVal aFilePath As String) As Boolean

End Interface
