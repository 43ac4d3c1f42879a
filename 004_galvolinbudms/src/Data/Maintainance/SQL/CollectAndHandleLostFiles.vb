' Handles the files reported by the inherited lost-file scan, one event at a time, either by
' registering each one as a new document in an E-Akte or by copying it into a trash folder. The
' constructor wires the base class's HandleLostFile event to HandleLostFileHandler. That handler
' parses the path through the data source into file-number parts and picks the action. A path that
' yields a positive running file number becomes a document record, and the other files in its
' group are deleted; otherwise the file is copied below the trash directory under its original
' relative path. A lock object serializes trash-folder creation, and a lock on the shared data
' source serializes record saving.
Imports galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase
Imports galvolin.bu.dms.Data.Maintainance.General
Imports galvolin.common.ramain

Namespace Data.Maintainance.SQL

    ''' <summary>
    ''' Attaches the job name and two dependency job names as attributes; the name string matches
    ''' _NAME.
    ''' </summary>
    <JobName("CollectAndHandleLostFiles")>
    <JobDependancy("InitDBNullFields")>
    <JobDependancy("CheckFilesInDatabase")>
    Public Class CollectAndHandleLostFiles
        Inherits CollectLostFiles

        Friend Const _NAME As String = "CollectAndHandleLostFiles"
        Private Shared _pattern As System.Text.StringBuilder
        Private _deleteFileSyncObj As New Object
        Private _shouldDelete As Boolean

        ''' <summary>
        ''' Possible outcomes for a lost file; HandleLostFileHandler only ever selects DeleteFile or
        ''' SaveToEAkte, and its Select Case acts on just those two.
        ''' </summary>
        Private Enum WhatToDo
            DeleteFile
            SaveToEAkte
            SaveAsLostFile
            Keep
        End Enum

        Public Overrides ReadOnly Property Name As String
            Get
                Return _NAME
            End Get
        End Property

        ''' <summary>
        ''' Subscribing in the constructor means every lost file the base class reports reaches
        ''' HandleLostFileHandler.
        ''' </summary>
        Public Sub New(ds As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase)
            MyBase.New(ds)

            AddHandler HandleLostFile, AddressOf CollectLostFiles_HandleLostFile
        End Sub

        Private Sub CollectLostFiles_HandleLostFile(sender As Object, e As CollectLostFiles.HandleLostFileEventArgs)
            HandleLostFileHandler(sender, e)
        End Sub

        ''' <summary>
        ''' Splits a lost file's path into the parts read below (sLfdAktenNr, sJahrgang, sUAkte,
        ''' sfPool, fp.ShortPool) using the job's data source.
        ''' </summary>
        Friend Function TestFilePattern(ByVal path As String) As DataSources.DMSDocumentDataSourceBase.tFilePartsEx
            Return DataSource.GetDMSFilePartsEx(path)
        End Function

        Private Sub HandleLostFileHandler(sender As Object, e As CollectLostFiles.HandleLostFileEventArgs)
            Tools.clsDebug().Trace("HandleLostFileHandler", e.LostFilePath)

            ' A cancelled event also cancels the whole job, and the file is then left untouched.
            If e.Cancel Then
                Me.Cancel = True
            End If

            If e.Cancel Then Return

            Try

                ' DeleteFile is the default, so a path without a positive running number, or one
                ' whose parsing throws before a choice is made, ends up copied to the trash.
                Dim what As WhatToDo = WhatToDo.DeleteFile
                Dim p As DataSources.DMSDocumentDataSourceBase.tFilePartsEx
                p = Me.TestFilePattern(e.LostFilePath)

                Dim akte As Aktennummer = Nothing
                Dim sPoolPath As String = String.Empty
                Try
                    ' Only a non-empty running number whose RAToInteger value is above zero leads
                    ' to an Aktennummer, built from that number, the year as Short and the
                    ' sub-file as Byte.
                    If Not String.IsNullOrEmpty(p.sLfdAktenNr) AndAlso p.sLfdAktenNr.RAToInteger > 0 Then
                        akte = New Aktennummer(p.sLfdAktenNr.RAToInteger, p.sJahrgang.RANoNothing.RAToShort, p.sUAkte.RANoNothing.RAToByte)
                        Dim pool As String = p.sfPool.RANoNothing.Trim
                        ' A non-empty ShortPool overrides the trimmed sfPool; with a pool,
                        ' PoolPath becomes the workstation data path joined with it, otherwise
                        ' PoolPath stays unset, which _SaveToEAkte later reports as an
                        ' unrecognised pool.
                        If Not String.IsNullOrEmpty(p.fp.ShortPool) Then pool = p.fp.ShortPool
                        If Not String.IsNullOrEmpty(pool) Then
                            sPoolPath = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.sDatPath, pool)
                            akte.PoolPath = sPoolPath
                            what = WhatToDo.SaveToEAkte
                        Else
                            what = WhatToDo.SaveToEAkte
                        End If
                    End If
                Catch ex As Exception
                    _tracer.logErr(ex)
                End Try

                ' Exceptions from either action, including the rethrow in _DeleteFile, land in the
                ' outer Catch below, which logs them and mirrors e.Cancel into the job.
                Select Case what
                    Case WhatToDo.DeleteFile
                        _DeleteFile(e, sPoolPath)
                    Case WhatToDo.SaveToEAkte
                        _SaveToEAkte(e, akte)
                End Select

            Catch ex As Exception
                _tracer.logErr(ex)

                If e.Cancel Then
                    Me.Cancel = True
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Copies the lost file into a trash directory, keeping its original relative path beneath
        ''' it, using a fresh default data source that the Using block disposes.
        ''' </summary>
        Private Sub _DeleteFile(e As CollectLostFiles.HandleLostFileEventArgs, sPoolPath As String)
            SyncLock _deleteFileSyncObj
                _shouldDelete = True
            End SyncLock

            Using ds As DataSources.DMSDocumentDataSourceBase = DataSources.DMSDocumentDataSourceBase.CreateNewDefaultDataSource()

                Dim sTrashDir As String
                ' An empty sPoolPath is passed to TrashDirectory unchanged; a non-empty one is
                ' replaced by the workstation's sPoolPath.
                If String.IsNullOrEmpty(sPoolPath) Then
                    sTrashDir = ds.TrashDirectory(sPoolPath)
                Else
                    sTrashDir = ds.TrashDirectory(RARuntime.Instance.RAPlatz.sPoolPath)
                End If

                Dim destFileName As String = StringExtensions.CombinePath(sTrashDir, e.OriginalRelativePath)
                Dim sUpperDir As String = System.IO.Path.GetDirectoryName(destFileName)
                ' Directory creation is locked so concurrent handlers creating the same folder
                ' tree do not collide.
                SyncLock _deleteFileSyncObj
                    If Not IO.Directory.Exists(sUpperDir) Then IO.Directory.CreateDirectory(sUpperDir)
                End SyncLock
                Try
                    ' File.Copy is called without overwrite, so an existing destination throws;
                    ' this empty Catch absorbs that and every other copy error, so the outer Catch
                    ' only sees failures from logging or setting Handled.
                    Try
                        IO.File.Copy(e.LostFilePath, destFileName)
                    Catch
                    End Try
                    LogInfo($"Datei ""{e.LostFilePath}"" wurde nach ""{destFileName}"" kopiert")
                    e.Handled = True
                Catch ex As Exception
                    _tracer.logErr(ex)
                    e.Handled = False
                    Throw
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' Moves a lost file into a .waisen folder under the archive's files subdirectory, adding a
        ''' folder per file number when an akte is given; slashes in the Akte(False) text become
        ''' underscores, e.g. "a/b" turns into the folder "a_b", and the original file name is
        ''' appended.
        ''' </summary>
        Private Sub _SaveAsLostFile(e As CollectLostFiles.HandleLostFileEventArgs, akte As Aktennummer)

            Dim ds As DataSources.DMSDocumentDataSourceBase = DataSource
            ' rename file and move to .waisen auf site of archiv
            Dim newFilePath As String = StringExtensions.CombinePath(StringExtensions.CombinePath(ds.DMSArchivPath, ds.ArchivFilesRelativeSubDir), ".waisen")
            If akte IsNot Nothing Then
                newFilePath = StringExtensions.CombinePath(StringExtensions.CombinePath(newFilePath, akte.Akte(False).Replace("/"c, "_"c)), System.IO.Path.GetFileName(e.LostFilePath))
            Else
                newFilePath = StringExtensions.CombinePath(newFilePath, System.IO.Path.GetFileName(e.LostFilePath))
            End If

            Tools.clsDebug().Trace("HandleLostFileHandler", $"File will be moved: ""{e.OriginalRelativePath}"" --> ""{newFilePath}""")

            System.IO.File.Move(e.LostFilePath, newFilePath)

            e.Handled = True

            ds = Nothing
        End Sub

        ''' <summary>
        ''' Creates a document record for the lost file, then deletes the group's other files
        ''' through the data source; akte must not be Nothing, which HandleLostFileHandler ensures
        ''' by choosing this path only after building one.
        ''' </summary>
        Private Sub _SaveToEAkte(e As CollectLostFiles.HandleLostFileEventArgs, akte As Aktennummer)

            Dim id As Integer = 0

            ' Locking the shared DataSource keeps saving and file deletion from overlapping with
            ' other handlers using the same object.
            SyncLock DataSource
                Using doc As New DMSDocument(DataSource)
                    doc.Akte = akte
                    doc.Dateiname = e.OriginalRelativePath
                    ' The file's last write time becomes the document date and also feeds the
                    ' dd.MM.yyyy date in the remark.
                    doc.Dokumentdatum = IO.File.GetLastWriteTime(e.LostFilePath)
                    doc.Bemerkung = $"Dokument vom {doc.Dokumentdatum:dd.MM.yyyy} zum Aktensachbearbeiter {akte.AktenSachbearbeiter.ToUpper}{System.IO.Path.GetExtension(e.LostFilePath)}"
                    doc.Quelle = DMSDocument.EnumQuelle.LostAndFound

                    doc.Save(True, False, True)
                    id = doc.RecordID
                    LogInfo($"Datei ""{e.LostFilePath}"" wurde nach als Datensatz ""{id}"" in die Datenbank gespeichert.")

                    ' FileGroup minus the lost file itself; Except is lazy and drops duplicates,
                    ' so each remaining path is deleted once.
                    Dim filesToDelete As IEnumerable(Of String) = e.FileGroup.Except({e.LostFilePath})
                    If Not filesToDelete.IsNullOrEmpty Then
                        LogInfo("***Zugehörige Versiondateien***")
                    End If
                    For Each disposiedFile In filesToDelete
                        doc.DataSource.DeleteFile(disposiedFile)
                        LogInfo($"Versiondatei ""{disposiedFile}"" wurde gelöscht.")
                    Next
                    If Not filesToDelete.IsNullOrEmpty Then
                        LogInfo(" ")
                    End If
                End Using
            End SyncLock

            ' Handled ends as False after the record is saved, whereas _DeleteFile sets it to
            ' True.
            e.Handled = False
            Dim msg As String = String.Empty
            If String.IsNullOrEmpty(akte.PoolPath) Then
                msg = " (Datenpool nicht erkannt)"
            End If
            msg = $"Datei ""{e.OriginalRelativePath}"" wurde in die E-Akte gespeichert (ID={id}){msg}"
            LogInfo(msg)
        End Sub
    End Class
End Namespace
