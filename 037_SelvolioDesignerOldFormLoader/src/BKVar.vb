''' <summary>
''' Holds shared placeholder names for field variables, each being its member name prefixed with
''' "_BK_". They are shared fields rather than constants, so other code can reassign them at
''' runtime.
''' </summary>
Class BKVar
    Public Shared AKTENKURZBEZEICHNUNG As String = "_BK_AKTENKURZBEZEICHNUNG"
    Public Shared AKTENNUMMER As String = "_BK_AKTENNUMMER"
    Public Shared ADRESSNUMMER As String = "_BK_ADRESSNUMMER"
    Public Shared ANREDE As String = "_BK_ANREDE"
    Public Shared BETREFF As String = "_BK_BETREFF"
    Public Shared SACHBEARBEITER As String = "_BK_SACHBEARBEITER"
    Public Shared DATUM As String = "_BK_DATUM"
    Public Shared ADRESSE As String = "_BK_ADRESSE"
    Public Shared USTNR As String = "_BK_USTNR"
    Public Shared RECHNUNGSNUMMER As String = "_BK_RECHNUNGSNUMMER"
    Public Shared DURCHWAHL As String = "_BK_DURCHWAHL"
End Class
