Namespace common.ramain
Public Enum ActiveUserType
    ''' <summary>
    ''' Starts at 1; 0 has no name.
    ''' </summary>
    SELVOLIO = 1
    DICTANET = 2
    WW_INTERFACE = 3
    DRAGON_DICTATE = 4
    ' Named by callers in other parts.
    eAUTypeDD
    eAUTypeDNT
    eAUTypeRA
    eAUTypeWW
End Enum
End Namespace
