' Simple holder pairing an integer ID with display text.
Namespace View

    Public Class TextIDPair

        Public Property ID As Integer
        Public Property Text As String

    End Class
End Namespace
