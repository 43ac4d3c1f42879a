Namespace common.contracts
Public Enum RAPlatform
    ''' <summary>
    ''' Starts at 1; 0 has no name.
    ''' </summary>
    WINDOWS_31 = 1
    WINDOWS_95 = 2
    WINDOWS_NT = 3
    WINDOWS_98 = 4
    WINDOWS_NT_5 = 5
    ' Named by callers in other parts.
    WIN2003
    WIN32s
    WIN95
    WIN98
    WINNT
End Enum
End Namespace
