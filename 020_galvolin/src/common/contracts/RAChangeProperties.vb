Namespace common.contracts
<Flags()>
Public Enum RAChangeProperties As Short
    ''' <summary>
    ''' A zero member in a flags enum, so HasFlag with it is always true.
    ''' </summary>
    RANOT_ALLOW_CHANGE_PROPERTIES = &H0
    RAALLOW_CHANGE_PROPERTIES = &H1
    RAUSE_DISKFREESPACE_FROM_DIRECTORY = &H2
    RAIGNORE_SLIDER_OPTION = &H4
    ' Named by callers in other parts.
    AllChanges
    change
    ChangeOff
    ChangeOn
    Finished
    Locked
    NotChange
    Pending
    PlatzIniDat
    ' The flag that RARuntime's RADat setter reads and RAWriteDatDollarEx raises (bit 1).
    ProjectConfig = RAALLOW_CHANGE_PROPERTIES
    RAChangePropert_Clear = 15
    RAChangePropertiesNone
    RAChgGlobalRADAT
    RAChgNULL
    reset
    rpAllowed
    Unlocked
End Enum
End Namespace
