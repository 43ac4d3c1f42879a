Namespace Aktenkonto
    ''' <summary>
    ''' Orders the case numbers of the posted case accounts ("1234/23-1") as AktenNr does: by year,
    ''' number and sub-case.
    ''' </summary>
    Public Class AktoFileNameComparer
        Implements IComparer(Of String)

        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            Return New AktenNr(x).CompareTo(New AktenNr(y))
        End Function
    End Class
End Namespace
