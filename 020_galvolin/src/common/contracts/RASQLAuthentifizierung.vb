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
End Enum
End Namespace
