' Converts text between the system default code page and code page 850, and creates the Benutzer
' and Standard subfolders under a data directory.
Imports System.Text

Friend Class DatenPoolUtils


    ''' <summary>
    ''' Encodes with the default code page and decodes as 850, the reverse of ConvertTo850. Nothing
    ''' yields an empty string.
    ''' </summary>
    Friend Shared Function ConvertToAnsi(Value As String) As String
        If Not Value Is Nothing Then
            Return System.Text.Encoding.GetEncoding(850).GetString(System.Text.Encoding.Default.GetBytes(Value))
        Else
            Return ""
        End If
    End Function

    Friend Shared Function ConvertTo850(Value As String) As String
        If Not Value Is Nothing Then
            Return System.Text.Encoding.Default.GetString(System.Text.Encoding.GetEncoding(850).GetBytes(Value))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Does nothing if the base directory is missing; existing subfolders are left as they are.
    ''' </summary>
    Friend Shared Sub VerzeichnisseAnlagen(Value As String)
        If IO.Directory.Exists(Value) Then
            If Not IO.Directory.Exists(IO.Path.Combine(Value, "Benutzer")) Then
                IO.Directory.CreateDirectory(IO.Path.Combine(Value, "Benutzer"))
            End If
            If Not IO.Directory.Exists(IO.Path.Combine(Value, "Standard")) Then
                IO.Directory.CreateDirectory(IO.Path.Combine(Value, "Standard"))
            End If
        End If
    End Sub

End Class
