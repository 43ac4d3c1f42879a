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

End Module
