Namespace Aktenkonto
    ''' <summary>
    ''' The cost-sheet account of a case. clsAktoDel declares one while deleting a case account but
    ''' calls none of its members.
    ''' </summary>
    Public Class clsKoBlKo
    End Class
End Namespace
