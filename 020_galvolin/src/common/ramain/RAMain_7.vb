Namespace common.ramain
<Flags()>
Public Enum RAOProduct
    ''' <summary>
    ''' NONE is bit 1, not zero, so it combines with other products.
    ''' </summary>
    NONE = &H1
    RECHERCHE = &H2
    DGIIABO = &H4
    ARKOMMENTARABO = &H8
    SELVOLIOMOBILE = &H10
End Enum
<Flags()>
Public Enum RALizenzStatus
    ''' <summary>
    ''' NORMAL is 0, so HasFlag(NORMAL) is true for every status.
    ''' </summary>
    RALIZENZ_STATUS_NORMAL = &H0
    RALIZENZ_STATUS_GEKUENDIGT = &H1
    RALIZENZ_STATUS_IN_ABWICKLUNG = &H2
    'Weitere im Zusammenhang mit abwicklungsvertraegen.
End Enum

Public Enum RAPROGRAMSTARTRESULTS As Integer
    RAPROGRAM_START_SUCCESS = 0     'Alles bestens
    RAPROGRAM_START_FAILED = 1      'SELVOLIO konnte nicht gestartet werden.
    RAPROGRAM_ALREADY_RUNS = 2      'Verweis auf die laufende SELVOLIO-Sitzung
    ' Named by callers in other parts.
    Already_Exist
    C_SUCCESS
    Ok
    RA_ProgramStartFailed
    RAPSR6_FILENICHTGEFUNDEN
    Start_Error
End Enum

End Namespace
