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
    change
    ChangeOff
    ChangeOn
    Finished
    Locked
    Pending
    PlatzIniDat
    ' The flag that RARuntime's RADat setter reads and RAWriteDatDollarEx raises (bit 1).
    ProjectConfig = RAALLOW_CHANGE_PROPERTIES
    ' The flag the RAclsPlatz setters test; 012's LicenceManager sets NotChange while it points the pool at the
    ' data path for a moment, and AllChanges after.
    rpAllowed = RAALLOW_CHANGE_PROPERTIES
    NotChange = RAALLOW_CHANGE_PROPERTIES
    AllChanges = RAALLOW_CHANGE_PROPERTIES
    RAChangePropert_Clear = 15
    RAChangePropertiesNone
    RAChgGlobalRADAT
    RAChgNULL
    reset
    Unlocked
End Enum
End Namespace
