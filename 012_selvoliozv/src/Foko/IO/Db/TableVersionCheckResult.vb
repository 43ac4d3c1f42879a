Namespace Foko.IO.Db
''' <summary>
''' Unknown is 0 and thus the default value. Reordering the members changes their numbers.
''' </summary>
Friend Enum TableVersionCheckResult

    Unknown

    Good

    ''' <summary>
    ''' Es fehlt mindestens eine Version für eine Tabelle
    ''' </summary>
    MissingVersions

    ''' <summary>
    ''' AutoUpdate ist nicht verfügbar
    ''' Clientversion befindet sich in inaktivem Status
    ''' </summary>
    ClientOutdated

    ''' <summary>
    ''' Eine Tabelle wurde bereits mit einer höheren Versionsnummer erzeugt,
    ''' oder ein Client-update wurde nicht wie vorgesehen vorgenommen.
    ''' </summary>
    WrongExecutionOrder

    ''' <summary>
    ''' Datenbank entspricht nicht dem erwarteten Zustand.
    ''' z.B., jemand hat manuell Tabellen entfernt.
    ''' </summary>
    Inconsistent
End Enum
End Namespace
