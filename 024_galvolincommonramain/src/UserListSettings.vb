''' <summary>
''' Holds the switches and paths for reading a user list. Init resets them to defaults: both paths
''' become Nothing, rights decryption and ini reading are switched on, and the other flags are
''' switched off.
''' </summary>
Friend Class UserListSettings
    Public Property ReadUserRights As Boolean
    Public Property DatPath As String
    Public Property PoolPath As String
    <Obsolete()>
    Public Property CollectLoggedInUsers As Boolean
    Public Property DecryptRights As Boolean
    Public Property ReadUserIni As Boolean
    Public Sub Init()
        ReadUserRights = False
        DatPath = Nothing
        PoolPath = Nothing
        CollectLoggedInUsers = False
        DecryptRights = True
        ReadUserIni = True
    End Sub
End Class
