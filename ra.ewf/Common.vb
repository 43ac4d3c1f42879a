' Plain stand-in for the EWF service's module-user registry (a licence/seat server that is not here).
' Like any licence server stand-in it always refuses: no user is registered for any module.
Public Module Common

    ''' <summary>Service modules whose users the EWF service registers.</summary>
    Public Enum ServiceModules
        OCR
        Volltextsuche_E_Akte
    End Enum

    ''' <summary>
    ''' The users registered for a module as ";n;m;" (user numbers between semicolons). No EWF
    ''' service runs here, so the list is empty.
    ''' </summary>
    Public Function GetModuleUsers(ByVal serviceModule As ServiceModules) As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Asks the service to run the module for the users (";n;m;"). The stand-in registers no one, so
    ''' GetModuleUsers stays empty.
    ''' </summary>
    Public Sub StartModule(ByVal serviceModule As ServiceModules, ByVal sUsers As String)
    End Sub

    ''' <summary>Asks the service to stop the module for the users; nothing runs here to stop.</summary>
    Public Sub StopModule(ByVal serviceModule As ServiceModules, ByVal sUsers As String)
    End Sub

End Module
