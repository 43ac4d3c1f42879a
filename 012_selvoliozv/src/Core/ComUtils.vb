' Reads Outlook's version string through late-bound COM automation, and returns an empty string if
' that fails.
Namespace Core
Public Module ComUtils
    Public Function GetOutlookVersion() As String
        Dim result As String
        Try
            result = CreateObject("Outlook.Application").Version
            Return result
        Catch ex As Exception

        End Try
        Return String.Empty
    End Function
End Module
End Namespace
