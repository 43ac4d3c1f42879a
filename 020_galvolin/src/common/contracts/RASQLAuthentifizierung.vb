Namespace common.contracts
''' <summary>
''' Dieser Enum beschreibt, welche Authentifizierungsart gegen den SQL-Server benötigt wird.
''' </summary>
Public Enum RASQLAuthentifizierung
    ''' <summary>
    ''' RASQLServer is 0, the value of an unset field.
    ''' </summary>
    RASQLServer
    RANTServer
    ' Names other parts use for the two kinds (the values 024 stores).
    Integrated = RANTServer
    IntegratedSecurity = RANTServer
    NTAuth = RANTServer
    nur_Integrated = RANTServer
    RAAUTH_SQL = RASQLServer
    rasqlauTrustedConnection = RANTServer
    SERVER = RASQLServer
    SQLAuthentifizierung = RASQLServer
    SQLServer = RASQLServer
    Windows = RANTServer
    Windows_Authentifizierung = RANTServer
    windows_sicherheit = RANTServer
    WindowsAuthentifizierung = RANTServer
End Enum
End Namespace
