' Plain data holder for one result row: an Aktennummer, a PostkorbBenutzer number and a document
' count.
Namespace Data.Postkorb
Public Class EPKUser4AkteResultItem

    Public Property Akte As Aktennummer
    Public Property PostkorbBenutzer As Integer
    Public Property DocumentCount As Integer
End Class
End Namespace
