' Relocates every document record's main file and preview file into the archive's current
' directory pattern, and updates all records that share the same file along with it. Invoke sets
' up logging, and the Akte-level DoWork walks the sorted Akten, resuming after the sort key stored
' in an ini file. The per-Akte DoWork queries the records, and the per-document DoWork uses
' _SetMainFile, _SetPreviewFile and _Ersatzdatei to fill two record dictionaries and two file
' sets, then saves the records in one transaction. Newly copied files are removed again on
' rollback, while old files are deleted only after commit. Progress events share one cancel flag,
' and the data source's PoolPath and Modeflags are overwritten during the run and restored at the
' end.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Maintainance.General
Imports galvolin.bu.dms.Locks
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.out
Imports galvolin.common.ramain

Namespace Data.Maintainance.General

<JobNameAttribute("MoveFilesToNewFileSystemStructure")>
Public Class MoveFilesToNewFileSystemStructure
    Implements IMaintainanceJob
    Implements IProgress

#Region "--- Member Variables ---"
    ''' <summary>
    ''' Both sets contain the empty string, so a file name without an extension counts as a member.
    ''' </summary>
    Private Shared _TextExtensions As New HashSet(Of String) From {".doc", ".docx", ".rtf", ""}
    Private Shared _PreviewExtensions As New HashSet(Of String) From {".tif", ".tiff", ".pdf", ""} ' "" => kein Vorschaufile.
    ''' <summary>
    ''' Patterns for the VB Like operator used by IsFileInTemp; the leading and trailing asterisks
    ''' let the temp folder sit anywhere in a path, and both sides are lowercased before matching.
    ''' </summary>
    Private Shared _TempMasks As String() = New String() _
                                    {"*\Lokale Einstellungen\Temp\*", _
                                    "*\appdata\local\temp\*", _
                                    "*\Local Settings\temp\*"}
    ''' <summary>
    ''' Shared and captured once, when the type is first used, so every instance and every run in
    ''' the same process measures "future" from that same moment.
    ''' </summary>
    Private Shared _CurrentDate As DateTime = DateTime.Now
    ''' <summary>
    ''' File lock taken by TrySetLock after the single-instance lock succeeds; Unlock releases it
    ''' and sets it to Nothing.
    ''' </summary>
    Private _lock As FileLock
    Private Const _Logfile As String = "MoveFilesToNewFileSystemStructure.log"
    Private Const _LockFile As String = "MoveFilesToNewFileSystemStructure.lck"
    ''' <summary>
    ''' Cleared by CanExecute and read back by WhyCannotExecute.
    ''' </summary>
    Private _reason As String
    Private _dataSource As DataSources.DMSDocumentDataSourceBase
    Private Const REASON As String = "Dienst ist bereits durch einen anderen Prozess gesperrt"
    Private _logger As Logger
    Private _tracer As clsTraceNet
    Private _HandleFileLock As DMSSystemLock
    ''' <summary>
    ''' Single cancel flag shared by the Cancel property and all progress events; handlers set it
    ''' through e.Cancel, and the loops test it right after raising an event.
    ''' </summary>
    Private _Cancel As New SyncValue(Of Boolean)()
    Private _directoriesToCheck As HashSet(Of String)
    Private _directoriesToCheckSyncLock As Object = New Object()
#End Region

    ''' <summary>
    ''' Same text as the JobNameAttribute on the class and returned by Name.
    ''' </summary>
    Friend Const _NAME As String = "MoveFilesToNewFileSystemStructure"

    ''' <summary>
    ''' Raised before and after each document and again while a record is saved or a file copied;
    ''' the handler's e.Cancel feeds the shared cancel flag.
    ''' </summary>
    Public Event DocumentProgress As ProgressEventHandler
    ''' <summary>
    ''' Raised once per Akte with the same arguments that also go to Progress.
    ''' </summary>
    Public Event AktenProgress As ProgressEventHandler
    Public Event FileMovedProgress As InfoEventHandler
    Public Event ErrorInfo As ErrorEventHandler
    Public Event Progress As ProgressEventHandler Implements IProgress.Progress

#Region "--- IMaintainanceJob impl. ---"
    ''' <summary>
    ''' Always reports True and clears _reason, so WhyCannotExecute yields Nothing afterwards.
    ''' </summary>
    Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
        Get
            _reason = Nothing
            Return True
        End Get
    End Property

    Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
        Get
            Return "Umstrukturierung der AR-Dateistruktur"
        End Get
    End Property

    ''' <summary>
    ''' The result comes from DoWork, which returns True whenever it finishes without an exception,
    ''' including after a cancel.
    ''' </summary>
    Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
        Return Invoke()
    End Function

    Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
        Get
            Return _NAME
        End Get
    End Property

    Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
        Get
            Return _reason
        End Get
    End Property

    ''' <summary>
    ''' No named properties are supported: the getter always returns Nothing and the setter ignores
    ''' its input.
    ''' </summary>
    Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
        Return Nothing
    End Function

    Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty
    End Sub
#End Region

#Region "--- Konstruktur ---"
    ''' <summary>
    ''' The data source is the only input; DoWork temporarily overwrites its PoolPath and Modeflags
    ''' and restores them in its Finally block.
    ''' </summary>
    Public Sub New(ds As DataSources.DMSDocumentDataSourceBase)
        _dataSource = ds
    End Sub
#End Region

#Region "--- Zu überschreibende Methoden für Schnittstellen ---"
    ''' <summary>
    ''' Attached in TrySetLock; answering e.Cancel from the external stop check lets a user abort
    ''' while the single-instance lock is still being waited for.
    ''' </summary>
    Private Sub WaitingForLock(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        e.Cancel = ExternCalls.ShouldStopCurrentOperation(1)
    End Sub

    ''' <summary>
    ''' Ermittelt den Namen der Lockfile
    ''' </summary>
    Private Function GetLockFile() As String
        ' The "sperren" folder is created before the file name is appended, so FileLock always
        ' finds an existing directory.
        Dim lockFile As String = RARuntime.Instance.RAPlatz.LockFilePath.CombinePath("sperren")
        RARuntime.Instance.RACreatePath(lockFile)
        lockFile = lockFile.CombinePath(_LockFile)
        Return lockFile
    End Function

    ''' <summary>
    ''' Löst das DocumentProgress-Ereignis aus
    ''' </summary>
    Private Sub OnDocumentProgress(e As ProgressEventArgs)
        ' The current flag is copied into e before the event so handlers see an earlier cancel,
        ' and it is copied back afterwards so a handler can either set or clear it.
        e.Cancel = _Cancel.Value
        RaiseEvent DocumentProgress(Me, e)
        _Cancel.Value = e.Cancel
    End Sub

    ''' <summary>
    ''' Löst das AktenProgress-Ereignis aus
    ''' </summary>
    Private Sub OnAktenProgress(e As ProgressEventArgs)
        ' One arguments object serves both AktenProgress and the interface's Progress event, so a
        ' cancel set by a subscriber of either event is kept.
        e.Cancel = _Cancel.Value
        RaiseEvent AktenProgress(Me, e)
        RaiseEvent Progress(Me, e)
        _Cancel.Value = e.Cancel
    End Sub

    ''' <summary>
    ''' Löst das FileMovedProgress-Ereignis aus
    ''' </summary>
    Private Sub OnFilesMoved(e As InfoEventArgs)
        ' Information only; this event carries no cancel handling.
        RaiseEvent FileMovedProgress(Me, e)
    End Sub

    ''' <summary>
    ''' Löst ErrorInfo-Ereignis aus
    ''' </summary>
    Private Sub OnError(e As ErrorEventArgs)
        RaiseEvent ErrorInfo(Me, e)
    End Sub

#End Region

#Region "--- Invoke ---"
    Private Function Invoke() As Boolean
        ' The tracer has to exist before the logger, because the Catch below and every Log helper
        ' use it without a null check.
        Dim logFile As String = Tools.LogfilePath.CombinePath(_Logfile)
        _tracer = New clsTraceNet("MoveFilesToNewFSS")
        Try
            ' If the logger cannot be created, the failure is only traced; the Log helpers skip a
            ' missing logger, so the job still runs with tracing alone.
            _logger = New Logger(logFile)
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try

        Return DoWork()
    End Function
