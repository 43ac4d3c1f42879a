Namespace common.contracts
Public Enum RAColor As Integer
    ''' <summary>
    ''' RAALTERNATIVE_BACKCOLOR is 0, the value of an unset field.
    ''' </summary>
    RAALTERNATIVE_BACKCOLOR = 0
    RAINFODESK_BACKCOLOR = 1     'sonst Hell-Gelb
    ' Named by callers in other parts.
    raBackColor
    raInfoDeskBackColor
End Enum
End Namespace
