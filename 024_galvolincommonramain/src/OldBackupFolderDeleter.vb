' Prunes old backup folders under a base directory. Delete lists the subfolders and turns each
' into a LogDirInfo through GetLogDirInfo, which holds a file-system creation date and a date
' parsed from the folder name. It drops folders whose name does not parse, sorts the rest newest
' first and always keeps the first alwaysAllowedCount. Of the remaining folders, it removes those
' older than deleteIfOlderThan. A failed deletion is logged and does not stop the loop.
Imports System.IO

Friend Class OldBackupFolderDeleter
    Implements IOldBackupsDeleter

    Dim alwaysAllowedCount As Integer
    Dim basePath As String
    Dim deleteIfOlderThan As TimeSpan
    Dim directoryUtil As IDirectoryUtil
    Dim backupFolderNameDateFormat As String
    Public Class LogDirInfo
        Public Property Path() As String
        Public Property FileSystemCreationDate() As Date
        Public Property FolderNameCreationDate() As Date
        Public Overrides Function ToString() As String
            Return "Path: " & Path & ", CreationDate: " & FileSystemCreationDate
        End Function
    End Class

    Public Sub New(ByVal basePath As String, ByVal backupFolderNameDateFormat As String, ByVal alwaysAllowedCount As Integer, ByVal deleteIfOlderThan As TimeSpan, ByVal directoryUtil As IDirectoryUtil)
        Me.basePath = basePath
        Me.backupFolderNameDateFormat = backupFolderNameDateFormat
        Me.alwaysAllowedCount = alwaysAllowedCount
        Me.deleteIfOlderThan = deleteIfOlderThan
        Me.directoryUtil = directoryUtil
    End Sub

    Public Sub Delete() Implements IOldBackupsDeleter.Delete
        Dim folders() As String = directoryUtil.GetDirectories(basePath)
        ' The count includes folders whose names will not parse, even though the query below
        ' filters them out.
        If folders.Length >= alwaysAllowedCount Then
            ' The sort key is the file-system date only when it is plausible (not a min or max
            ' sentinel and after 1900); otherwise it is the name date. Equal keys are ordered by
            ' the name date.
            Dim sortedFiles = From f In folders
                    Select d = GetLogDirInfo(f)
                    Where d.FolderNameCreationDate <> Date.MaxValue
                    Order By If(d.FileSystemCreationDate <> Date.MinValue.Date AndAlso
                                d.FileSystemCreationDate <> Date.MaxValue.Date AndAlso
                                d.FileSystemCreationDate.Year > 1900, d.FileSystemCreationDate, d.FolderNameCreationDate) Descending,
                             d.FolderNameCreationDate Descending
            ' With a keep count of 3, the three newest folders survive regardless of age.
            ' GetValidDate has no year-1900 check, so a very old file-system date counts as old
            ' here.
            Dim oldFiles = sortedFiles.Skip(alwaysAllowedCount).Where(Function(f) IsOlderThan(GetValidDate(f), deleteIfOlderThan))
            For Each file As String In From f In oldFiles Select f.Path
                Try
                    RAclsPublic.Instance.TryMonitorInLogFile("OldBackupFolderDeleter.Delete",
                                                     "Deleting old backup folder: " & file)
                    directoryUtil.Delete(file, True)
                Catch ex As Exception
                    RAclsPublic.Instance.TryMonitorInLogFile("OldBackupFolderDeleter.Delete", ex.ToString)
                End Try
            Next
        End If
    End Sub

    Private Shared Function IsOlderThan(ByVal dateValue As Date, ByVal ts As TimeSpan) As Boolean
        Return (Date.Now - dateValue) > ts
    End Function

    Private Function GetLogDirInfo(ByVal folderPath As String) As LogDirInfo

        ' Date.MaxValue marks a failed lookup. It is truncated to MaxValue.Date below, which is
        ' why the checks compare against that value.
        Dim fileSystemCreationTime As Date = Date.MaxValue
        Try
            fileSystemCreationTime = directoryUtil.GetCreationTime(folderPath)
        Catch ex As Exception
        End Try

        Dim nameCreationTime As Date = Date.MaxValue
        Try
            ' A Nothing provider makes ParseExact use the current culture, and the whole folder
            ' name must match the format.
            nameCreationTime = Date.ParseExact(Path.GetFileName(folderPath), backupFolderNameDateFormat, Nothing)
        Catch ex As Exception
        End Try

        ' Only the file-system date is cut to midnight; the name date keeps any time of day.
        Return New LogDirInfo() With {
            .Path = folderPath, .FileSystemCreationDate = fileSystemCreationTime.Date,
            .FolderNameCreationDate = nameCreationTime
        }
    End Function

    Private Function GetValidDate(ByVal dirInfo As LogDirInfo) As Date
        Return If(dirInfo.FileSystemCreationDate <> Date.MinValue.Date AndAlso
                  dirInfo.FileSystemCreationDate <> Date.MaxValue.Date, dirInfo.FileSystemCreationDate, dirInfo.FolderNameCreationDate)
    End Function

End Class
