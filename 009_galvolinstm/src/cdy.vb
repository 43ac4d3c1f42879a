''' <summary>
''' The suite's coder of protected address lines ("&lt;CN&gt;" lines) and of text in the full-text search.
''' Stand-in: the product hides these strings from a reader, so no coder is written here; each call throws.
''' </summary>
Public Class cdy
    Public Property RAErrorText As String = String.Empty

    Public Function abc(text As String, schluessel As String) As String
        Throw New NotSupportedException("cdy.abc: the coding of protected address data is not part of this build.")
    End Function

    Public Function xyz(text As String, schluessel As String, Optional mitPruefung As Boolean = False) As String
        Throw New NotSupportedException("cdy.xyz: the coding of protected address data is not part of this build.")
    End Function
End Class

''' <summary>
''' The suite's coder of the account data sent to the online services.
''' Stand-in: the product hides these strings from a reader, so no coder is written here; each call throws.
''' </summary>
Public Class CmeinungSecur
    Public Function abc(text As String, schluessel As String) As String
        Throw New NotSupportedException("CmeinungSecur.abc: the coding of account data is not part of this build.")
    End Function

    Public Function xyz(text As String, schluessel As String, Optional mitPruefung As Boolean = False) As String
        Throw New NotSupportedException("CmeinungSecur.xyz: the coding of account data is not part of this build.")
    End Function
End Class
