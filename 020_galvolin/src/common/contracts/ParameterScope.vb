Namespace common.contracts
''' <summary>
''' Dieser Enum beschreibt, wie die SELVOLIO installiert ist. Wird die SELVOLIO am Zentralserver installiert, spricht man von einer zentralen, beim Arbeitsplatzrechner vom lokalen Installation.
''' </summary>
''' <remarks>Bei der Auto-Option wird versucht anhand der Server-/Datenbank-Verbindung zu ermitteln, ob sich die SELVOLIO in einer Zentralen- oder lokaler Installation befindet.</remarks>
Public Enum ParameterScope
    ''' <summary>
    ''' Auto is 0, so an unset field means Auto.
    ''' </summary>
    Auto
    Central
    Local
    ' Named by callers in other parts.
    _Default
    NotSet
    ps_Undefined
    UserAndGlobal
End Enum
End Namespace
