' Prepares, prunes and saves exported balances; LibFactory returns a file or database
' implementation.
Namespace Foko.IO
Public Interface ISaldenExport

    Function InitSalden(ByRef errorText As String) As Boolean

    Function DeleteSalden(daysBefore As Integer, ByRef errorText As String) As Boolean
    Function SaveSalden(statistik As Collections.Generic.IEnumerable(Of Forderungskonto), ByRef errorText As String) As Boolean

End Interface
End Namespace
