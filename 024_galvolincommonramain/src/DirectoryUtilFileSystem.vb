' Passes the IDirectoryUtil calls straight to System.IO, so code written against the interface can
' work on the real file system.
Imports System.IO

''' <summary>
''' Wraps System.IO.Directory and System.IO.DirectoryInfo
''' </summary>
Class DirectoryUtilFileSystem
    Implements IDirectoryUtil

    Public Function GetDirectories(path As String) As String() Implements IDirectoryUtil.GetDirectories
        Return Directory.GetDirectories(path)
    End Function

    Public Function GetCreationTime(path As String) As Date Implements IDirectoryUtil.GetCreationTime
        Dim d As New DirectoryInfo(path)
        Return d.CreationTime
    End Function

    ''' <summary>
    ''' With recursive False, Directory.Delete throws if the directory is not empty.
    ''' </summary>
    Public Sub Delete(path As String, recursive As Boolean) Implements IDirectoryUtil.Delete
        Directory.Delete(path, recursive)
    End Sub
End Class
