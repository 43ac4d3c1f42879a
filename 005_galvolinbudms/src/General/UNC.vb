' Turns a drive-letter path into a UNC path using the current user's mapped-drive entries in the
' registry, and tests paths for UNC form.
Imports System.IO
Imports Microsoft.Win32
Imports galvolin.common.ramain

Namespace General

    Public Class UNC
        ''' <summary>
        ''' Ricostruisce il path mappato in un path UNC
        ''' </summary>
        Public Shared Function ExpandToUNCPath(path As String) As String

            If (Not String.IsNullOrEmpty(path) AndAlso path.Length > 1 AndAlso path.Substring(1, 1).Equals(System.IO.Path.VolumeSeparatorChar)) Then

                Dim sSubKey As String = String.Format("Network\{0}", path.Substring(0, 1))

                Dim RegKey As RegistryKey = Nothing

                Try

                    RegKey = Registry.CurrentUser.OpenSubKey(sSubKey)
                    If RegKey IsNot Nothing Then
                        Dim remotePath As String = RANoNothing(RegKey.GetValue("RemotePath", String.Empty, RegistryValueOptions.None)).TrimStart()
                        If Not String.IsNullOrEmpty(remotePath) Then
                            ' The drive and colon are replaced, so "Z:\docs\a.txt" with RemotePath
                            ' "\\srv\share" becomes "\\srv\share\docs\a.txt". With no entry, the
                            ' path comes back unchanged.
                            path = remotePath & path.Substring(2)
                        End If
                    End If

                Finally
                    If RegKey IsNot Nothing Then
                        RegKey.Close()
                    End If
                End Try
            Else
                ' Empty input and paths without a drive letter, including UNC paths, return
                ' Nothing rather than the input.
                path = Nothing
            End If
            Return path

        End Function

        Public Shared Function IsUNCPath(path As String) As Boolean
            ' Checks for a leading double separator (\\). The path must not be Nothing.
            Return path.StartsWith(System.IO.Path.DirectorySeparatorChar & System.IO.Path.DirectorySeparatorChar)
        End Function
    End Class
End Namespace
