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
    ' Named by callers in other parts.
    Integrated
    IntegratedSecurity
    NTAuth
    nur_Integrated
    RAAUTH_SQL
    rasqlauTrustedConnection
    SERVER
    SQLAuthentifizierung
    SQLServer
    Windows
    Windows_Authentifizierung
    windows_sicherheit
    WindowsAuthentifizierung
End Enum
End Namespace
