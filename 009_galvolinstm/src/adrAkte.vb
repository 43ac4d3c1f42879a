''' <summary>One case file that an address takes part in (AdrInAkte.colAkten, sub file lists of XPAktenNr).</summary>
Public Class adrAkte
    ''' <summary>
    ''' The string properties start as String.Empty, so they read as empty rather than Nothing until
    ''' set otherwise.
    ''' </summary>
    Public Property Akte As String = String.Empty
    Public Property Aktenbezug As String = String.Empty
    Public Property Aktenart As String = String.Empty
    Public Property Aktenkurzbezeichnung As String = String.Empty
    Public Property Aktenlangbezeichnung As String = String.Empty
    Public Property Aktenkennzeichen As String = String.Empty
    Public Property KorrKennzeichen As String = String.Empty
    Public Property Referat As String = String.Empty
    Public Property SB As String = String.Empty
    ''' <summary>
    ''' Adresse, Anlagedatum and Ablagedatum are typed Object and start as Nothing; Adrrel_ID and
    ''' Unterakte start at 0.
    ''' </summary>
    Public Property Adresse As Object
    Public Property Adrrel_ID As Long
    Public Property Anlagedatum As Object
    Public Property Ablagedatum As Object
    Public Property Unterakte As Integer
End Class