#End Region

    Private Function DoWork() As Boolean
        ' Saved so that the Finally block can restore the pool path and mode flags, which are
        ' changed for each Akte.
        Dim poolPath As String = _dataSource.PoolPath
        Dim modeFlags As DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum = _dataSource.Modeflags

        Try
            LogInfo("MoveFilesToNewFileSystemStructure: start ...")

            Dim lastAkteSortKey As String
            ' Resume file in the archive's data subdirectory; section CurrentTask, key
            ' LastAkteSortKey holds the sort key of the last Akte that finished.
            Dim lastAkteSortKeyFile As String = _dataSource.DMSArchivPath.CombinePath(_dataSource.DataArchivRelativeSubDir).CombinePath("MoveFilesToNewFSS.ini")
            lastAkteSortKey = RARuntime.Instance.RAGetProfile("CurrentTask", "LastAkteSortKey", "", lastAkteSortKeyFile)
            ' IgnorePool while listing the Akten, so every Akte with documents is found regardless
            ' of pool; the flags set afterwards drop IgnorePool for the per-Akte queries but keep
            ' deleted records and preview files.
            _dataSource.Modeflags = DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs Or DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum.IgnorePool Or DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum.IncludePreviewFile
            ' Ignore Pool-Flagge: Alle Sätze für diese Akte werden bearbeitet
            Dim akten As List(Of Aktennummer) = _dataSource.GetAktenWithDocuments()
            _dataSource.Modeflags = DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs Or DataSources.DMSDocumentDataSourceBase.ModeFlagsEnum.IncludePreviewFile
            If akten IsNot Nothing AndAlso akten.Count > 0 Then
                LogInfo("MoveFilesToNewFileSystemStructure: Sortiere Akten")
                ' Resumption depends on index position, so the list must come out in the same
                ' order on every run.
                akten.Sort()
                Dim neueAkten As IEnumerable(Of Aktennummer) = Nothing
                If Not String.IsNullOrEmpty(lastAkteSortKey) Then
                    LogInfo("MoveFilesToNewFileSystemStructure: Suche zuletzt bearbeitete Akte")
                    ' Example: sorted keys A, B, C, D with saved key B give idx 1, and Skip(2)
                    ' leaves C and D to process.
                    Dim idx As Integer = akten.FindIndex(Function(akte) akte.SortKey.Equals(lastAkteSortKey))
                    If idx > -1 Then
                        LogInfo("MoveFilesToNewFileSystemStructure: Suche zuletzt bearbeitete Akte: Index = " & idx)
                        neueAkten = akten.Skip(idx + 1)
                    Else
                        ' An unknown saved key leaves neueAkten as Nothing, so the whole list is
                        ' processed.
                        LogInfo("MoveFilesToNewFileSystemStructure: Suche zuletzt bearbeitete Akte: keine")
                    End If
                End If
                ' Also true when the saved key belongs to the last Akte: with D saved, idx 3 and
                ' Skip(4) is empty, so processing starts again from the first Akte.
                If neueAkten.IsNullOrEmpty Then
                    neueAkten = akten
                End If
                Dim result As Boolean = True
                ' One arguments object is reused for all Akten; ProgressCurrent advances only
                ' after an Akte has finished.
                Dim e As New ProgressEventArgs() With {
                                                .ProgressMax = neueAkten.Count,
                                                .DMSDocumentFields = New DMSDocumentFields()
                                                }

                LogInfo("MoveFilesToNewFileSystemStructure: Bearbeite Akten Anzahl=" & neueAkten.Count)
                For Each akte As Aktennummer In neueAkten
                    LogInfo("MoveFilesToNewFileSystemStructure: Bearbeite Akte ""{0}""", akte.Akte(False))
                    ' Queries and file paths for this Akte resolve against its own pool until the
                    ' next iteration or the Finally block resets the path.
                    _dataSource.PoolPath = akte.PoolPath
                    e.DMSDocumentFields.Akte = akte
                    OnAktenProgress(e)
                    ' A handler can cancel before the Akte is touched; in that case the resume key
                    ' is not advanced.
                    If _Cancel.Value Then Exit For
                    ' DoWork(akte) either returns True or throws, so an error ends the loop
                    ' through the Catch below rather than through result.
                    result = result And DoWork(akte)
                    If Not result Then
                        Exit For
                    End If
                    e.ProgressCurrent += 1
                    ' The key is stored after every finished Akte, so an Akte interrupted by an
                    ' exception is processed again in full on the next run.
                    lastAkteSortKey = akte.SortKey
                    RARuntime.Instance.RAPutProfile("CurrentTask", "LastAkteSortKey", lastAkteSortKey, lastAkteSortKeyFile)
                Next
            End If
        Catch ex As Exception
            ' The exception is logged and rethrown; the Finally block still restores the pool path
            ' and mode flags.
            LogError(ex)
            Throw
        Finally
            _dataSource.PoolPath = poolPath
            _dataSource.Modeflags = modeFlags
            LogInfo("MoveFilesToNewFileSystemStructure: beendet.")
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Hauptroutine für eine Akte
    ''' </summary>
    Private Function DoWork(akte As Aktennummer) As Boolean
        ' Returns True on every normal exit; errors are logged and rethrown, and the closing log
        ' line is written either way.
        LogInfo("DoWork In Pool={0}, Akte={1}", akte.PoolPath, akte.Akte(False))
        Try

            Using liste As New DMSDocumentList(_dataSource)
                ' QueryDocuments returns the number of records found; zero skips the first pass.
                If liste.QueryDocuments(akte) > 0 Then
                    Dim e As New ProgressEventArgs()
                    Dim result As Boolean = True
                    ' Separate document-level arguments, counted against this Akte's records only.
                    e.ProgressMax = liste.Count
                    ' For an Akte whose pool is not valid, Delete is called on the queried records
                    ' instead of migrating them.
                    If akte.IsPoolValid Then
                        For Each doc As DMSDocumentFields In liste
                            e.DMSDocumentFields = doc
                            ' The event is raised before and after each record, and the cancel
                            ' flag is tested at both points.
                            OnDocumentProgress(e)
                            If _Cancel.Value Then Exit For
                            ' DoWork(doc, e) returns True unless it throws, so in practice the
                            ' loop stops only on cancel or an exception.
                            result = result And DoWork(doc, e)
                            OnDocumentProgress(e)
                            If _Cancel.Value OrElse Not result Then
                                Exit For
                            End If
                            e.ProgressCurrent += 1
                        Next doc
                    Else
                        liste.Delete()
                    End If
                End If

                ' Second pass only with a debugger attached and no cancel: the Akte is queried
                ' again and its records are checked once more.
                If Debugger.IsAttached And _
                   Not Cancel Then
                    ' Prüfen, ob im pool vergessene Sätze zur Akte vorhanden sind
                    liste.Clear()
                    ' Alle Sätze mit der Akte an und für sich vergleichen, auch über die Pools hinweg
                    Dim cnt As Integer = liste.QueryDocuments(akte)
                    If cnt > 0 Then
                        ' erst mal alle rausfiltern, die richtig sortiert sind
                        Dim lst As New LinkedList(Of DMSDocumentFields)
                        For Each doc As DMSDocumentFields In liste
                            ' AndAlso binds tighter than OrElse, so a record qualifies when its
                            ' main file, or its preview file, is named, lies in the archive, does
                            ' not match the current pattern and exists.
                            If Not String.IsNullOrEmpty(doc.Dateiname) AndAlso _
                               DataSource.IstImArchiv(doc.Dateiname) AndAlso _
                               Not ARFileMatchesCurrentPattern(doc.Dateiname) AndAlso _
                               _dataSource.FileExists(doc.Dateiname) OrElse _
                               Not String.IsNullOrEmpty(doc.DateinameDruck) AndAlso _
                               DataSource.IstImArchiv(doc.DateinameDruck) AndAlso _
                               Not ARFileMatchesCurrentPattern(doc.DateinameDruck) AndAlso _
                               _dataSource.FileExists(doc.DateinameDruck) Then
                                ' Collected first and processed afterwards, so that the processing
                                ' does not run while liste is being enumerated.
                                lst.AddLast(doc)
                            End If
                        Next
                        ' ... und jetzt bearbeiten
                        For Each doc As DMSDocumentFields In lst
                            ' Nothing is passed as the arguments, so no document progress events
                            ' are raised; every use of e inside DoWork and GetNewFile checks for
                            ' Nothing first.
                            DoWork(doc, Nothing)
                        Next
                    End If
                End If
                Return True
            End Using
        Catch ex As Exception
            LogError(ex)
            Throw
        Finally
            LogInfo("DoWork Out Pool={0}, Akte={1}", akte.PoolPath, akte.Akte(False))
        End Try
    End Function

    ''' <summary>
    ''' Bearbeitung eines einzelnen Satzes
    ''' </summary>
    Private Function DoWork(ByVal document As DMSDocumentFields, ByVal e As ProgressEventArgs) As Boolean
        _tracer.funcIn("document.RecordID=" & document.RecordID)
        If document IsNot Nothing Then

            ' The two dictionaries, keyed by RecordID, hold each record at most once; records in
            ' the first are saved with Save(False, False, True) and those in the second with
            ' Save(False, True, True), and the helpers move records between them.
            ' files2deleteOnRollback holds newly created copies to remove if the save fails, and
            ' files2delete holds old files to remove after a commit.
            Dim documentsNeed2BSaved As New Dictionary(Of Integer, DMSDocumentFields)()
            Dim documentsNeed2BSavedWithCopyFiles As New Dictionary(Of Integer, DMSDocumentFields)()
            Dim files2deleteOnRollback As New HashSet(Of String)
            Dim files2delete As New HashSet(Of String)

            ' A record already flagged as deleted needs no file work: it is saved, and after the
            ' commit _RemoveDeletedDocuments deletes it for good.
            If document.Deleted Then
                ' Datensatz kann gelöscht werden, da Löschflag bereits gesetzt ist
                _tracer.logInfo("Datensatz ist zum Löschen markiert")
                documentsNeed2BSaved.Add(document.RecordID, document)
            Else

                _tracer.logInfo("Suche von mehrfachverweisen")

                Dim recordsShareFile As IEnumerable(Of DMSDocumentFields)
                ' Without a main file name the record stands alone; otherwise every record that
                ' references the same Dateiname is gathered, so that all of them move together.
                If String.IsNullOrEmpty(document.Dateiname) Then
                    recordsShareFile = New DMSDocumentFields() {document}
                Else
                    Using liste As New DMSDocumentList(_dataSource)
                        liste.QueryDocuments(document.Dateiname) ' Query muss gesetzt werden, da weitere Parameter für make Count übergeben werden (rekursionsvorgabe)
                        ' If the query returns nothing, the document itself is added, so the
                        ' helpers' First always has a record to work on.
                        If liste.Count = 0 Then
                            liste.Add(document)
                        End If
                        recordsShareFile = liste.Select(Function(item) item)
                    End Using
                End If

                _tracer.logInfo("Prüfe Hauptdokument")

                ' Returns the archive path without extension chosen for the main file, or Nothing;
                ' passing it on lets GetNewFile place the preview under the same base path with
                ' its own extension, for example X.docx and X.pdf.
                Dim fileARPattern As String = _SetMainFile(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, files2deleteOnRollback, e)

                _tracer.logInfo("Prüfe Vorschaudatei")

                _SetPreviewFile(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, files2deleteOnRollback, fileARPattern, e)

                ' Runs last, so it sees the first record's Dateiname and DateinameDruck as the
                ' earlier steps left them.
                _Ersatzdatei(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, e)

            End If

            ' Nothing is written when no step queued a change.
            If documentsNeed2BSaved.Any OrElse documentsNeed2BSavedWithCopyFiles.Any Then
                Dim removenow As Boolean = False
                Dim boolfilesMoved As Boolean = False
                ' Sätze speichern
                Using wconn As WriteConnection = New WriteConnection(DataSource)
                    _dataSource.BeginTransaction()
                    _tracer.logInfo("Speichern")
                    Try

                        For Each kvpDoc In documentsNeed2BSaved
                            Using docEmpty As New DMSDocument(_dataSource, kvpDoc.Value)
                                ' Any saved record carrying the Deleted flag triggers the final
                                ' delete once the commit has succeeded.
                                If docEmpty.Deleted Then
                                    removenow = True
                                End If
                                If e IsNot Nothing Then
                                    e.InfoText = "Dokument wird gespeichert"
                                    OnDocumentProgress(e)
                                End If
                                Try
                                    docEmpty.Save(False, False, True)
                                Catch ex As Exception
                                    ' The error event names the document being processed, which
                                    ' can differ from the sharing record whose save failed.
                                    OnError(New ErrorEventArgs With {.DMSDocumentFields = document, .InfoText = "Fehler beim Speichern in die Datenbank", .Exception = ex})
                                    Throw
                                End Try
                            End Using
                        Next
                        For Each kvpDoc In documentsNeed2BSavedWithCopyFiles
                            Using doc As New DMSDocument(_dataSource, kvpDoc.Value)
                                If doc.Deleted Then
                                    removenow = True
                                End If
                                If e IsNot Nothing Then
                                    e.InfoText = "Dokument wird gespeichert"
                                    OnDocumentProgress(e)
                                End If
                                Try
                                    doc.Save(False, True, True)
                                Catch ex As Exception
                                    OnError(New ErrorEventArgs With {.DMSDocumentFields = document, .InfoText = "Fehler beim Speichern in die Datenbank", .Exception = ex})
                                    Throw
                                End Try
                            End Using
                        Next
                        DataSource.Commit()
                        ' Set only after the commit, so old files are deleted only once the
                        ' database points at the new ones.
                        boolfilesMoved = True
                    Catch ex As Exception
                        DataSource.Rollback()
                        ' ggf. doppelte Dateien wieder löschen
                        For Each fileName As String In files2deleteOnRollback
                            Try
                                DataSource.DeleteFile(fileName)
                            Catch
                            End Try
                        Next
                    End Try
                End Using

                If boolfilesMoved Then
                    ' zu löschende Dateien löschen
                    _tracer.logInfo("Löschen von nicht mehr benötigten Dateien")
                    ' Runs after the write connection has been closed.
                    _DeleteTheFiles2Delete(files2delete)
                    If removenow Then
                        _tracer.logInfo("Löschen von zu löschenden Datensätzen")
                        ' The final delete runs in its own transaction, after the records and
                        ' files are already consistent.
                        _RemoveDeletedDocuments(documentsNeed2BSaved)
                    End If
                End If
            End If
        End If
        _tracer.funcOut("document.RecordID=" & document.RecordID)
        Return True
    End Function
    ''' <summary>
    ''' Calls FinalDeleteEx on every queued record whose Deleted flag is set; a failure is logged
    ''' and rolled back without being rethrown, so the caller continues.
    ''' </summary>
    Private Sub _RemoveDeletedDocuments(documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields))
        Using wconn As WriteConnection = New WriteConnection(DataSource)
            _dataSource.BeginTransaction()
            Try
                For Each kvpDoc In documentsNeed2BSaved
                    Using docEmpty As New DMSDocument(_dataSource, kvpDoc.Value)
                        If docEmpty.Deleted Then
                            docEmpty.FinalDeleteEx(False)
                        End If
                    End Using
                Next
                DataSource.Commit()
            Catch ex As Exception
                LogError(ex)
                DataSource.Rollback()
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Handles the first record's main file. If it exists in the archive but does not match the
    ''' current pattern, a decrypted temp copy goes to GetNewFile and every sharing record is
    ''' pointed at the new path. If it exists outside the archive, the temp-folder handler runs. If
    ''' it is missing, the preview is tried as a replacement when the name lies in the archive, and
    ''' the not-found handler runs otherwise.
    ''' </summary>
    Private Function _SetMainFile(recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), documentsNeed2BSavedWithCopyFiles As Dictionary(Of Integer, DMSDocumentFields), files2delete As HashSet(Of String), files2deleteOnRollback As HashSet(Of String), e As ProgressEventArgs) As String
        Dim fileARPattern As String = Nothing
        Dim document As DMSDocumentFields = recordsShareFile.First ' immer das erste Dokument

        Using doc As New DMSDocument(_dataSource, document)
            If Not String.IsNullOrEmpty(doc.Dateiname) AndAlso _
               DataSource.FileExists(doc.Dateiname) Then
                If DataSource.IstImArchiv(doc.Dateiname) Then
                    If ARFileMatchesCurrentPattern(doc.Dateiname) Then
                        ' A file already in the current pattern needs no move; Exit Function
                        ' returns Nothing, so the preview step computes its own path.
                        Exit Function
                    End If
                    ' Dokumente einsammeln
                    Dim fileToUSE As String = doc.GetDMSFile(DMSDocument.FileCopyType.ArchivFile)
                    ' Wahrscheinlich bereits geloescht oder nicht entschluesselt?
                    If Not String.IsNullOrEmpty(fileToUSE) AndAlso System.IO.File.Exists(fileToUSE) Then
                        ' Original Datei kopieren und umbenennen.
                        Try
                            Dim newFile As String = GetNewFile(doc, doc.Dateiname, fileToUSE, fileARPattern, e)
                            If Not String.IsNullOrEmpty(newFile) Then
                                ' ... newFile dem aktuellen rollback hinzufuegen...
                                files2deleteOnRollback.Add(newFile)
                                ' The relative form returned here is what the records store as
                                ' Dateiname.
                                Dim noPreviewFile As String = DataSource.GetFilePath(newFile, "", False, "")
                                ' alte Datei entfernen, zeitweilig auf Löschliste setzen.
                                files2delete.Add(doc.Dateiname.ToLower())
                                ' The dictionaries are still empty when this runs, because
                                ' _SetMainFile is the first helper called for the document, so Add
                                ' does not meet an entry queued for this document.
                                For Each doc2BSaved In recordsShareFile
                                    doc2BSaved._objDateiname.Initialize(noPreviewFile)
                                    documentsNeed2BSaved.Add(doc2BSaved.RecordID, doc2BSaved)
                                Next
                            End If
                        Finally
                            ' temp Datei wieder loeschen
                            Global.galvolin.common.out.General.FileSystem.KillFile(fileToUSE, False)
                        End Try
                    Else
                        _RemoveZeroLengthFile(doc.Dateiname, recordsShareFile, documentsNeed2BSaved, files2delete)
                    End If
                Else
                    ' Altdaten die nicht im Archiv liegen:
                    ' Rollback und Delete-Liste spielen keine Rolle, Dokumentänderungen hinzufügen.
                    _handleNonArchiveExistantMainFiles(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, files2deleteOnRollback, fileARPattern, e)
                End If
            Else
                If DataSource.IstImArchiv(doc.Dateiname) Then
                    ' Alle Sätze, die auf diese Datei verweisen, suchen und der DocumentsNeed2BSaved-Liste hinzufügen, wenn!
                    ' noch nicht in einer Liste, sonst löschen aus Dokument
                    _TryGetFilesFromPreview(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, files2deleteOnRollback, fileARPattern, e)
                Else
                    _handleNotFoundMainFiles(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, files2deleteOnRollback, fileARPattern, e)
                End If
            End If
        End Using
        Return fileARPattern
    End Function
    ''' <summary>
    ''' Chooses the newest existing preview among the sharing records. If any record has no preview,
    ''' or an archive preview is off-pattern, that file is decrypted and copied next to the main
    ''' file, and all records point at the copy. If only a preview outside the archive was found,
    ''' the non-archive handler runs. If no preview exists at all, dangling references are cleared.
    ''' </summary>
    Private Sub _SetPreviewFile(recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), documentsNeed2BSavedWithCopyFiles As Dictionary(Of Integer, DMSDocumentFields),
                                files2delete As HashSet(Of String), files2deleteOnRollback As HashSet(Of String), fileARPattern As String, e As ProgressEventArgs)
        Dim foundEmptyDateinameDruck, foundFilesNotMatchingFilePattern, foundNotInAR As Boolean
        Dim doc As DMSDocumentFields

        ' Also entweder nur eines in der Liste gefunden oder die Datei ist nicht verschieden, also das erste Dokument nehmen
        doc = _GetYoungestPreviewFile(recordsShareFile, foundEmptyDateinameDruck, foundFilesNotMatchingFilePattern, foundNotInAR)
        ' Jetzt alle Sätze neu durchlaufen, da diese alle Änderungen eingearbeitet enthalten
        If doc IsNot Nothing Then
            ' Example: two records share a main file, one with an existing preview and one with
            ' none; foundEmpty is set, so the existing preview is copied and assigned to both
            ' records.
            If foundEmptyDateinameDruck Or foundFilesNotMatchingFilePattern Then
                ' Gefundene DateinameDruck verschieben
                Using docMainFile As New DMSDocument(_dataSource, doc)

                    Dim fileToUSE As String = _GetPreviewFromDateinameDruck(docMainFile)
                    If Not String.IsNullOrEmpty(fileToUSE) AndAlso System.IO.File.Exists(fileToUSE) Then
                        ' Original Datei kopieren und umbenennen.
                        Try
                            Dim newFile As String = GetNewFile(docMainFile, docMainFile.DateinameDruck, fileToUSE, fileARPattern, e)
                            If Not String.IsNullOrEmpty(newFile) Then
                                ' ... newFile dem aktuellen rollback hinzufuegen...
                                If Not String.Equals(docMainFile.DateinameDruck, DataSource.GetFilePath(newFile, "", False, ""), StringComparison.InvariantCultureIgnoreCase) Then
                                    files2deleteOnRollback.Add(newFile)
                                End If
                                Dim noPreviewFile As String = DataSource.GetFilePath(newFile, "", False, "")
                                ' alte Datei entfernen, zeitweilig auf Löschliste setzen.
                                For Each doc2BSaved In recordsShareFile
                                    Dim oldDateinameDruck As String = doc2BSaved.DateinameDruck.ToLower()
                                    If Not String.IsNullOrEmpty(oldDateinameDruck) AndAlso Not files2delete.Contains(oldDateinameDruck) Then
                                        files2delete.Add(oldDateinameDruck)
                                    End If
                                    ' This comparison is case-sensitive, unlike the one above, so
                                    ' a path differing only in case still rewrites the record.
                                    If Not String.Equals(doc2BSaved.DateinameDruck, noPreviewFile) Then
                                        doc2BSaved._objDateinameDruck.Initialize(noPreviewFile)
                                        If Not documentsNeed2BSaved.ContainsKey(doc2BSaved.RecordID) Then
                                            documentsNeed2BSaved.Add(doc2BSaved.RecordID, doc2BSaved)
                                        End If
                                    End If
                                Next
                            End If
                        Finally
                            Global.galvolin.common.out.General.FileSystem.KillFile(fileToUSE, False)
                        End Try
                    Else
                        _RemoveZeroLengthFile(docMainFile.DateinameDruck, recordsShareFile, documentsNeed2BSaved, files2delete)
                    End If
                End Using
            ElseIf foundNotInAR Then
                ' Jetzt die Datei behandeln, die auf ein Stammverzeichnis verweist:
                _handleNonArchivePreviewFiles(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, e)
            End If
        Else
            ' Keine Vorschaudatei vorhanden, alle Datensätze als verkettung entfernen
            For Each doc2BSaved As DMSDocumentFields In recordsShareFile
                ' doc is Nothing only when no record's preview file exists, so every non-empty
                ' DateinameDruck reached here points to a missing file and is cleared.
                If Not String.IsNullOrEmpty(doc2BSaved.DateinameDruck) AndAlso Not DataSource.FileExists(doc2BSaved.DateinameDruck) Then
                    doc2BSaved._objDateinameDruck.Initialize(String.Empty)
                    If Not documentsNeed2BSaved.ContainsKey(doc2BSaved.RecordID) Then
                        documentsNeed2BSaved.Add(doc2BSaved.RecordID, doc2BSaved)
                    End If
                End If
            Next
        End If
    End Sub
    Private Sub _RemoveZeroLengthFile(fileRelative As String, recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), files2delete As HashSet(Of String))
    End Sub
    ''' <summary>
    ''' Returns True both for an empty file and for one that is missing or cannot be accessed, so
    ''' callers treat unreadable files as empty.
    ''' </summary>
    Private Function _IsZeroLengthFile(relativeOrAbsoluteFilename As String) As Boolean
        Dim absFile As String = _dataSource.GetFilePath(relativeOrAbsoluteFilename, "", True, "")
        If _dataSource.FileExists(absFile) AndAlso _
           _dataSource.EnsureFileCanBeAccessed(absFile) Then
            Dim fi As New System.IO.FileInfo(absFile)
            Return fi.Length = 0
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns the record whose existing preview has the latest LastWriteTimeUtc, or Nothing when
    ''' none exists. foundEmpty reports any record without a preview name. foundNotMatchPatternInAll
    ''' reports an off-pattern archive preview, and a missing archive preview clears the pending
    ''' flag for that record. foundNotInAR is set when a preview outside the archive becomes the
    ''' newest so far and stays set even if a later archive preview is newer.
    ''' </summary>
    Private Function _GetYoungestPreviewFile(recordsShareFile As IEnumerable(Of DMSDocumentFields), ByRef foundEmpty As Boolean, ByRef foundNotMatchPatternInAll As Boolean, ByRef foundNotInAR As Boolean) As DMSDocumentFields
        Dim dt As DateTime = Nothing
        Dim docRVal As DMSDocumentFields = Nothing
        Dim doc As DMSDocumentFields
        Dim foundNotMatchPattern As Boolean
        foundEmpty = False
        foundNotMatchPatternInAll = False
        foundNotInAR = False
        For Each doc In recordsShareFile
            If Not String.IsNullOrEmpty(doc.DateinameDruck) Then
                If DataSource.IstImArchiv(doc.DateinameDruck) Then
                    If Not ARFileMatchesCurrentPattern(doc.DateinameDruck) Then
                        foundNotMatchPattern = True
                    End If
                    If DataSource.FileExists(doc.DateinameDruck) Then
                        Dim dtThis = DataSource.GetLastWriteTimeUtc(doc.DateinameDruck)
                        If dtThis > dt Then
                            dt = dtThis
                            docRVal = doc
                        End If
                    Else
                        foundNotMatchPattern = False
                    End If
                    If foundNotMatchPattern Then
                        foundNotMatchPatternInAll = True
                    End If
                Else
                    If DataSource.FileExists(doc.DateinameDruck) Then
                        Dim dtThis = DataSource.GetLastWriteTimeUtc(doc.DateinameDruck)
                        If dtThis > dt Then
                            dt = dtThis
                            docRVal = doc
                            foundNotInAR = True
                        End If
                    End If
                End If
            Else
                ' Datei nicht erkannt, also wird sie bearbeitet
                foundEmpty = True
            End If
        Next
        Return docRVal
    End Function
    ''' <summary>
    ''' Computes the target path once per document when fileARPattern is empty and hands it back
    ''' through ByRef, so the main file and the preview share it. The file is then copied and
    ''' encrypted to pattern plus extension. Returns the new path, or Nothing after raising
    ''' ErrorInfo.
    ''' </summary>
    Private Function GetNewFile(doc As DMSDocumentFields, filePath2GetDateFrom As String, file2Copy As String, ByRef fileARPattern As String, e As ProgressEventArgs) As String
        Dim ext As String = IO.Path.GetExtension(file2Copy)
        If String.IsNullOrEmpty(ext) Then
            ' A temp file without an extension gets one derived from its detected file type.
            ext = RAFileHelper.GetFileExtension(RAFileHelper.GetFileType(file2Copy, ""))
        End If
        Dim path, file As String
        If String.IsNullOrEmpty(fileARPattern) Then
            ' MaxValue stands for "no date from the file"; _IsDateInFuture treats it as future,
            ' which leads to the fallbacks below.
            Dim dt As DateTime = DateTime.MaxValue
            If DataSource.FileExists(filePath2GetDateFrom) Then
                dt = DataSource.GetDateTimeFromFilePath(DataSource.GetFilePath(filePath2GetDateFrom, "", True, ""))
                dt = TimeZoneInfo.ConvertTimeFromUtc(dt, TimeZoneInfo.Local)
            End If
            ' Eher bei dt auf Fehler prüfen.
            Dim dt_ok As Boolean = _IsDateInFuture(dt)
            If dt_ok Then
                dt = doc.Dokumentdatum
            End If
            If _IsDateInFuture(dt) Then
                dt = DateTime.Now
            End If


            Dim fileBasename As String = IO.Path.GetFileNameWithoutExtension(filePath2GetDateFrom)
            Dim relSubFile As String
            ' Strips the archive subdirectory prefix and a leading separator, leaving for example
            ' 12\05\23\76.DOC.
            relSubFile = DataSource.GetFilePath(filePath2GetDateFrom, "", False, "").Substring(DataSource.ArchivFilesRelativeSubDir.Length)
            If relSubFile.StartsWith(IO.Path.DirectorySeparatorChar) Then
                relSubFile = relSubFile.Substring(1)
            End If
            '12\05\23\76.DOC
            Dim matchPatter As String = "(?'Jahr'[0-9]{2,2})\\(?'Monat'[0-9]{1,2})\\(?'Tag'[0-9]{2,2}).*"
            Dim re As New System.Text.RegularExpressions.Regex(matchPatter)
            Dim m As System.Text.RegularExpressions.Match = re.Match(relSubFile)
            If m.Success Then
                Dim Jahr_temp As Integer = m.Result("${Jahr}").RAToInteger(0)
                Dim Monat_temp As Integer = m.Result("${Monat}").RAToInteger(0)
                Dim Tag_temp As Integer = m.Result("${Tag}").RAToInteger(0)

                ' A new archive name is generated when month or day parse as 0 or the file date
                ' was too far ahead. Otherwise the existing date folders are kept and reformatted:
                ' 12\5\23\76.DOC becomes ArchivSubDir\12\05\23\76.
                If Monat_temp = 0 OrElse _
                   Tag_temp = 0 OrElse _
                   dt_ok Then
                    ' wrong .....
                    fileARPattern = DataSource.GetNewArchivFile(doc, file2Copy, dt)
                Else
                    ' Do not update the date
                    fileARPattern = DataSource.ArchivFilesRelativeSubDir.CombinePath(String.Format("{0:00}\{1:00}\{2:00}", Jahr_temp, Monat_temp, Tag_temp)).CombinePath(fileBasename)
                    ' If a file with the kept name and extension already exists, a fresh name is
                    ' generated rather than overwriting it.
                    If DataSource.FileExists(fileARPattern & ext) Then
                        fileARPattern = DataSource.GetNewArchivFile(doc, file2Copy, dt)
                    End If
                End If
            Else
                fileARPattern = DataSource.GetNewArchivFile(doc, file2Copy, dt)
            End If
        End If
        ' The directory check only chooses the progress message; this method creates no folder
        ' itself.
        path = IO.Path.GetDirectoryName(DataSource.GetFilePath(fileARPattern, "", False, ""))
        If Not IO.Directory.Exists(path) Then
            If e IsNot Nothing Then
                e.InfoText = String.Format("Ordner {0} wird erstellt und Datei {1} kopiert", path, fileARPattern)
                OnDocumentProgress(e)
            End If
        Else
            If e IsNot Nothing Then
                e.InfoText = String.Format("Datei {0} wird kopiert", fileARPattern)
                OnDocumentProgress(e)
            End If
        End If

        ' Success is judged by whether the returned path exists afterwards.
        file = DataSource.ReplaceARFileAndCrypt(doc, file2Copy, fileARPattern & ext)
        If DataSource.FileExists(file) Then
            OnFilesMoved(New InfoEventArgs With {.DMSDocumentFields = doc, .InfoText = file})
            Return file
        End If
        OnError(New ErrorEventArgs With {.DMSDocumentFields = doc, .InfoText = String.Format("Die Datei {0} konnte nicht nach {1} verschoben werden", filePath2GetDateFrom, fileARPattern & ext)})
        Return Nothing
    End Function

