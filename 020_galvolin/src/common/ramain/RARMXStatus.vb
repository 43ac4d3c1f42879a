Namespace common.ramain
<Flags()>
Public Enum RARMXStatus
    ''' <summary>
    ''' RANORMX is 0, so test it by equality, not by HasFlag.
    ''' </summary>
    RANORMX = &H0                                    'kein RMX
    RARMX = &H1
    RARMXSELVOLIO_7 = &H8
    RARMXPERSONAL_DESKTOP_6 = &H10
    RARMXSELVOLIO_ONE_ACCESS_READ = &H20
    RARMXSELVOLIO_ONE_ACCESS_WRITE = &H40
    RARMXSELVOLIO_8_KM = &H80
    RARMXMY_SELVOLIO = &H100
    RARMXSELVOLIO_1 = &H200
End Enum

End Namespace
