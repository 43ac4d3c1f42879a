' VERSION_UNKNOWN = 0 is the default and VERSION_ names count up to VERSION_WINDOWS_10 = 12;
' caller-named ones continue at 13, so WIN10 is 14, not 12.
Namespace common.contracts
Public Enum RAWindowsVersion
    VERSION_UNKNOWN = 0
    VERSION_WINDOWS_95
    VERSION_WINDOWS_NT_40
    VERSION_WINDOWS_98
    VERSION_WINDOWS_98_SE
    VERSION_WINDOWS_2000
    VERSION_WINDOWS_ME
    VERSION_WINDOWS_XP
    VERSION_WINDOWS_XP_X64
    VERSION_WINDOWS_VISTA
    VERSION_WINDOWS_7
    VERSION_WINDOWS_8
    VERSION_WINDOWS_10
    ' Named by callers in other parts.
    OS_WIN8_SERVER
    WIN10
    WIN2000
    WIN64
    WIN7
    WIN70
    WIN8
    WIN95
    WIN98
    WIN98_SE
    WIN_ME
    Windows10
    Windows7
    WINNT4
    WINVISTA
    WINXP
    WINXP_x64
End Enum
End Namespace
