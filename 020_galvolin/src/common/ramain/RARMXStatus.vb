' Flags from RANORMX = 0 to RARMXSELVOLIO_1 = &H200, with no explicit member on &H2 or &H4;
' caller-named members count on from AddRMXStatus = 513, RARMXSELVOLIO_1 Or RARMX, to [Shared] =
' 531.
Namespace common.ramain
<Flags()>
Public Enum RARMXStatus
    RANORMX = &H0                                    'kein RMX
    RARMX = &H1
    RARMXSELVOLIO_7 = &H8
    RARMXPERSONAL_DESKTOP_6 = &H10
    RARMXSELVOLIO_ONE_ACCESS_READ = &H20
    RARMXSELVOLIO_ONE_ACCESS_WRITE = &H40
    RARMXSELVOLIO_8_KM = &H80
    RARMXMY_SELVOLIO = &H100
    RARMXSELVOLIO_1 = &H200
    ' Named by callers in other parts.
    AddRMXStatus
    cInstallKeine
    cPDFEmailExport
    cSelvoLio2000RunningInRMX
    cTouchByRMX
    GCLRMXSELVOLIO_6_KM_7_KM
    GCLRMXSELVOLIO_6_KM_8_KM
    GCLRMXSELVOLIO_6_KM_NET
    GCLRMXSELVOLIO_7_KM_8_KM
    GCLRMXSELVOLIO_7_KM_NET
    InitOK
    None
    RARMXSTATUS_Erledigt
    RAStart
    RIC_Main
    RM1Junior
    Rmx_1
    Server
    [Shared]
    ''' <summary>
    ''' eL8 repeats RARMXSELVOLIO_8_KM (&amp;H80) and eLJunior repeats RM1Junior (528).
    ''' </summary>
    eL8 = RARMXSELVOLIO_8_KM
    eLJunior = RM1Junior
End Enum

End Namespace
