Namespace common.contracts
Public Enum RAAppearance As Integer
    ''' <summary>
    ''' Starts at 1; 0 has no name, so an unset field is neither appearance.
    ''' </summary>
    RAStandard = 1
    RAXP = 2
    ' Named by callers in other parts.
    LotusNotes
    MSWindows
End Enum
End Namespace
