' Brackets escape the keyword Global so it can name this namespace; the Consts class inside it
' declares no members.
Namespace [Global]
Friend Class Consts
End Class
End Namespace
