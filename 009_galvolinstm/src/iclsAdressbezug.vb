' Declares how address links are handled: Fill lists the links of one address, Add links two
' addresses by a Bezugsart, and ReorgAdd with ReorgSave forms a separate pair.
Option Strict Off
Option Explicit On

Public Interface iclsAdressbezug

    Function IsRequestAuthorized(ByVal EMailAddress As String, ByVal PoolPath As String) As Integer
    Function Fill(ByVal iSuchAdressnummer As Integer) As List(Of clsAdrbezugItem)
    ''' <summary>
    ''' bRemove defaults to False when the caller leaves it out.
    ''' </summary>
    Function Add(ByVal iAdressnummer As Integer, ByVal iBezugsadresse As Integer, ByVal Bezugsart As clsAdressbezug.eBezugsart, Optional ByVal bRemove As Boolean = False) As Boolean
    Function ReorgAdd(ByVal iAdressnummer As Integer, ByVal iBezugsadresse As Integer, ByVal Bezugsart As clsAdressbezug.eBezugsart) As Boolean
    Function ReorgSave() As Boolean
    Property NeuerDatenPath() As String

End Interface
