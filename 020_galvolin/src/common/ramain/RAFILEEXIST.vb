Namespace common.ramain
' Result of RARuntime.RAFileExist (CInt of a Boolean: -1 when the file exists).
Public Enum RAFILEEXIST
    FILEDOESNOTEXIST = 0
    FILEEXISTS = -1
End Enum

' Status bits of the remote services that RARuntime.RARMXStatus carries beside RARMXStatus.
Public Class clsRMXState
    Public Enum raEnumRMXStatus
        eEBrief = &H400
    End Enum
End Class
End Namespace
