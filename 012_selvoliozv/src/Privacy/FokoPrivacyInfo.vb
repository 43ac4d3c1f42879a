' Declares an empty class with no members in the Privacy namespace.
Namespace Privacy
    Public Class FokoPrivacyInfo
    End Class
End Namespace
