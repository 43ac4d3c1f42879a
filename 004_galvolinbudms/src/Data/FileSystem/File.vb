' Implements IFile by forwarding to System.IO.File, FileInfo and FileStream, so callers can work
' against the interface instead of the static .NET API. Most members are Overridable, which
' TransactionBasedFileOP uses to queue copies, moves and deletes instead of running them at once.
' Exceptions from the .NET calls pass through unchanged.
Imports System.IO
Imports System.Text

Namespace Data.FileSystem
    Friend Class File
        Implements IFile

        ''' <summary>
        ''' With overwrite False, an existing destination makes the copy throw IOException.
        ''' </summary>
        Public Overridable Sub Copy(sourceFileName As String, destFileName As String, overwrite As Boolean) Implements IFile.Copy
            System.IO.File.Copy(sourceFileName, destFileName, overwrite)
        End Sub

        Public Overridable Sub SetCreationTimeUtc(path As String, creationTime As Date) Implements IFile.SetCreationTimeUtc
            System.IO.File.SetCreationTimeUtc(path, creationTime)
        End Sub

        Public Overridable Sub SetLastAccessTimeUtc(path As String, lastAccessTimeUtc As Date) Implements IFile.SetLastAccessTimeUtc
            System.IO.File.SetLastAccessTimeUtc(path, lastAccessTimeUtc)
        End Sub

        Public Overridable Sub SetLastWriteTimeUtc(path As String, lastWriteTime As Date) Implements IFile.SetLastWriteTimeUtc
            System.IO.File.SetLastWriteTimeUtc(path, lastWriteTime)
        End Sub

        Public Overridable Sub SetAttributes(path As String, fileAttributes As FileAttributes) Implements IFile.SetAttributes
            System.IO.File.SetAttributes(path, fileAttributes)
        End Sub

        ''' <summary>
        ''' Assigning the properties of a new FileInfo writes the attributes and the three UTC times
        ''' to the file immediately; the object itself is not used afterwards.
        ''' </summary>
        Public Overridable Sub SetFileSystemInfo(path As String, infos As IFileSystemInfo) Implements IFile.SetFileSystemInfo
            Dim lFileInfo As New FileInfo(path) With {
                .Attributes = infos.Attributes,
                .CreationTimeUtc = infos.CreationTimeUtc,
                .LastAccessTimeUtc = infos.LastAccessTimeUtc,
                .LastWriteTimeUtc = infos.LastWriteTimeUtc
            }
        End Sub

        ''' <summary>
        ''' File.Move throws IOException when destPath already exists, so callers must remove the
        ''' target first.
        ''' </summary>
        Public Overridable Sub Move(sourcePath As String, destPath As String) Implements IFile.Move
            System.IO.File.Move(sourcePath, destPath)
        End Sub

        ''' <summary>
        ''' File.Delete does not throw when the file is missing, only when its directory cannot be
        ''' found or the file is in use or read-only.
        ''' </summary>
        Public Overridable Sub Delete(path As String) Implements IFile.Delete
            System.IO.File.Delete(path)
        End Sub

        Public Overridable Sub WriteAllText(path As String, contents As String, encoding As Encoding) Implements IFile.WriteAllText
            System.IO.File.WriteAllText(path, contents, encoding)
        End Sub

        Public Overridable Sub WriteAllBytes(path As String, contents As Byte()) Implements IFile.WriteAllBytes
            System.IO.File.WriteAllBytes(path, contents)
        End Sub

        ''' <summary>
        ''' FileMode.CreateNew makes this fail with IOException if the file exists, so it never
        ''' overwrites, unlike WriteAllBytes. A Nothing contents throws at contents.Length.
        ''' </summary>
        Public Sub CreateFile(path As String, contents As Byte()) Implements IFile.CreateFile
            Using lFileStrewam As New System.IO.FileStream(path, FileMode.CreateNew, FileAccess.Write)
                lFileStrewam.Write(contents, 0, contents.Length)
            End Using
        End Sub

        Public Function Exists(path As String) As Boolean Implements IFile.Exists
            Return System.IO.File.Exists(path)
        End Function

        ''' <summary>
        ''' Tests whether the directory path holds any file matching searchPattern; the lazy
        ''' enumeration stops at the first hit.
        ''' </summary>
        Public Overridable Function Exists(path As String, searchPattern As String) As Boolean Implements IFile.Exists
            Return System.IO.Directory.EnumerateFiles(path, searchPattern).Any
        End Function

        Public Overridable Function GetCreationTimeUtc(path As String) As Date Implements IFile.GetCreationTimeUtc
            Return System.IO.File.GetCreationTimeUtc(path)
        End Function

        Public Overridable Function GetLastAccessTimeUtc(path As String) As Date Implements IFile.GetLastAccessTimeUtc
            Return System.IO.File.GetLastAccessTimeUtc(path)
        End Function

        Public Overridable Function GetLastWriteTimeUtc(path As String) As Date Implements IFile.GetLastWriteTimeUtc
            Return System.IO.File.GetLastWriteTimeUtc(path)
        End Function

        Public Overridable Function GetAttributes(path As String) As FileAttributes Implements IFile.GetAttributes
            Return System.IO.File.GetAttributes(path)
        End Function

        Public Overridable Function GetFileSystemInfo(path As String) As IFileSystemInfo Implements IFile.GetFileSystemInfo
            Return New FileSystemInfo(New System.IO.FileInfo(path))
        End Function

        Public Overridable Function ReadAllText(path As String, encoding As Encoding) As String Implements IFile.ReadAllText
            Return System.IO.File.ReadAllText(path, encoding)
        End Function

        Public Overridable Function ReadAllBytes(path As String) As Byte() Implements IFile.ReadAllBytes
            Return System.IO.File.ReadAllBytes(path)
        End Function
    End Class
End Namespace
