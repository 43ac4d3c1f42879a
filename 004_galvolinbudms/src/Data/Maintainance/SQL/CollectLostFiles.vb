' Extends the general lost-file collection by first unpacking day archives in each month
' directory. HandleMonthDirectory calls UnpackDayZips, which passes every two-digit zip to
' UnpackZip, and the base handling runs only when no stop was requested. UnpackZip tries the zip
' libraries in turn and, once an extraction checks out, moves the zip into the trash directory.
Imports System.IO
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain
Imports galvolin.common.razip.SharpZip
Imports galvolin.common.razip

Namespace Data.Maintainance.SQL
  <JobNameAttribute("CollectLostFiles")>
  Public Class CollectLostFiles
    Inherits General.CollectLostFiles

    ''' <summary>
    ''' The libraries are tried in this order, and a later one is used only when an earlier one
    ''' throws or leaves entries missing.
    ''' </summary>
    Private Shared _Zipper As AbstractZipper() = {New RAZip(), New SharpZipper()}

    Public Sub New(ByVal ds As DMSDocumentDataSourceBase)
      MyBase.New(ds)
    End Sub

    ''' <summary>
    ''' Returning True passes a stop request back to the caller and skips the base handling for this
    ''' directory.
    ''' </summary>
    Protected Overrides Function HandleMonthDirectory(ByVal subdir As String, ByVal progressArgs As General.CollectLostFiles.ProgressEventArgs, ByVal percentSubdirProgress As Integer) As Boolean
      If UnpackDayZips(subdir, progressArgs, percentSubdirProgress) Then
        Return True
      End If
      Return MyBase.HandleMonthDirectory(subdir, progressArgs, percentSubdirProgress)
    End Function

    Private Function UnpackDayZips(ByVal subdir As String, ByVal progressArgs As General.CollectLostFiles.ProgressEventArgs, ByVal percentSubdirProgress As Integer) As Boolean
      Dim zips As IEnumerable(Of String) = Directory.GetFiles(subdir, "??.zip", SearchOption.TopDirectoryOnly)
      ' The wildcard '??.zip' also matches names such as 'ab.zip'; Like with '#' keeps only
      ' digits, so '07.zip' passes and 'ab.zip' does not.
      zips = zips.Where(Function(file) Path.GetFileName(file).ToLower() Like "##.zip")
      Dim I As Integer = 0
      Dim args As New ProgressEventArgs()
      args.ProgressMax = zips.Count
      Dim tmpDir As String = String.Empty
      For Each file As String In zips
        I += 1
        args.ProgressCurrent = I
        UnpackZip(file, args)
        If ShouldStop() Then
          Return True
        End If
      Next
      Return False
    End Function

    Private Sub UnpackZip(ByVal zipFile As String, args As ProgressEventArgs)
      Dim targetPath As String = Path.GetDirectoryName(zipFile)
      Dim result As Boolean

      For Each zipper As AbstractZipper In _Zipper
        result = True

        args.InfoText = String.Format("Entpacke Datei {0}", DataSource.GetFilePath(zipFile, "", False, ""))
        OnFileProgress(args)
        If args.Cancel Then
          Cancel = True
        Else
          Try
            Dim allFiles As List(Of String) = zipper.GetFileList(zipFile)
            ' Entries that already exist beside the zip are skipped, so a repeated run extracts
            ' only what is missing.
            Dim files As List(Of String) = New List(Of String)(allFiles.Where(Function(item) Not File.Exists(Me.GetFilename(targetPath, item))))
            zipper.UnZip(files, zipFile, targetPath)
            ' Each extracted entry is checked on disk. Any missing entry marks this library as
            ' failed, and the loop moves on to the next library.
            For Each newFile As String In files
              If Not File.Exists(GetFilename(targetPath, newFile)) Then
                result = False
                Dim msg As String = String.Format("Die Datei {0} in der Datei {1} kann mit der Bibilothek {2} nicht entpackt werden", newFile, zipFile, zipper.GetType)
                OnErrorInfo(New ErrorEventArgs() With {.InfoText = msg})
              End If
            Next
            If result Then
              Exit For
            End If
          Catch ex As Exception
            result = False
            Dim msg As String = String.Format("Das Entpacken der Datei {0} mit der Bibliothek {1} ist fehlgeschlagen", zipFile, zipper.GetType)
            LogError(msg)
            LogError(ex)
            OnErrorInfo(New ErrorEventArgs() With {.InfoText = msg, .Exception = ex})
          End Try
        End If
      Next

      Try
        ' After a successful unpack the zip goes to the trash directory, whose path takes its
        ' drive letter from the first character of DMSArchivPath and mirrors the zip's relative
        ' path. An older trash copy is deleted, then the zip is copied and the original is
        ' deleted. Errors here are reported but not rethrown.
        If result Then
          Dim trashDir As String = DataSource.TrashDirectory(RARuntime.Instance.RAPlatz.sDatPath)
          trashDir = DataSource.DMSArchivPath.Substring(0, 1) & trashDir.Substring(1)
          Dim trashFile As String = trashDir.CombinePath(DataSource.GetFilePath(zipFile, "", False, ""))
          trashDir = Path.GetDirectoryName(trashFile)
          If Not Directory.Exists(trashDir) Then
            Directory.CreateDirectory(trashDir)
          End If
          galvolin.common.out.General.FileSystem.KillFile(trashFile, True)
          RAFileHelper.CopyFile(zipFile, trashFile)
          galvolin.common.out.General.FileSystem.KillFile(zipFile, False)
        End If
      Catch ex As Exception
        Dim msg As String = String.Format("Das Verschieben der Datei {0} ist fehlgeschlagen", zipFile)
        LogError(ex)
        OnErrorInfo(New ErrorEventArgs() With {.InfoText = msg, .Exception = ex})
      End Try
    End Sub


    Private Function GetFilename(zipPath As String, fileInZip As String) As String
      ' One leading separator is removed so the entry is joined under the zip's folder; for
      ' example, '\0001.tif' becomes '0001.tif'.
      If fileInZip.StartsWith(Path.DirectorySeparatorChar) Then
        fileInZip = fileInZip.Substring(1)
      End If
      Return zipPath.CombinePath(fileInZip)
    End Function

  End Class

End Namespace
