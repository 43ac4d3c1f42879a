' Active flag, path and name of a data pool, plus ToString.
Namespace common.ramain
Public Interface IDatenPoolInfo
    Property bAktiv As Boolean
    Property sPath As String
    Property sDatenPoolName As String
    Overloads Function ToString() As String
End Interface
End Namespace
