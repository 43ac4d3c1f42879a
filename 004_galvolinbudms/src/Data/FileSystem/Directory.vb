' Implements IDirectory by forwarding each call to System.IO.Directory or System.IO.DirectoryInfo,
' so code written against the interface works on the real file system. Methods that return
' file-system info wrap the .NET objects in the FileSystemInfo adapter. That adapter writes
' property changes straight back to disk. Exceptions from the .NET calls pass through unchanged.
Imports System.IO

Namespace Data.FileSystem
    Public Class Directory
        Implements IDirectory

        ''' <summary>
        ''' With recursive False, a directory that still has contents makes
        ''' System.IO.Directory.Delete throw IOException.
        ''' </summary>
        Public Sub Delete(path As String, recursive As Boolean) Implements IDirectory.Delete
            System.IO.Directory.Delete(path, recursive)
        End Sub

        Public Sub Delete(path As String) Implements IDirectory.Delete
            System.IO.Directory.Delete(path)
        End Sub

        Public Sub SetCreationTimeUtc(path As String, creationTime As Date) Implements IDirectory.SetCreationTimeUtc
            System.IO.Directory.SetCreationTimeUtc(path, creationTime)
        End Sub

        Public Sub SetLastAccessTimeUtc(path As String, lastAccessTimeUtc As Date) Implements IDirectory.SetLastAccessTimeUtc
            System.IO.Directory.SetLastAccessTimeUtc(path, lastAccessTimeUtc)
        End Sub

        Public Sub SetLastWriteTimeUtc(path As String, lastWriteTime As Date) Implements IDirectory.SetLastWriteTimeUtc
            System.IO.Directory.SetLastWriteTimeUtc(path, lastWriteTime)
        End Sub

        Public Sub SetFileSystemInfo(path As String, infos As IFileSystemInfo) Implements IDirectory.SetFileSystemInfo
            ' Setting properties on a DirectoryInfo writes them to the directory at once, so the
            ' object initializer alone applies the attributes and all three UTC times. The
            ' variable is never read again.
            Dim lDirInfo = New System.IO.DirectoryInfo(path) With {
                .Attributes = infos.Attributes,
                .CreationTimeUtc = infos.CreationTimeUtc,
                .LastAccessTimeUtc = infos.LastAccessTimeUtc,
                .LastWriteTimeUtc = infos.LastWriteTimeUtc
            }
        End Sub

        ''' <summary>
        ''' Implemented with Move, so newDirectoryName must be a full target path, not a bare name;
        ''' a different parent folder moves the directory as well.
        ''' </summary>
        Public Sub Rename(path As String, newDirectoryName As String) Implements IDirectory.Rename
            System.IO.Directory.Move(path, newDirectoryName)
        End Sub

        Public Sub SetAttributes(path As String, fileAttributes As FileAttributes) Implements IDirectory.SetAttributes
            ' Same write-through as in SetFileSystemInfo: assigning Attributes in the initializer
            ' updates the directory immediately.
            Dim lDirInfo As New System.IO.DirectoryInfo(path) With {
                .Attributes = fileAttributes
            }
        End Sub

        ''' <summary>
        ''' Directory.CreateDirectory also creates missing parent folders and succeeds when the
        ''' directory already exists, returning its info either way.
        ''' </summary>
        Public Function CreateDirectory(path As String) As IFileSystemInfo Implements IDirectory.CreateDirectory
            Return New FileSystemInfo(System.IO.Directory.CreateDirectory(path))
        End Function

        Public Function GetFiles(path As String, searchPattern As String, searchOption As System.IO.SearchOption) As String() Implements IDirectory.GetFiles
            Return System.IO.Directory.GetFiles(path, searchPattern, searchOption)
        End Function

        Public Function GetDirectories(path As String, searchPattern As String, searchOption As System.IO.SearchOption) As String() Implements IDirectory.GetDirectories
            Return System.IO.Directory.GetDirectories(path, searchPattern, searchOption)
        End Function

        Public Function Exists(path As String) As Boolean Implements IDirectory.Exists
            Return System.IO.Directory.Exists(path)
        End Function

        ''' <summary>
        ''' Checks for subdirectories of path that match searchPattern, not path itself. Any stops
        ''' at the first match because EnumerateDirectories is lazy, and a missing path throws
        ''' DirectoryNotFoundException.
        ''' </summary>
        Public Function Exists(path As String, searchPattern As String) As Boolean Implements IDirectory.Exists
            Return System.IO.Directory.EnumerateDirectories(path, searchPattern).Any
        End Function

        Public Function GetCreationTimeUtc(path As String) As Date Implements IDirectory.GetCreationTimeUtc
            Return System.IO.Directory.GetCreationTimeUtc(path)
        End Function

        Public Function GetLastAccessTimeUtc(path As String) As Date Implements IDirectory.GetLastAccessTimeUtc
            Return System.IO.Directory.GetLastAccessTimeUtc(path)
        End Function

        Public Function GetLastWriteTimeUtc(path As String) As Date Implements IDirectory.GetLastWriteTimeUtc
            Return System.IO.Directory.GetLastWriteTimeUtc(path)
        End Function

        Public Function GetAttributes(path As String) As FileAttributes Implements IDirectory.GetAttributes
            Return New System.IO.DirectoryInfo(path).Attributes
        End Function

        Public Function GetFileSystemInfo(path As String) As IFileSystemInfo Implements IDirectory.GetFileSystemInfo
            Return New FileSystemInfo(New System.IO.DirectoryInfo(path))
        End Function

        ''' <summary>
        ''' Each FileInfo found is wrapped in a FileSystemInfo adapter; searchOption decides whether
        ''' subfolders are searched too.
        ''' </summary>
        Public Function GetFilesInfos(Path As String, searchPattern As String, searchOption As System.IO.SearchOption) As IFileSystemInfo() Implements IDirectory.GetFilesInfos
            Dim files = New System.IO.DirectoryInfo(Path).GetFiles(searchPattern, searchOption)
            Return files.Select(Function(item) New FileSystemInfo(item)).ToArray()
        End Function

        ''' <summary>
        ''' Same as GetFilesInfos, but for the matching subdirectories.
        ''' </summary>
        Public Function GetDirectoriesInfos(path As String, searchPattern As String, searchOption As System.IO.SearchOption) As IFileSystemInfo() Implements IDirectory.GetDirectoriesInfos
            Dim files = New System.IO.DirectoryInfo(path).GetDirectories(searchPattern, searchOption)

            Return files.Select(Function(item) New FileSystemInfo(item)).ToArray()
        End Function
    End Class
End Namespace