#Region "Sperre für diesen Prozess"
    ''' <summary>
    ''' Runs func between TrySetLock and Unlock, and Unlock runs even if func throws; a failure in
    ''' TrySetLock has already released its partial locks before it reaches the Catch here.
    ''' </summary>
    Private Function _InvokeWithDMSSystemSingleInstanceLock(Of T)(ByVal func As Func(Of T)) As T
        Try
            TrySetLock()
            Try
                Return func.Invoke()
            Finally
                Unlock()
            End Try
        Catch ex As Exception
            _tracer.logErr(ex)
            Throw
        End Try
    End Function
    Public Sub TrySetLock()
        ' The data source's SystemLock points at the new lock only while the locks are being
        ' acquired; the Finally block puts the original back on success and on failure.
        Dim origLock As galvolin.bu.dms.Locks.SystemLock = _dataSource.SystemLock
        Try
            _HandleFileLock = New DMSSystemLock()
            AddHandler _HandleFileLock.WaitingForLock, AddressOf WaitingForLock
            ' A False result means waiting was aborted through WaitingForLock.
            If _HandleFileLock.SetSingleInstanceLock() Then
                _dataSource.SystemLock = _HandleFileLock
                _lock = New FileLock(GetLockFile())
                If Not _lock.Lock() Then
                    Throw New RADMSException(String.Format("Sperrdatei durch Benuzer {0} angelegt", _lock.LockInfo))
                End If
            Else
                Throw New RADMSException("Der versuch eine Systemsperre anzulegen wurde abgebrochen")
            End If
        Catch ex As Exception
            ' Releases whatever was acquired before the failure, then rethrows.
            Unlock()
            Throw
        Finally
            _dataSource.SystemLock = origLock
        End Try

    End Sub

    ''' <summary>
    ''' Each lock is released only if it is held, and the field is set to Nothing, so repeated calls
    ''' are harmless.
    ''' </summary>
    Public Sub Unlock()
        If _lock IsNot Nothing Then
            _lock.Unlock()
            _lock = Nothing
        End If
        If _HandleFileLock IsNot Nothing Then
            _HandleFileLock.ReleaseSingleInstanceLock()
            RemoveHandler _HandleFileLock.WaitingForLock, AddressOf WaitingForLock
            _HandleFileLock = Nothing
        End If
    End Sub
