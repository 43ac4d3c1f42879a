Imports Microsoft.Win32

Public Class UNC

    ''' <summary>
    ''' Replaces mapped drive with UNC Path if mapped drive points to a network location
    ''' </summary>
    ''' <param name="path">A path or file with a drive letter that might point to a network address.</param>
    ''' <returns>The UNC path of the drive letter, the unchanged path if the drive letter doesn't point to a remote location, or nothing if no drive letter is found.</returns>
    Public Shared Function ExpandToUNCPath(ByVal path As String) As String
        ' check if a drive letter is found in path
        If (Not String.IsNullOrEmpty(path) AndAlso 1 < path.Length AndAlso path.Substring(1, 1).Equals(System.IO.Path.VolumeSeparatorChar)) Then
            Dim networkKey As String = String.Format("Network\{0}", path.Substring(0, 1))

            'Abfrage gegen Get and Networklaufwerke - Registry
            Dim key As RegistryKey = Nothing

            Try
                ' The key is Nothing when the letter has no mapping for the current user, which
                ' leaves the path unchanged.
                key = Registry.CurrentUser.OpenSubKey(networkKey)

                If (key IsNot Nothing) Then
                    ' cast remotePath Name to String and trim leading whitespace
                    Dim remotePathName As String = galvolin.common.ramain.StringExtensions.RANoNothing(CStr(key.GetValue("RemotePath", String.Empty, RegistryValueOptions.None))).TrimStart()

                    If (Not String.IsNullOrEmpty(remotePathName)) Then
                        ' Drops the drive letter and colon, so "Z:\docs\a.txt" with RemotePath
                        ' "\\server\share" becomes "\\server\share\docs\a.txt".
                        path = remotePathName & path.Substring(2)
                    End If
                End If
            Finally
                ' Closes the registry handle even if reading the value throws.
                If (key IsNot Nothing) Then
                    key.Close()
                End If
            End Try
        Else
            ' Paths without a drive letter, including empty ones, yield Nothing.
            path = Nothing
        End If

        Return path
    End Function

    Public Shared Function IsUNCPath(ByVal path As String) As Boolean
        ' Path must not be Nothing.
        Return path.StartsWith(System.IO.Path.DirectorySeparatorChar & System.IO.Path.DirectorySeparatorChar)
    End Function
End Class