#End Region

#Region "Logging"
    Private Function ShouldStop() As Boolean
        ' Or evaluates both operands, so the external stop check runs even when the local flag is
        ' already set.
        Return _Cancel.Value Or _
               ExternCalls.ShouldStopCurrentOperation(50)
    End Function

    ''' <summary>
    ''' Each Log helper writes to the log file only if the logger was created, and always to the
    ''' tracer.
    ''' </summary>
    Private Sub LogInfo(message As String)
        If _logger IsNot Nothing Then
            _logger.LogInfo(message)
        End If
        _tracer.logInfo(message)
    End Sub

    Private Sub LogInfo(format As String, ParamArray parameters() As Object)
        Dim message As String = String.Format(format, parameters)
        If _logger IsNot Nothing Then
            _logger.LogInfo(message)
        End If
        _tracer.logInfo(message)
    End Sub

    Private Sub LogError(message As String)
        If _logger IsNot Nothing Then
            _logger.LogError(message)
        End If
        _tracer.logErr(message)
    End Sub

    Private Sub LogError(ex As Exception)
        If _logger IsNot Nothing Then
            _logger.LogError(ex)
        End If
        _tracer.logErr(ex)
    End Sub
#End Region

#Region "Teil-Routinen"
    ''' <summary>
    ''' Recovers from the preview only when the main file name is empty, lies under DatPath or lies
    ''' in a temp folder; other missing files leave the records unchanged. The trailing backslash
    ''' keeps a sibling folder such as Dat2 from matching Dat.
    ''' </summary>
    Private Sub _handleNotFoundMainFiles(recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), documentsNeed2BSavedWithCopyFiles As Dictionary(Of Integer, DMSDocumentFields), files2delete As HashSet(Of String), files2deleteOnRollback As HashSet(Of String), fileARPattern As String, e As ProgressEventArgs)

        ' Die Hauptdatei ist im Zeitenraum 3.1.2024 - 12.09.2024 hierhin verschoben worden, wenn die Datei im archiv nicht zu finden ist.
        ' Ob man die Datei trotzdem bearbeiten sollte, ist fraglich.
        ' Da die Datei nicht gefunden wurde, könnte sie gelöscht worden sein. Das löschen läuft aber im Archiv darauf hinaus, dass die Datei nach Appdata verschoben wurde.
        ' Daher bearbeiten wir die Datei nur, wenn sie im Datpath gefunden wurde.
        Dim doc As DMSDocumentFields = recordsShareFile.First ' immer das erste Dokument
        Dim absMainfilePath As String = DataSource.GetFilePath(doc.Dateiname, doc.PoolPath, True, "")
        If String.IsNullOrEmpty(doc.Dateiname) OrElse absMainfilePath.StartsWith(RARuntime.Instance.RAAddBackSlash(DataSource.DatPath), StringComparison.InvariantCultureIgnoreCase) OrElse IsFileInTemp(doc.Dateiname) Then
            _TryGetFilesFromPreview(recordsShareFile, documentsNeed2BSaved, documentsNeed2BSavedWithCopyFiles, files2delete, files2deleteOnRollback, fileARPattern, e)
        End If
    End Sub
    ''' <summary>
    ''' Acts only on main files in a temp folder: the same name is reassigned, Quelle is recomputed,
    ''' the preview reference is dropped and every sharing record moves to the copy dictionary.
    ''' Files outside both the archive and a temp folder are left as they are.
    ''' </summary>
    Private Sub _handleNonArchiveExistantMainFiles(recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), documentsNeed2BSavedWithCopyFiles As Dictionary(Of Integer, DMSDocumentFields), files2delete As HashSet(Of String), files2deleteOnRollback As HashSet(Of String), fileARPattern As String, e As ProgressEventArgs)
        ' Ist die Hauptdatei im Temp, dann rausnehmen... und auch wenn die Datei woanders ist auch.
        Dim doc As DMSDocumentFields = recordsShareFile.First ' immer das erste Dokument
        If IsFileInTemp(doc.Dateiname) Then
            Dim mainFile As String = doc.Dateiname
            ' Alle Sätze, die auf diese Datei verweisen, suchen und der DocumentsNeed2BSaved-Liste hinzufügen, 
            ' en detail alle Informationen werden erhalten, und nur die Dateiname aus dem Dokument entfernt
            For Each doc2BSaved As DMSDocumentFields In recordsShareFile
                doc2BSaved._objDateiname.Initialize(mainFile)
                Using dms As New DMSDocument(DataSource, doc2BSaved)
                    doc2BSaved.Quelle = dms._GetNewQuelleForArchive_PDF()
                    doc2BSaved._objDateinameDruck.Initialize(String.Empty)
                End Using
                ' DocumentsNeed2BSaved kann im Temp so viele Empty-Dateinamen enthalten, aber nur im Temp
                If documentsNeed2BSaved.ContainsKey(doc2BSaved.RecordID) Then
                    ' Entfernen, der Satz wird als Copy gespeichert, 
                    documentsNeed2BSaved.Remove(doc2BSaved.RecordID)
                End If
                ' Copy speichtern
                If Not documentsNeed2BSavedWithCopyFiles.ContainsKey(doc2BSaved.RecordID) Then
                    documentsNeed2BSavedWithCopyFiles.Add(doc2BSaved.RecordID, doc2BSaved)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Makes a preview serve as the main file. A preview that needs moving is copied into the
    ''' archive and becomes Dateiname for all sharing records. Otherwise the newest preview path is
    ''' used as it stands: outside the archive the records go to the copy dictionary, inside it to
    ''' the plain one. At the end every queued record gets a new Quelle and an empty DateinameDruck.
    ''' </summary>
    Private Sub _TryGetFilesFromPreview(recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), documentsNeed2BSavedWithCopyFiles As Dictionary(Of Integer, DMSDocumentFields), files2delete As HashSet(Of String), files2deleteOnRollback As HashSet(Of String), fileARPattern As String, e As ProgressEventArgs)
        Dim foundEmptyDateinameDruck, foundFilesNotMatchingFilePattern, foundNotInAR As Boolean
        Dim doc As DMSDocumentFields

        ' Also entweder nur eines in der Liste gefunden oder die Datei ist nicht verschieden, also das erste Dokument nehmen
        doc = _GetYoungestPreviewFile(recordsShareFile, foundEmptyDateinameDruck, foundFilesNotMatchingFilePattern, foundNotInAR)
        ' Jetzt alle Sätze neu durchlaufen, da diese alle Änderungen eingearbeitet enthalten
        If doc IsNot Nothing Then
            If foundEmptyDateinameDruck Or foundFilesNotMatchingFilePattern Then
                ' Gefundene DateinameDruck verschieben
                Dim docMainfile As DMSDocumentFields = doc

                Dim fileToUSE As String = _GetPreviewFromDateinameDruck(docMainfile)

                If Not String.IsNullOrEmpty(fileToUSE) AndAlso System.IO.File.Exists(fileToUSE) Then
                    ' Original Datei kopieren und umbenennen.
                    Try
                        Dim newFile As String = GetNewFile(docMainfile, docMainfile.DateinameDruck, fileToUSE, fileARPattern, e)
                        If Not String.IsNullOrEmpty(newFile) Then
                            ' ... newFile dem aktuellen rollback hinzufuegen...
                            If Not String.Equals(docMainfile.DateinameDruck, DataSource.GetFilePath(newFile, "", False, ""), StringComparison.InvariantCultureIgnoreCase) Then
                                files2deleteOnRollback.Add(newFile)
                            End If
                            Dim noPreviewFile As String = DataSource.GetFilePath(newFile, "", False, "")
                            ' alte Datei entfernen, zeitweilig auf Löschliste setzen.
                            For Each doc2BSaved In recordsShareFile
                                Dim oldDateinameDruck As String = doc2BSaved.DateinameDruck.ToLower()
                                If Not files2delete.Contains(oldDateinameDruck) Then
                                    files2delete.Add(oldDateinameDruck)
                                End If
                                ' Compares Dateiname rather than DateinameDruck, because here the
                                ' copied preview becomes the main file.
                                If Not String.Equals(doc2BSaved.Dateiname, noPreviewFile) Then
                                    doc2BSaved._objDateiname.Initialize(noPreviewFile)
                                    If Not documentsNeed2BSaved.ContainsKey(doc2BSaved.RecordID) Then
                                        documentsNeed2BSaved.Add(doc2BSaved.RecordID, doc2BSaved)
                                    End If
                                End If
                            Next
                        End If
                    Finally
                        Global.galvolin.common.out.General.FileSystem.KillFile(fileToUSE, False)
                    End Try
                Else
                    _RemoveZeroLengthFile(docMainfile.DateinameDruck, recordsShareFile, documentsNeed2BSaved, files2delete)
                End If
            Else
                ' Alle Sätze, die auf diese Datei verweisen, in diese setzen
                ' wenn dies im Archiv beläßt, so reicht es dies als DocumentsNeed2BSaved zu speichern.
                Dim archivFileNotEmpty As Boolean = Not DataSource.IstImArchiv(doc.DateinameDruck)
                For Each doc2BSaved As DMSDocumentFields In recordsShareFile
                    doc2BSaved._objDateiname.Initialize(doc.DateinameDruck)
                    doc2BSaved._objDateinameDruck.Initialize(String.Empty)
                    If archivFileNotEmpty Then
                        ' Archivdatei verwenden, also das Original aus der DocumentsNeed2BSaved entfernen und als Doc mit DateinameDruck speichtern
                        If documentsNeed2BSaved.ContainsKey(doc2BSaved.RecordID) Then
                            ' Entfernen, der Satz wird als Copy gespeichert, 
                            documentsNeed2BSaved.Remove(doc2BSaved.RecordID)
                        End If
                        ' Copy speichtern
                        If Not documentsNeed2BSavedWithCopyFiles.ContainsKey(doc2BSaved.RecordID) Then
                            documentsNeed2BSavedWithCopyFiles.Add(doc2BSaved.RecordID, doc2BSaved)
                        End If
                    Else
                        ' als Vorschaudatei immer den Hauptdatensatz setzen.
                        If Not documentsNeed2BSaved.ContainsKey(doc2BSaved.RecordID) Then
                            documentsNeed2BSaved.Add(doc2BSaved.RecordID, doc2BSaved)
                        End If
                    End If
                Next
            End If
        End If
        ' Covers every record queued for this document, including ones added before this method
        ' ran, because the preview reference is dropped once the preview serves as the main file.
        For Each kvp As KeyValuePair(Of Integer, DMSDocumentFields) In documentsNeed2BSaved
            Using dms As New DMSDocument(DataSource, kvp.Value)
                kvp.Value.Quelle = dms._GetNewQuelleForArchive_PDF
                kvp.Value._objDateinameDruck.Initialize(String.Empty)
            End Using
        Next
        For Each kvp As KeyValuePair(Of Integer, DMSDocumentFields) In documentsNeed2BSavedWithCopyFiles
            Using dms As New DMSDocument(DataSource, kvp.Value)
                kvp.Value.Quelle = dms._GetNewQuelleForArchive_PDF
                kvp.Value._objDateinameDruck.Initialize(String.Empty)
            End Using
        Next
    End Sub
    ''' <summary>
    ''' Works on the first record only. Its preview, outside the archive, is decrypted to a temp
    ''' file, the record points at the temp file, which is queued for deletion after saving, and the
    ''' record is saved with Save(False, True, True). If no temp copy can be made, the preview
    ''' reference is cleared and a plain save is queued.
    ''' </summary>
    Private Sub _handleNonArchivePreviewFiles(recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), documentsNeed2BSavedWithCopyFiles As Dictionary(Of Integer, DMSDocumentFields), files2delete As HashSet(Of String), e As ProgressEventArgs)
        Dim doc As DMSDocumentFields = recordsShareFile.First
        ' Bereits im Stammverzeichnis
        If Not String.IsNullOrEmpty(doc.DateinameDruck) Then
            Dim fileToUSE As String = _GetPreviewFromDateinameDruck(doc)
            If Not String.IsNullOrEmpty(fileToUSE) Then
                doc._objDateinameDruck.Initialize(fileToUSE)
                files2delete.Add(fileToUSE)
                If documentsNeed2BSaved.ContainsKey(doc.RecordID) Then
                    ' Entfernen, der Satz wird als Copy gespeichert, 
                    documentsNeed2BSaved.Remove(doc.RecordID)
                End If
                ' Copy speichtern
                If Not documentsNeed2BSavedWithCopyFiles.ContainsKey(doc.RecordID) Then
                    documentsNeed2BSavedWithCopyFiles.Add(doc.RecordID, doc)
                End If
            Else
                ' DateinameDruck entfernen
                doc._objDateinameDruck.Initialize(String.Empty)
                ' als Vorschaudatei immer den Hauptdatensatz setzen.
                If Not documentsNeed2BSaved.ContainsKey(doc.RecordID) Then
                    documentsNeed2BSaved.Add(doc.RecordID, doc)
                End If
            End If
        End If

    End Sub
    Private Shared Function IsFileInTemp(file As String) As Boolean
        Return Not String.IsNullOrEmpty(_TempMasks.FirstOrDefault(Function(item) file.ToLower Like item.ToLower))
    End Function
    ''' <summary>
    ''' Creates a substitute PDF when neither the main file nor the preview has content. An empty
    ''' file is first copied to the trash path and queued for deletion, and the PDF text names both
    ''' paths. All sharing records then point at the temp PDF and move to the copy dictionary.
    ''' Errors are reported and do not stop the run.
    ''' </summary>
    Private Sub _Ersatzdatei(recordsShareFile As IEnumerable(Of DMSDocumentFields), documentsNeed2BSaved As Dictionary(Of Integer, DMSDocumentFields), documentsNeed2BSavedWithCopyFiles As Dictionary(Of Integer, DMSDocumentFields), files2delete As HashSet(Of String), e As ProgressEventArgs)
        ' Wenn noch kein Druckfile existent ist:
        ' Prüfen, ob stattdessen das Daten-file leer ist, prüfen, ob dieses auch nach Appdata verschoben werden muss, 
        ' Wenn leer oder nicht vorhanden: Ersatzdatei erstellen
        Dim doc As DMSDocumentFields = recordsShareFile.First
        Dim er_pdfExists As Boolean = False
        Dim otherFileName As String = Nothing
        ' A main file with content ends the check. An empty main file is remembered, but a preview
        ' with content still prevents the substitute. If both are empty, otherFileName ends up as
        ' the preview name.
        If Not String.IsNullOrEmpty(doc.Dateiname) AndAlso DataSource.FileExists(doc.Dateiname) Then
            If _IsZeroLengthFile(doc.Dateiname) Then
                otherFileName = doc.Dateiname
            Else
                er_pdfExists = True
            End If
        End If
        If Not er_pdfExists AndAlso Not String.IsNullOrEmpty(doc.DateinameDruck) AndAlso DataSource.FileExists(doc.DateinameDruck) Then
            If _IsZeroLengthFile(doc.DateinameDruck) Then
                otherFileName = doc.DateinameDruck
            Else
                er_pdfExists = True
            End If
        End If
        If Not er_pdfExists Then
            Try
                Dim fileName As String = Tools.GetTempFile(".pdf", "$ea")
                LogInfo("ErsatzPDF", "wird erstellt.")
                If Not String.IsNullOrEmpty(otherFileName) Then
                    ' vorhandene Datei nach Appdata verschieben
                    Dim trashFile As String = DataSource.GetTrashFile(doc, otherFileName)
                    Dim datpathfile As String = DataSource.GetFilePath(otherFileName, doc.PoolPath, True, "")
                    RARuntime.Instance.RACreatePath(IO.Path.GetDirectoryName(datpathfile))
                    ' An existing trash file is not overwritten.
                    If Not IO.File.Exists(trashFile) Then
                        RAFileHelper.CopyFile(datpathfile, trashFile)
                    End If
                    files2delete.Add(datpathfile)
                    fileName = ExternCalls.createErsatzPDF(doc, String.Format("Datei {0} hatte keinen Inhalt und ist nach {1} verschoben worden", otherFileName, trashFile), fileName)
                Else
                    fileName = ExternCalls.createErsatzPDF(doc, "Das Dokument Existiert nicht:", fileName)
                End If
                ' The temp PDF is queued for deletion after the save.
                files2delete.Add(fileName)
                ' Records change only if createErsatzPDF actually produced a file.
                If Not String.IsNullOrEmpty(fileName) AndAlso System.IO.File.Exists(fileName) Then
                    For Each doc2BSaved As DMSDocumentFields In recordsShareFile
                        doc2BSaved._objDateiname.Initialize(fileName)
                        doc2BSaved._objDateinameDruck.Initialize(String.Empty)
                        If documentsNeed2BSaved.ContainsKey(doc2BSaved.RecordID) Then
                            ' Entfernen, der Satz wird als Copy gespeichert, 
                            documentsNeed2BSaved.Remove(doc2BSaved.RecordID)
                        End If
                        ' Copy speichtern
                        If Not documentsNeed2BSavedWithCopyFiles.ContainsKey(doc2BSaved.RecordID) Then
                            documentsNeed2BSavedWithCopyFiles.Add(doc2BSaved.RecordID, doc2BSaved)
                        End If
                    Next
                End If
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Copies the preview, resolved against the record's pool, to a temp file with the same
    ''' extension and decrypts it in place; the caller owns the temp file and deletes it with
    ''' KillFile. Returns Nothing when the file is missing or cannot be accessed.
    ''' </summary>
    Private Function _GetPreviewFromDateinameDruck(doc As DMSDocumentFields) As String
        If DataSource.FileExists(doc.DateinameDruck) AndAlso DataSource.EnsureFileCanBeAccessed(doc.DateinameDruck) Then
            Dim fileToUSE As String = Tools.GetTempFile(IO.Path.GetExtension(doc.DateinameDruck), "$ea")
            System.IO.File.Copy(DataSource.GetFilePath(doc.DateinameDruck, doc.PoolPath, True, ""), fileToUSE)
            DataSource.Decrypt(fileToUSE)
            Return fileToUSE
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Deletes each existing queued file; deletion errors are only logged.
    ''' </summary>
    Private Sub _DeleteTheFiles2Delete(files2delete As HashSet(Of String))
        If files2delete.Count > 0 Then
            ' alle zu löschende Dateien entladen
            For Each absFile As String In files2delete
                If Not String.IsNullOrEmpty(absFile) AndAlso DataSource.FileExists(absFile) Then
                    Dim relFile As String = _dataSource.GetFilePath(absFile, "", True, "")
                    Try
                        DataSource.DeleteFile(relFile)
                    Catch ex As Exception
                        ' Nur loggen...
                        LogError(ex)
                    End Try
                    Try
                        Dim path As String = System.IO.Path.GetDirectoryName(relFile)
                        Try
                            ' Directory.Delete without recursion succeeds only on an empty folder,
                            ' so a date folder disappears only after its last file is gone; a
                            ' failure is ignored.
                            System.IO.Directory.Delete(path)
                        Catch
                        End Try
                    Catch
                    End Try
                End If
            Next

            _tracer.logInfo("Volltexte löschen")
            ' Alle Files aus der Liste löschen
            If DataSource.FullTextEngine IsNot Nothing AndAlso DataSource.FullTextEngine.Open() Then
                Try
                    For Each fileRelativeToDatpath As String In files2delete
                        Try
                            DataSource.FullTextEngine.DeleteDocument(fileRelativeToDatpath)
                        Catch ex As Exception
                            LogError(ex)
                        End Try
                    Next
                Finally
                    DataSource.FullTextEngine.Close()
                End Try
            End If
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Setting True, for example from another thread through SyncValue, stops the loops at their
    ''' next cancel check.
    ''' </summary>
    Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
        Get
            Return _Cancel.Value
        End Get
        Set(value As Boolean)
            _Cancel.Value = value
        End Set
    End Property

    Public ReadOnly Property DataSource As DataSources.DMSDocumentDataSourceBase
        <DebuggerStepThrough()>
        Get
            Return _dataSource
        End Get
    End Property

    ''' <summary>
    ''' More than 30 full days after _CurrentDate counts as future: 31 days ahead gives True,
    ''' exactly 30 gives False, and past dates always give False.
    ''' </summary>
    Private Function _IsDateInFuture(dt As DateTime) As Boolean
        Return (dt - _CurrentDate).TotalDays > 30
    End Function
    ''' <summary>
    ''' A file counts as current only if the data source accepts its pattern and the date in its
    ''' path is not more than 30 days ahead, so files in far-future date folders are relocated too.
    ''' </summary>
    Private Function ARFileMatchesCurrentPattern(file As String) As Boolean
        Return DataSource.ARFileMatchesCurrentPattern(file) AndAlso
               Not _IsDateInFuture(DataSource.GetDateTimeFromFilePath(file))
    End Function
End Class
End Namespace
