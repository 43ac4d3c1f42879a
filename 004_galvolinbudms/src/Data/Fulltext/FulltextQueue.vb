' Keeps a folder-based queue of full-text indexing requests. Producers write one XML request file
' per record into the fulltextQ folder of the archive, or add a record id to a comma-separated
' paused list while indexing is paused. A watcher then feeds each document's text into the data
' source's full-text engine. ProcessFulltextRequests fills an in-memory queue from the folder and
' from FileSystemWatcher events, and a timer callback drains it under a multi-instance system
' lock, with at most one successful request per tick. Each request file is claimed by renaming it
' to a ~timestamp-user~name@ form and read and indexed through SaveFullText. It is then deleted,
' turned into an op OCR variant, or restored and remembered in a shared failed set. Text comes
' from supplied content, a text or PDF rendition, parsers, converters or OCR, and failures are
' appended as JSON to ftq.failed.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Locks
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.out
Imports galvolin.common.out.General
Imports galvolin.common.out.IFilter
Imports galvolin.common.out.Locks
Imports galvolin.common.out.Logging
Imports galvolin.common.ramain
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Caching
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace Data.Fulltext
Public Class FulltextQueue
  ''' <summary>
  ''' Extensions listed here are compared against a request's file extension as whole values,
  ''' ignoring case, both when a request file is written and when it is processed, so such files
  ''' never reach text extraction.
  ''' </summary>
  Friend Shared ReadOnly _NonIndexableFileExtensionPatterns As String() = {
                                                       ".pkcs7", ".p7s", ".p7m", ".gpg", ".sig", ".ctf", ".enc", ".3g2", ".3gp", ".7z", ".aa", ".aac", ".aax", ".act", ".aiff", ".amv", ".ape", ".arj", ".asf", ".au", ".avi", ".awb", ".bz", ".bzip2", ".cab", ".cpio", ".dct", ".deb", ".dll", ".dmg", ".drc", ".dss", ".dvf", ".exe", ".f4a", ".f4b", ".f4p", ".f4v", ".fat", ".flv", ".gifXXX", ".gifv", ".gsm", ".gt", ".gz", ".gzip", ".hfs", ".iklax", ".iso", ".ivs", ".lha", ".lxb", ".lzh", ".lzma", ".m2v", ".m4a", ".m4b", ".m4p", ".m4v", ".mkv", ".mmf", ".mng", ".mogg", ".mov", ".mp2", ".mp3", ".mp4", ".mpc", ".mpe", ".mpeg", ".mpg", ".mpv", ".msv", ".mxf", ".nsv", ".ntfs", ".oga", ".ogg", ".ogg", ".ogv", ".opus", ".ra", ".rar", ".raw", ".rm", ".rmvb", ".roq", ".rpm", ".sln", ".svi", ".swm", ".tar", ".taz", ".tbz", ".tbz2", ".tgz", ".tpz", ".tta", ".txz", ".vhd", ".vob", ".vox", ".wav", ".webm", ".wim", ".wma", ".wmv", ".wv", ".xar", ".xz", ".yuv", ".z", ".zip"
                                                            }
  ''' <summary>
  ''' Shared by all instances: set after the first parser exception in QueryFullTextFromFile, so
  ''' later parser failures in the same process are swallowed without logging.
  ''' </summary>
  Private Shared _IFilterExceptionWasLogged As Boolean = False
  ''' <summary>
  ''' File name, under the runtime data path, of the options file from which MaximumRequestCount
  ''' reads its Fulltext settings.
  ''' </summary>
  Private Const EWFRuntimeOptionReadOnly As String = "EWFRuntimeOptionINI.flg"
  ''' <summary>
  ''' Marker appended to a request file's base name for a request that needs OCR, as in id42op.ftq2;
  ''' several checks test whether the base name ends with it.
  ''' </summary>
  Private Const _OCRSuffix_ As String = "op"
  Private Const _FulltextRequestFilePattern_Prefix_ As String = "id"
  ''' <summary>
  ''' Legacy request pattern id*.ftq, used only by the converter thread; the constants it
  ''' concatenates are compile-time values, so their later declaration does not matter.
  ''' </summary>
  Private Shared _FulltextRequestFilePattern As String = _FulltextRequestFilePattern_Prefix_ & "*" & _FulltextRequestFilePattern_Extension_
  ''' <summary>
  ''' Current request pattern *.ftq2; _EnqueueAsRequest also builds names from it by replacing the
  ''' asterisk with the record id and prefixing id, giving id42.ftq2 for record 42.
  ''' </summary>
  Private Shared _FulltextRequestFilePattern2 As String = "*" & _FulltextRequestFilePattern_Extension2_
  Private Const _FulltextRequestFilePattern_Extension_ As String = ".ftq"
  Private Const _FulltextRequestFilePattern_Extension2_ As String = ".ftq2"
  ''' <summary>
  ''' At most one legacy converter thread per process: it is created under
  ''' _OldRequestConverterThreadLock and the field is not cleared again in this class.
  ''' </summary>
  Private Shared _OldRequestConverterThread As Thread
  Private Shared _OldRequestConverterThreadLock As New Object
  Private Shared _tracer As New Tracer("FTIndexSvc", XPtraceAssemblyDebug.XPtraceASM_UserSR)
  ''' <summary>
  ''' Per-instance FIFO of request file paths waiting for the timer callback; every access goes
  ''' through _FulltextRequestsQueueSyncLock because watcher events, FillQueue and the timer run on
  ''' different threads.
  ''' </summary>
  Private __FulltextRequestsQueue__ As New Queue(Of String)
  ''' <summary>
  ''' Signalled by the stop handler or by a timer tick that sees a stop request;
  ''' ProcessFulltextRequests blocks on it until then.
  ''' </summary>
  Private _event As AutoResetEvent
  Private _FulltextRequestsQueueSyncLock As New Object

  ''' <summary>
  ''' Lowercased bare request file names that failed and must not be queued again by AddFileToQueue;
  ''' shared by all instances and trimmed to 1000 entries by AddFailedRequest.
  ''' </summary>
  Private Shared __FulltextFailedRequestsQueue__ As New HashSet(Of String)
  Private Shared __FulltextFailedRequestsQueueSyncObject__ As New Object
  ''' <summary>
  ''' Periodic timer that runs ProcessSingleQueueFileTimerCallback; _TimerIsActive records whether
  ''' StartTimer or EndTimer last armed or stopped it, both under _ProcessingTimerSyncLock.
  ''' </summary>
  Private _ProcessingTimer As Timer
  Private _TimerIsActive As Boolean
  Private _ProcessingTimerSyncLock As New Object
  Private m_ExitWatchFulltextRequests As Boolean = False
  ''' <summary>
  ''' Taken with Monitor.TryEnter so that a tick arriving while the previous one is still working
  ''' returns at once instead of processing the queue concurrently.
  ''' </summary>
  Private _ProcessSingleQueueFileTimerCallbackLock As New Object


  ''' <summary>
  ''' Read once when the instance is created; used as due time and period of the timer and,
  ''' multiplied by 1000, as the wait for the system lock.
  ''' </summary>
  Private _waitPeriodSecondsQueueProcess As Integer = DMSSettings.UserFulltextAnalyseInterval
  ''' <summary>
  ''' Requests whose source file or record is missing are kept and retried until the request file is
  ''' older than this many days.
  ''' </summary>
  Const REQUESTLIFETIME_MAXDAYS As Double = 7

  ''' <summary>
  ''' Chooses which file to index. If neither file nor altFile exists in the archive, the record is
  ''' loaded: a missing record (Load not positive) yields Exists so the request is treated as done,
  ''' and an up-to-date PDF rendition is fetched without being regenerated and indexed in place of
  ''' altFile. In every other case, including any exception on that path, the catch indexes file and
  ''' altFile directly.
  ''' </summary>
  Private Shared Function SaveFullText(datasource As DMSDocumentDataSourceBase, recordID As Integer,
                                       ByVal file As String, altFile As String, fulltextcontents As String, fulltextRequestFile As String) _
    As QueryFullTextFromFileFound

    Dim pdfFile As String = Nothing
    Dim fileIndexingResult As QueryFullTextFromFileFound = QueryFullTextFromFileFound.EncryptedFileNotSupported
    Try
      If Not (datasource.FileExists(file)) AndAlso Not datasource.FileExists(altFile) Then
        Using dms As New DMSDocument(datasource)
          Dim res As Integer = dms.Load(recordID)
          If res > 0 Then
            If dms.isPDFUptodate Then
              pdfFile = dms.GetDMSFile(DMSDocument.FileCopyType.PDF_NoNewCreation)

              fileIndexingResult = __SaveFulltext__(datasource, recordID, file, pdfFile, fulltextcontents,
                                                    fulltextRequestFile)
            Else
              ' Thrown on purpose to reach the catch below, which indexes with the original file
              ' and altFile because no current PDF rendition is available.
              Throw New Exception("Fallback and Back:-)")
            End If
          Else
            'record existiert nicht/nicht mehr => nur ignorieren
            fileIndexingResult = QueryFullTextFromFileFound.Exists
          End If
        End Using
      Else
        ' At least one of the two files exists, so this also jumps to the catch to index them
        ' directly.
        Throw New Exception("Fallback and Back:-)")
      End If
    Catch ex As Exception
      fileIndexingResult = __SaveFulltext__(datasource, recordID, file, altFile, fulltextcontents, fulltextRequestFile)
    Finally
      'PROBLEM: File Copy? pdf can not be disposed => Keine Neuerstellung
      If String.IsNullOrEmpty(pdfFile) Then KillFile(pdfFile, False)
    End Try
    Return fileIndexingResult
  End Function

  ''' <summary>
  ''' Indexes one document and reports the outcome. It returns FileDoesNotExist when file is
  ''' missing, NotReady when the engine cannot be opened, and Exists without work when the engine
  ''' reports the entry for this path and last write time as current. Otherwise it uses the supplied
  ''' text, or extracts text with OCR allowed when that is blank, and writes to the engine only on
  ''' an Exists outcome. After a successful open the engine is closed on every path.
  ''' </summary>
  Private Shared Function __SaveFulltext__(datasource As DMSDocumentDataSourceBase, recordID As Integer,
                                           ByVal file As String, altFile As String, fulltextcontents As String, fulltextRequestFile As String) _
    As QueryFullTextFromFileFound
    If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_UserSR) Then Tools.clsDebug.Monitor("SaveFulltext", "recordID=" & recordID)
    Try
      ' Only file is checked here; altFile serves as a text source later but cannot make the
      ' request valid on its own.
      If Not datasource.FileExists(file) Then Return QueryFullTextFromFileFound.FileDoesNotExist

      If datasource.FullTextEngine.Open Then
        Try
          ' The up-to-date check uses the same full path and last write time that
          ' AddFulltextToFulltextEngine stores, so an unchanged file is skipped.
          If datasource.FullTextEngine.IsUpToDate(datasource.GetFilePath(file, "", False, ""), datasource.GetLastWriteTimeUtc(file)) Then
            Return QueryFullTextFromFileFound.Exists
          End If

          Dim fileIndexingResult As QueryFullTextFromFileFound = QueryFullTextFromFileFound.FileDoesNotExist
          If String.IsNullOrEmpty(fulltextcontents.RANoNothing.Trim) Then
            'leider ist der Volltext leer
            'Wir versuchen also einmal zu lesen...
            Try
              ' Preset in case extraction throws: the catch keeps NotSupportedYet, so nothing is
              ' indexed and this state is returned.
              fileIndexingResult = QueryFullTextFromFileFound.NotSupportedYet
              fulltextcontents = QueryFullTextFromFile(datasource, file, altFile, fileIndexingResult, True)
            Catch ex As Exception
              Tools.ErrorMessage(ex, file & " oder " & altFile)
            End Try
          Else
            'wir haben schon einen Text zur Hand
            fileIndexingResult = QueryFullTextFromFileFound.Exists
          End If
          Extensions.Trace(Tools.clsDebug, "SaveFulltext", "Found=" & fileIndexingResult.ToString)
          ' Other extraction states, such as ExistsAndRequiresOCR or NotSupportedYet, are returned
          ' without touching the engine, and ProcessFulltextRequestThreadHandler decides what
          ' happens to the request file.
          If fileIndexingResult = QueryFullTextFromFileFound.Exists Then
            Try
              TraceLogger.LogInfo("Datensatz ID={0}, Datei={1}, wird indiziert...", recordID, file)
              AddFulltextToFulltextEngine(datasource, file, fulltextcontents)
              TraceLogger.LogInfo("Datensatz ID={0}, Datei={1}, wurde indiziert.", recordID, file)
            Catch ex As Exception
              Tools.ErrorMessage(ex, file)
              ' Indexing failures are appended to ftq.failed but, unlike the outer catch, do not
              ' put the request into the failed set.
              LogFaultedRequests(datasource, datasource.PoolPath, recordID, file, altFile, fulltextcontents, ex.Message)
              Return QueryFullTextFromFileFound.CannotSaveRecord
            End Try
          End If
          Return fileIndexingResult
        Finally
          datasource.FullTextEngine.Close()
        End Try
      Else
        Return QueryFullTextFromFileFound.NotReady
      End If
    Catch ex As Exception
      Tools.ErrorMessage(ex, file & " oder " & altFile)
      'Seit jeher lief die Indizierung an dieser Stelle, was auch immer passieren würde, durch.
      'Dies wird geändert: es kann nach einem Datenbankausfall dazu kommen, dass sämtliche Volltext-Requests im Fehlerfall
      'gedeleted würden.
      'Implementiere einstweilen FailedRequests, die "fehlerhaften" Requests nicht erneut ausführen, sondern bis...? als fehlerhaft
      'ansehen
      SyncLock __FulltextFailedRequestsQueueSyncObject__
        ' Stored as the lowercased bare name of the original request path, the same key
        ' AddFileToQueue checks, so the watcher will not queue this request again; added directly,
        ' without the 1000-entry trimming that AddFailedRequest applies.
        Dim requestFileID As String = Path.GetFileName(fulltextRequestFile).ToLower()
        If Not __FulltextFailedRequestsQueue__.Contains(requestFileID) Then __FulltextFailedRequestsQueue__.Add(requestFileID)
      End SyncLock
      LogFaultedRequests(datasource, datasource.PoolPath, recordID, file, altFile, fulltextcontents, ex.Message)
      Return QueryFullTextFromFileFound.CannotSaveRecord
    Finally
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then Tools.clsDebug.Monitor("SaveFulltext")
    End Try
  End Function

  ''' <summary>
  ''' Replaces the engine entry for a document. Any existing entry under the full archive path is
  ''' deleted first, with errors ignored, and the new text is added with the file's last write time.
  ''' Empty text therefore only removes the document from the index. Other exceptions are logged and
  ''' rethrown so that __SaveFulltext__ reports CannotSaveRecord.
  ''' </summary>
  Private Shared Sub AddFulltextToFulltextEngine(datasource As DMSDocumentDataSourceBase, file As String,
                                                 fullText As String)
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceDB_PrivateFunction, "SetFulltext", "file=" & file)
    Try
      If IsNothing(datasource) Then Throw New RADMSException("DataSource darf nicht NULL sein.")
      If IsNothing(datasource.FullTextEngine) Then Throw New RADMSException("FullTextEngine darf nicht NULL sein.")
      Dim fullFileName As String = datasource.GetFilePath(file, "", False, "")
      Try
        datasource.FullTextEngine.DeleteDocument(fullFileName)
      Catch ex As Exception
      End Try
      If String.IsNullOrEmpty(fullText) Then Exit Sub
      datasource.FullTextEngine.AddDocument(fullFileName, fullText, datasource.GetLastWriteTimeUtc(file))
    Catch ex As Exception
      Tools.ErrorMessage(ex, file)
      Throw
    Finally
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then Tools.clsDebug.Monitor("SetFulltext")
    End Try
  End Sub

  ''' <summary>
  ''' OCR may run in this process only when OCR for full text is switched on, some user has OCR, and
  ''' an engine other than None is configured; all three must hold.
  ''' </summary>
  Private Shared ReadOnly Property MayUseOCRLocal As Boolean
    Get
      Return (DMSSettings.UseOCRForFulltext AndAlso DMSSettings.HasAnyUserOCR AndAlso
              Not DMSSettings.OCREngine.Equals(DMSSettings.OCREngines.None))
    End Get
  End Property

  Private Property _FulltextRequestsQueue As Queue(Of String)
    Get
      Return __FulltextRequestsQueue__
    End Get
    Set(value As Queue(Of String))
      __FulltextRequestsQueue__ = value
    End Set
  End Property


  ''' <summary>
  ''' The queue folder is fulltextQ below the archive path and the data archive subfolder; request
  ''' files, the converter lock file and ftq.failed live in it, and the ~DEL folders of
  ''' removeAllRequestFiles beside it.
  ''' </summary>
  Public Shared Function GetFulltextQueuePath(datasource As DMSDocumentDataSourceBase) As String
    Return CombinePath(CombinePath(datasource.DMSArchivPath, datasource.DataArchivRelativeSubDir), "fulltextQ")
  End Function

  ''' <summary>
  ''' Empties the queue folder with cancellation. The folder is first renamed to a sibling ending in
  ''' ~DEL plus a new GUID, so an empty fulltextQ can be recreated at once. Then every sibling
  ''' matching name~DEL*, including folders left by earlier interrupted runs, is emptied file by
  ''' file and removed. Returns False when the token is cancelled or an unexpected error occurs,
  ''' leaving the renamed folder for the next call; with includeDir True the queue folder is not
  ''' recreated.
  ''' </summary>
  Public Shared Function removeAllRequestFiles(datasource As DMSDocumentDataSourceBase,
                                               includeDir As Boolean,
                                               token As CancellationToken) As Boolean
    Try
      _tracer.funcIn()
      Dim fulltextQueuePath As String = GetFulltextQueuePath(datasource)
      _tracer.LogInfo(fulltextQueuePath)
      Dim deleteTarget = fulltextQueuePath & $"~DEL{Guid.NewGuid()}"
      If Directory.Exists(fulltextQueuePath) Then
        Try
          ' A DirectoryNotFoundException means the folder was moved or deleted by someone else
          ' first; the cleanup of ~DEL folders below still runs.
          Directory.Move(fulltextQueuePath, deleteTarget)
        Catch ex As DirectoryNotFoundException
        End Try
      End If
      ' Enumerated lazily while the loop below walks it, after the optional recreation of
      ' fulltextQ; the recreated folder does not match the ~DEL pattern.
      Dim deleteDirs As IEnumerable(Of String) _
       = Directory.EnumerateDirectories(Path.GetDirectoryName(fulltextQueuePath), $"{Path.GetFileName(fulltextQueuePath)}~DEL*",
                                        SearchOption.TopDirectoryOnly)
      If Not includeDir Then
        ' Errors while recreating the folder are ignored and do not make the method report
        ' failure.
        Try : RARuntime.Instance.RACreatePath(fulltextQueuePath) : Catch ex As Exception : End Try
      End If
      For Each deleteDir In deleteDirs
        Try
          For Each deleteFile In Directory.EnumerateFiles(deleteDir, "*.*")
            ' Cancellation is checked before each file, so a large folder can be stopped between
            ' deletions; the method then returns False without removing the directory.
            If token.IsCancellationRequested Then Return False
            File.Delete(deleteFile)
          Next
          Directory.Delete(deleteDir, True)
        Catch ex2 As DirectoryNotFoundException
        End Try
      Next
      Return True
    Catch ex As Exception
      _tracer.LogErr(ex)
      Return False
    Finally
      _tracer.funcOut()
    End Try
  End Function

  ''' <summary>
  ''' Convenience overload. With the development switch active it runs the cancellable variant,
  ''' cancels it when the global stop-operation value changes, and always recreates the queue
  ''' folder. Otherwise it deletes the folder recursively and recreates it, logging and returning
  ''' False if the deletion throws.
  ''' </summary>
  Public Shared Function removeAllRequestFiles(datasource As DMSDocumentDataSourceBase) As Boolean
    If Tools.IstInEntwicklung("#39620") Then
      Using cts As New CancellationTokenSource()
        ' The handler is removed in the Finally, so a later stop signal cannot call Cancel on the
        ' token source after Using has disposed it.
        Dim cancelHandler As EventHandler = Sub(sender, e) cts.Cancel()
        AddHandler ExternCalls.StopCurrentOperationValueChanged, cancelHandler
        Try
          Return removeAllRequestFiles(datasource, False, cts.Token)
        Finally
          RemoveHandler ExternCalls.StopCurrentOperationValueChanged, cancelHandler
        End Try
      End Using
    End If
    Dim fulltextQueuePath As String = GetFulltextQueuePath(datasource)
    Dim ok As Boolean = False
    Try
      Directory.Delete(fulltextQueuePath, True)
      Try : RARuntime.Instance.RACreatePath(fulltextQueuePath) : Catch ex As Exception : End Try
      ok = True
    Catch ex As Exception
      Tools.ErrorMessage(ex, True)
      ok = False
    End Try
    Return ok
  End Function

  ''' <summary>
  ''' Runs the watch loop for one queue folder and blocks until a stop is signalled. The timer is
  ''' created first so that watcher events calling StartTimer find it. The watcher reacts only to
  ''' .ftq2 names, and FillQueue then adds files already present. After _event is set the timer is
  ''' stopped, and in Finally it is disposed and all handlers are detached, so nothing feeds the
  ''' queue once the method returns.
  ''' </summary>
  Private Sub ProcessFulltextRequests(datasource As DMSDocumentDataSourceBase, requestsPath As String)
    _event = New AutoResetEvent(False)
    SyncLock _ProcessingTimerSyncLock
      ' The Pair carries the data source and the folder to each tick. The timer starts ticking at
      ' once while _TimerIsActive stays False, so the first StartTimer call re-arms it and sets
      ' the flag.
      _ProcessingTimer = New Timer(AddressOf ProcessSingleQueueFileTimerCallback,
                                   New Pair(Of DMSDocumentDataSourceBase, String)(datasource, requestsPath),
                                   _waitPeriodSecondsQueueProcess, _waitPeriodSecondsQueueProcess)
    End SyncLock
    Using fileWatcher = New FileSystemWatcher(requestsPath, "*" & _FulltextRequestFilePattern_Extension2_)
      AddHandler fileWatcher.Created, AddressOf FileRequestCreated
      AddHandler fileWatcher.Renamed, AddressOf FileRequestRenamed
      AddHandler ExternCalls.StopCurrentOperationValueChanged, AddressOf StopCurrentOperationValueChangedHandler
      fileWatcher.EnableRaisingEvents = True
      Try
        FillQueue(requestsPath)
        Extensions.Trace(Tools.clsDebug, "WatchFulltextRequests", "before WaitOne")
        ' Woken only by StopCurrentOperationValueChangedHandler or by a tick that sees the stop
        ' request; an empty queue stops the timer but does not end this wait.
        _event.WaitOne()
        Me.EndTimer()
        Extensions.Trace(Tools.clsDebug, "WatchFulltextRequests", "after WaitOne")
      Finally
        SyncLock _ProcessingTimerSyncLock
          If Not _ProcessingTimer Is Nothing Then
            _ProcessingTimer.Dispose()
            _ProcessingTimer = Nothing
          End If
        End SyncLock
        fileWatcher.EnableRaisingEvents = False
        RemoveHandler fileWatcher.Created, AddressOf FileRequestCreated
        RemoveHandler fileWatcher.Renamed, AddressOf FileRequestRenamed
        RemoveHandler ExternCalls.StopCurrentOperationValueChanged, AddressOf StopCurrentOperationValueChangedHandler
      End Try
    End Using
  End Sub

  ''' <summary>
  ''' Arms the timer only if it is not marked active. Change restarts the countdown, so repeated
  ''' watcher events do not keep pushing the next tick further out.
  ''' </summary>
  Private Sub StartTimer()
    SyncLock _ProcessingTimerSyncLock
      If Not _TimerIsActive Then
        _ProcessingTimer.Change(_waitPeriodSecondsQueueProcess, _waitPeriodSecondsQueueProcess)
        _TimerIsActive = True
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Stops further ticks and clears the flag. The callback calls this while holding
  ''' _FulltextRequestsQueueSyncLock, so there the timer lock is taken inside the queue lock.
  ''' </summary>
  Private Sub EndTimer()
    SyncLock _ProcessingTimerSyncLock
      If _TimerIsActive Then
        _ProcessingTimer.Change(Timeout.Infinite, Timeout.Infinite)
        _TimerIsActive = False
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' One timer tick. It skips if a previous tick is still running, then takes the multi-instance
  ''' system lock, and the wait for that lock is abandoned once a stop is requested. Under the lock
  ''' it dequeues and processes request files until one returns Exists or the queue empties, which
  ''' stops the timer. A stop request ends the tick too, and also wakes ProcessFulltextRequests. If
  ''' the lock is not obtained, the queue is left untouched for the next tick.
  ''' </summary>
  Private Sub ProcessSingleQueueFileTimerCallback(state As Object)
    If Monitor.TryEnter(_ProcessSingleQueueFileTimerCallbackLock) Then
      Try
        Dim lck As New DMSSystemLock
        Dim queueState As Pair(Of DMSDocumentDataSourceBase, String) = TryCast(state, Pair(Of DMSDocumentDataSourceBase, String))
        ' Lets DMSSystemLock abandon its wait as soon as the data source reports that the current
        ' operation should stop.
        Dim handler As New CancelEventHandler(
          Sub(sender, e) e.Cancel = ExternCalls._ShouldStopCurrentOperation_(queueState.First))

        AddHandler lck.WaitingForLock, handler
        If lck.SetMultiInstanceLock(_waitPeriodSecondsQueueProcess * 1000) Then
          Try
            Dim requestFile As String = Nothing
            Dim foundState As QueryFullTextFromFileFound
            Do
              If ExternCalls._ShouldStopCurrentOperation_(queueState.First) Then
                Me.EndTimer()
                _event.Set()
                Return
              End If
              SyncLock _FulltextRequestsQueueSyncLock
                ' Stopping the timer on an empty queue happens under the queue lock that
                ' AddFileToQueue also uses. A file enqueued right after this check is followed by
                ' StartTimer, which re-arms the timer, so the file is not left waiting.
                If _FulltextRequestsQueue.Count > 0 Then
                  requestFile = _FulltextRequestsQueue.Dequeue()
                Else
                  requestFile = Nothing
                  EndTimer()
                End If
              End SyncLock
              If String.IsNullOrEmpty(requestFile) Then Exit Do

              Extensions.Trace(Tools.clsDebug, "ProcessSingleQueueFileTimerCallback", requestFile)
              ' The loop goes on past requests that end in any other state and stops at the first
              ' Exists, so each tick indexes at most one request successfully; a request deleted
              ' and reported as Exists also ends the tick.
              foundState = Me.TryProcessFulltextRequest(queueState.First, requestFile)
            Loop While foundState <> QueryFullTextFromFileFound.Exists
          Catch ex As Exception
            Tools.ErrorMessage(ex, True)
          Finally
            lck.ReleaseMultiInstanceLock()
          End Try
        Else
          Extensions.Trace(Tools.clsDebug, "ProcessSingleQueueFileTimerCallback", "Exklusiv geseprrt")
        End If
        RemoveHandler lck.WaitingForLock, handler
      Finally
        Monitor.Exit(_ProcessSingleQueueFileTimerCallbackLock)
      End Try
    Else
      'Sub gesperrt...
      Extensions.Trace(Tools.clsDebug, "ProcessSingleQueueFileTimerCallback", "---> ist bereits beschäftigt")
    End If
  End Sub

  ''' <summary>
  ''' Runs on a watcher thread when a .ftq2 file appears; the timer is restarted only if
  ''' AddFileToQueue accepted the path.
  ''' </summary>
  Private Sub FileRequestCreated(sender As Object, e As FileSystemEventArgs)
    'Async
    If Me.AddFileToQueue(e.FullPath) Then
      Extensions.Trace(Tools.clsDebug, "FileRequestCreated", String.Format("SettingEvent: {0}", e.Name))
      StartTimer()
    End If
  End Sub

  ''' <summary>
  ''' Renames count because request files become visible under a .ftq2 name this way, for example
  ''' when ProcessFulltextRequestThreadHandler turns a request into its op variant or restores a
  ''' claimed file.
  ''' </summary>
  Private Sub FileRequestRenamed(sender As Object, e As RenamedEventArgs)
    'Async
    If Me.AddFileToQueue(e.FullPath) Then
      Extensions.Trace(Tools.clsDebug, "FileRequestRenamed", String.Format("SettingEvent: {0} => {1}", e.OldName, e.Name))
      StartTimer()
    End If
  End Sub

  ''' <summary>
  ''' Raised from outside when the stop-operation value changes; setting _event ends the wait in
  ''' ProcessFulltextRequests, which then stops the timer.
  ''' </summary>
  Private Sub StopCurrentOperationValueChangedHandler(sender As Object, e As EventArgs)
    'Async 
    Extensions.Trace(Tools.clsDebug, "StopCurrentOperationValueChangedHandler", "*SettingEvent*")
    m_ExitWatchFulltextRequests = True
    _event.Set()
  End Sub

  ''' <summary>
  ''' Queues every .ftq2 file already in the folder in random order: each pass picks a random index
  ''' from the remaining list and removes it, so n files are handled in n passes and none twice by
  ''' this method.
  ''' </summary>
  Private Sub FillQueue(path As String)
    Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequests", "Prüfe auf zu verarbeitende Dokumente.")
    Dim requestFiles = New List(Of String)(Tools.GetFiles(path, _FulltextRequestFilePattern2, SearchOption.TopDirectoryOnly))
    Dim shuffle As New Random
    Do While requestFiles.Count <> 0
      Dim k = shuffle.Next(requestFiles.Count)
      Me.AddFileToQueue(requestFiles(k))
      requestFiles.RemoveAt(k)
    Loop
  End Sub

  ''' <summary>
  ''' Puts a path into the in-memory queue unless it is a claimed in-progress name, an op request
  ''' while some user has OCR, or a name in the failed set. The result decides whether the caller
  ''' restarts the timer. A path can still be queued twice, by FillQueue and a Created event; the
  ''' second attempt then finds no file under that name and returns NotReady.
  ''' </summary>
  Private Function AddFileToQueue(ByVal file As String) As Boolean
    Dim fileName As String = Path.GetFileName(file).ToLower()
    ' Like treats @ literally, so this matches the claimed names built in
    ' ProcessFulltextRequestThreadHandler, such as ~<timestamp>-<user>~id42.ftq2@; the name was
    ' lowercased first, matching the lowercase pattern.
    If fileName Like "~*" & _FulltextRequestFilePattern_Extension2_ & "@" Then Return False
    If Path.GetFileNameWithoutExtension(file).RANoNothing.EndsWith(_OCRSuffix_) AndAlso DMSSettings.HasAnyUserOCR Then
      Return False
    End If
    Dim fulltextRequestSuccesfullyAdded As Boolean = False
    ' The failed set is keyed by lowercased bare file name, the same way AddFailedRequest and
    ' __SaveFulltext__ store entries.
    SyncLock __FulltextFailedRequestsQueueSyncObject__
      fulltextRequestSuccesfullyAdded = Not __FulltextFailedRequestsQueue__.Contains(fileName)
    End SyncLock
    If fulltextRequestSuccesfullyAdded Then
      SyncLock _FulltextRequestsQueueSyncLock
        _FulltextRequestsQueue.Enqueue(file)
      End SyncLock
    End If
    Return fulltextRequestSuccesfullyAdded
  End Function

  ''' <summary>
  ''' Processes one queued request and decides whether its file survives. Names ending in op are
  ''' processed only if OCR may run locally. If OCR is on but not usable here, the state is NotReady
  ''' and the file stays; if OCR is off, the file is deleted and Exists returned. Afterwards, an
  ''' OCR-needing result with OCR off deletes the file, and so does a missing source or record once
  ''' the request is older than the lifetime limit.
  ''' </summary>
  Public Function TryProcessFulltextRequest(datasource As DMSDocumentDataSourceBase,
                                            ByVal file As String) As QueryFullTextFromFileFound
    Dim foundState As QueryFullTextFromFileFound
    If Path.GetFileNameWithoutExtension(file).RANoNothing.EndsWith(_OCRSuffix_) Then
      If DMSSettings.UseOCRForFulltext Then
        If MayUseOCRLocal Then
          foundState = ProcessFulltextRequest(datasource, file)
        Else
          Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "Discarding file: No OCR avail " & """" & file & """")
          foundState = QueryFullTextFromFileFound.NotReady
        End If
      Else
        Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "Discarding file: No OCR avail at all-> deleting file " & """" &
                                                   file & """")
        KillFile(file, False)
        ' Reporting Exists ends the current timer tick's loop, exactly as a real success would.
        foundState = QueryFullTextFromFileFound.Exists
      End If
    Else
      foundState = ProcessFulltextRequest(datasource, file)
    End If

    If foundState = QueryFullTextFromFileFound.ExistsAndRequiresOCR AndAlso Not DMSSettings.UseOCRForFulltext Then
      Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "Discarding file: No OCR avail at all-> deleting file " & """" &
                                                 file & """")
      KillFile(file, False)
      foundState = QueryFullTextFromFileFound.Exists
    Else
      ' Example: a request created 8 days ago whose source file is missing gives FileDoesNotExist;
      ' 8 is more than 7, so IsRequestValid returns False and the request file is removed, whereas
      ' at 3 days it would be kept for a later retry.
      If Not IsRequestValid(file, foundState) Then
        Dim logMessage As String = _
      $"Source file does not exist for more than {REQUESTLIFETIME_MAXDAYS} days. Deleting request {file}"
        TraceLogger.LogInfo(logMessage)
        Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", logMessage)
        KillFile(file, False)
      End If
    End If
    Return foundState
  End Function

  ''' <summary>
  ''' Runs the request and then, whatever the outcome, forces a full garbage collection and waits
  ''' for pending finalizers before returning the state.
  ''' </summary>
  Public Shared Function ProcessFulltextRequest(datasource As DMSDocumentDataSourceBase,
                                                ByVal fulltextRequestFile As String) As QueryFullTextFromFileFound

    Try
      Return ProcessFulltextRequestThreadHandler(datasource, fulltextRequestFile)
    Finally
      Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "GC.Collect in")
      GC.Collect()
      GC.WaitForPendingFinalizers()
      Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "GC.Collect out")
    End Try
  End Function

  ''' <summary>
  ''' Overload that creates a default data source just for the read, which is needed when a record
  ''' must be loaded to fill in missing file names.
  ''' </summary>
  Public Shared Function ReadRequestXML(ByVal file As String) As FulltextRequest
    Using datasource As DMSDocumentDataSourceBase = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
      Return ReadRequestXML(file, datasource)
    End Using
  End Function

  ''' <summary>
  ''' Reads a request file. XML deserialization comes first. If it fails, the file is read as plain
  ''' text and each public property of FulltextRequest is filled from the first
  ''' &lt;Name&gt;value&lt;/Name&gt; match, converted to the property type; the read gives up when
  ''' no property matched. A request with neither file nor altfile is completed from the record when
  ''' recordid is positive and the record loads, otherwise Nothing is returned.
  ''' </summary>
  Public Shared Function ReadRequestXML(ByVal file As String,
                                        datasource As DMSDocumentDataSourceBase) As FulltextRequest
    Dim request As FulltextRequest = Nothing
    Try
      request = XMLFileSerialization.DeserializeType(Of FulltextRequest)(file)
    Catch ex As Exception
      request = Nothing
    End Try

    If request Is Nothing Then
      'Versuche es als "alt" request-Datei zu lesen:
      'es handelt sich um fully qualified plain text

      Dim lines As String = Nothing
      Try
        lines = Tools.ReadPlainAnsiText(file)
      Catch ex As Exception
      End Try
      If Not String.IsNullOrEmpty(lines) Then
        request = New FulltextRequest
        Dim properties As PropertyInfo() = GetType(FulltextRequest).GetProperties()
        Dim requestPropertiesFound As Integer = 0
        For Each pi As PropertyInfo In properties
          ' Example: for the property recordid the pattern is
          ' <recordid>((?'value'.*?))</recordid>, so <recordid>42</recordid> yields 42 after
          ' conversion; without Singleline the lazy match cannot cross a line break.
          Dim propertyRegex As Regex = New Regex(String.Format("<{0}>((?'value'.*?))</{0}>", pi.Name))
          Dim m As Match = propertyRegex.Match(lines)
          If m.Success Then
            'Feststellung: RegEx, RegexOptions.Compiled => .net 4 okay, .net 3 ist viel langsamer...

            Dim value As Object
            ' A value that cannot be converted to the property type throws out of this method,
            ' since only the XML and text reads are guarded.
            value = Convert.ChangeType(m.Result("${value}"), pi.PropertyType)
            pi.SetValue(request, value, Nothing)
            requestPropertiesFound += 1
          End If
        Next
        If requestPropertiesFound = 0 Then
          request = Nothing
        End If
      End If
    End If
    If Not request Is Nothing AndAlso String.IsNullOrEmpty(request.file) AndAlso String.IsNullOrEmpty(request.altfile) Then
      'hier sind wir in der Bredouille ;-)
      If request.recordid > 0 Then
        Using dms As New DMSDocument(datasource)
          ' Any non-zero load result counts as found here, and the pool is taken from the current
          ' data source, not from the request.
          If dms.Load(request.recordid) <> 0 Then
            request.file = dms.Dateiname
            request.altfile = dms.DateinameDruck
            request.pool = Main.GetShortPool(datasource.DatPath, datasource.PoolPath)

            Return request
          End If
        End Using
      End If

      request = Nothing
    End If
    Return request
  End Function

  ''' <summary>
  ''' Claims, reads and finishes one request file. The file is first renamed to
  ''' ~timestamp-user~name@, so watchers skip it; if a competing process renamed it first, the
  ''' FileNotFoundException is ignored. Depending on the SaveFullText state, the claimed file
  ''' becomes an op request, is deleted, stays in place, or is logged and deleted. An unreadable
  ''' file or unexpected error marks the request failed, and the claimed file is renamed back or
  ''' deleted. The state starts as NotReady, which is returned when the file no longer exists.
  ''' </summary>
  Private Shared Function ProcessFulltextRequestThreadHandler(datasource As DMSDocumentDataSourceBase,
                                                              ByVal fulltextRequestFile As String) As QueryFullTextFromFileFound
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceSR_PublicFunction, "ProcessFulltextRequest", fulltextRequestFile)

    Dim foundState As QueryFullTextFromFileFound = QueryFullTextFromFileFound.NotReady

    Dim _RequestFailed_ As Boolean = False
    Dim usedFulltextRequestFile As String = Nothing
    Try
      If File.Exists(fulltextRequestFile) Then
        Try
          ' Example: id42.ftq2 claimed by user u becomes ~<yyyyMMddhhmmss>-u~id42.ftq2@ in the
          ' same folder; EnqueueAbortedRequests reads the timestamp back from characters 1 to 14
          ' and strips everything up to the last ~ and the trailing @.
          usedFulltextRequestFile = CombinePath(Path.GetDirectoryName(fulltextRequestFile),
                                                String.Format("~{1}-{0}~{2}@",
                                                              Main.Settings.sRABenutzer,
                                                              Now.ToString("yyyyMMddhhmmss"),
                                                              Path.GetFileName(fulltextRequestFile)))
          My.Computer.FileSystem.RenameFile(fulltextRequestFile, Path.GetFileName(usedFulltextRequestFile))
          Try
            Dim request As FulltextRequest = ReadRequestXML(usedFulltextRequestFile, datasource)
            If request Is Nothing Then
              Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "not a fulltext request file: " & fulltextRequestFile)
              _RequestFailed_ = True
              ' Exit Try leaves the inner Try with _RequestFailed_ set, so the Finally below
              ' records the request as failed and restores or deletes the claimed file.
              Exit Try
            End If
            ' The same whole-extension, case-insensitive comparison as in _EnqueueAsRequest; a
            ' non-indexable file's request is deleted without touching the engine.
            If StringExtensions.Contains(Path.GetExtension(request.file), _NonIndexableFileExtensionPatterns,
                                         StringExtensions.SearchCriterion.EqualsToAnyPattern,
                                         StringComparison.InvariantCultureIgnoreCase) Then
              Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "NonIndexable: " & request.file)
              Tools.KillFileSilentlyEvenOnProcessEnd(usedFulltextRequestFile)
            Else
              Dim poolPathBackup As String = datasource.PoolPath
              Try
                ' The data source's pool is switched to the request's pool for indexing and
                ' restored in Finally, because the same data source object serves requests from
                ' different pools.
                datasource.PoolPath = Main.GetPoolPathFromShort(request.pool)
                ' Index entries listed in the request are removed one by one; a failure on one
                ' entry does not stop the others or the indexing.
                If Not request.FilesToDelete.IsNullOrEmpty() Then
                  For Each f As String In request.FilesToDelete
                    Try
                      If Not String.IsNullOrEmpty(f) Then
                        datasource.FullTextEngine.DeleteDocument(datasource.GetFilePath(f, "", False, ""))
                      End If
                    Catch
                    End Try
                  Next
                End If
                ' The original request path, not the claimed one, is passed so that a failure
                ' recorded inside __SaveFulltext__ uses the name AddFileToQueue checks.
                foundState = SaveFullText(datasource, request.recordid, request.file, request.altfile,
                                           request.fulltextcontents, fulltextRequestFile)
              Finally
                datasource.PoolPath = poolPathBackup
              End Try
              ' The EndsWith check keeps an op request from being converted again. Example:
              ' id42.ftq2 becomes id42op.ftq2, and an existing id42op.ftq2 is deleted first so the
              ' rename cannot collide.
              If foundState = QueryFullTextFromFileFound.ExistsAndRequiresOCR AndAlso
                 DMSSettings.UseOCRForFulltext AndAlso Not fulltextRequestFile.EndsWith("op.ftq2") Then
                Dim ocrRequestFile As String = CombinePath(Path.GetDirectoryName(fulltextRequestFile),
                                                          Path.GetFileNameWithoutExtension(fulltextRequestFile)) &
                                              _OCRSuffix_ & Path.GetExtension(fulltextRequestFile)
                If File.Exists(ocrRequestFile) Then Tools.KillFileSilentlyEvenOnProcessEnd(ocrRequestFile)
                My.Computer.FileSystem.RenameFile(usedFulltextRequestFile, Path.GetFileName(ocrRequestFile))
              ElseIf foundState = QueryFullTextFromFileFound.Exists Then
                Tools.KillFileSilentlyEvenOnProcessEnd(usedFulltextRequestFile)
              ElseIf foundState = QueryFullTextFromFileFound.CannotSaveRecord Then
                ' CannotSaveRecord returns with the claimed file still on disk under its ~ name;
                ' the failed flag is not set on this path, so the Finally leaves it there.
                Return foundState
              Else
                'eigentliche Operation endete fehlerhaft...
                LogFaultedRequests(datasource, datasource.PoolPath, request.recordid, request.file, request.altfile,
                                   request.fulltextcontents, foundState.ToString())
                Tools.KillFileSilentlyEvenOnProcessEnd(usedFulltextRequestFile)
              End If
            End If
          Catch ex As FileNotFoundException
          Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            _RequestFailed_ = True
          End Try
        Catch ex As FileNotFoundException
        Catch ex As Exception
          Tools.ErrorMessage(ex, True)
        End Try
      End If
    Catch ex As Exception
      Tools.ErrorMessage(ex, True)
    Finally
      ' The claimed file is restored only when the original name is free, which keeps a newer
      ' request written there meanwhile; in that case the claimed copy is deleted instead.
      If _RequestFailed_ Then
        AddFailedRequest(fulltextRequestFile)
        If Not String.IsNullOrEmpty(usedFulltextRequestFile) Then
          If Not File.Exists(fulltextRequestFile) Then
            Try
              My.Computer.FileSystem.RenameFile(usedFulltextRequestFile, Path.GetFileName(fulltextRequestFile))
            Catch ex2 As FileNotFoundException
            Catch ex2 As Exception
              Tools.ErrorMessage(ex2, True)
            End Try
          Else
            Tools.KillFileSilentlyEvenOnProcessEnd(usedFulltextRequestFile)
          End If
        End If
      End If
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then Tools.clsDebug.Monitor("ProcessFulltextRequest")
    End Try

    Return foundState
  End Function

  ''' <summary>
  ''' Only a missing source file or record lets a request expire; its age is the time since the
  ''' request file's UTC creation time, compared with REQUESTLIFETIME_MAXDAYS. Every other state
  ''' counts as valid.
  ''' </summary>
  Private Shared Function IsRequestValid(requestfile As String,
                                         found As QueryFullTextFromFileFound) As Boolean
    If found = QueryFullTextFromFileFound.FileDoesNotExist OrElse
       found = QueryFullTextFromFileFound.RecordDoesNotExist Then
      Dim fiRequestfile As New FileInfo(requestfile)
      Return (DateTime.UtcNow - fiRequestfile.CreationTimeUtc).TotalDays <= REQUESTLIFETIME_MAXDAYS
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Stores the lowercased bare file name. When the set grows past 1000 names, whichever entry the
  ''' set enumerates first is removed, so it stays at 1000 entries.
  ''' </summary>
  Private Shared Sub AddFailedRequest(ByVal file As String)
    file = Path.GetFileName(file).ToLower()
    SyncLock __FulltextFailedRequestsQueueSyncObject__
      If Not __FulltextFailedRequestsQueue__.Contains(file) Then
        __FulltextFailedRequestsQueue__.Add(file)

        If __FulltextFailedRequestsQueue__.Count > 1000 Then
          __FulltextFailedRequestsQueue__.Remove(__FulltextFailedRequestsQueue__.First())
        End If
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Starts the legacy conversion once per process as a foreground thread at lowest priority, so a
  ''' running conversion keeps the process alive until it ends or is aborted. The thread works on a
  ''' clone of the data source and disposes that clone itself.
  ''' </summary>
  Private Sub EnqueueRequestsOlderVersions(datasource As DMSDocumentDataSourceBase)
    SyncLock _OldRequestConverterThreadLock
      If _OldRequestConverterThread Is Nothing Then
        _OldRequestConverterThread =
          New Thread(New ParameterizedThreadStart(AddressOf EnqueueRequestsOlderVersionsThread))
        With _OldRequestConverterThread
          .IsBackground = False
          .Priority = ThreadPriority.Lowest
          .Start(datasource.Clone())
        End With
      End If
    End SyncLock
  End Sub

  ''' <summary>
  ''' Runs on the converter thread. Under a file lock in the queue folder, so only one holder
  ''' converts at a time, it releases claimed legacy requests older than 12 hours. Then it rewrites
  ''' each id*.ftq file as a current request, pausing between files. If the lock is not obtained
  ''' nothing is done, and the cloned data source is disposed in every case.
  ''' </summary>
  Private Sub EnqueueRequestsOlderVersionsThread(data As Object)
    Dim dataSource As DMSDocumentDataSourceBase = DirectCast(data, DMSDocumentDataSourceBase)
    Try
      Dim fulltextQueuePath As String = GetFulltextQueuePath(dataSource)
      Dim oldRequestFiles As String() = Tools.GetFiles(fulltextQueuePath, "~*.ftq", SearchOption.TopDirectoryOnly)
      Dim requestFiles As String() = Tools.GetFiles(fulltextQueuePath, _FulltextRequestFilePattern,
                                                    SearchOption.TopDirectoryOnly)
      If (oldRequestFiles IsNot Nothing AndAlso oldRequestFiles.Length > 0) _
 Or (requestFiles IsNot Nothing AndAlso requestFiles.Length > 0) Then
        Dim lckFile As String = CombinePath(fulltextQueuePath, "convertingOldRequests.lck")
        Using convertLock As New FileLock(lckFile)
          If convertLock.Lock Then


            If Not Directory.Exists(fulltextQueuePath) Then
              RARuntime.Instance.RACreatePath(fulltextQueuePath)
            End If
            If oldRequestFiles IsNot Nothing AndAlso oldRequestFiles.Length > 0 Then
              EnqueueAbortedRequests(dataSource, oldRequestFiles)
            End If

            ' Example: an interval of 60000 gives timeout 60 and 30 calls of the stop check with
            ' argument 2000 between files; a reported stop returns at once, leaving the rest for a
            ' later run, and Using disposes the lock.
            Dim timeout As Integer = DMSSettings.UserFulltextAnalyseInterval \ 1000
            For Each requestFile As String In requestFiles
              TransformFulltextRequestFile(dataSource, requestFile)
              For i As Integer = 1 To timeout \ 2
                If ExternCalls._ShouldStopCurrentOperation_(2000) Then Return
              Next
            Next
            convertLock.Unlock()
          End If
        End Using
      End If
    Finally
      dataSource.Dispose()
    End Try
  End Sub

  ''' <summary>
  ''' Aborts the converter thread if it is still running; the shared lock keeps this from racing
  ''' with its creation.
  ''' </summary>
  Private Sub TerminateOlderVersionsThread()
    SyncLock _OldRequestConverterThreadLock
      If Not _OldRequestConverterThread Is Nothing AndAlso _OldRequestConverterThread.IsAlive Then _
        _OldRequestConverterThread.Abort()
    End SyncLock
  End Sub

  ''' <summary>
  ''' Converts one legacy id*.ftq file. The file is claimed by renaming it to ~timestamp-user~name
  ''' without a trailing @, and its whole content is taken as the full text. If the record id from
  ''' the name loads, a current request with reason old is enqueued and the claimed file deleted. An
  ''' id of 0 leaves the claimed file in place, and an exception in the inner block restores the
  ''' original name.
  ''' </summary>
  Private Sub TransformFulltextRequestFile(datasource As DMSDocumentDataSourceBase,
                                           ByVal fulltextRequestFile As String)
    If fulltextRequestFile.EndsWith(_FulltextRequestFilePattern_Extension_) Then
      If File.Exists(fulltextRequestFile) Then
        Try
          Dim tempFile As String = CombinePath(Path.GetDirectoryName(fulltextRequestFile),
                                               String.Format("~{1}-{0}~{2}",
                                                             Main.Settings.sRABenutzer,
                                                             Now.ToString("yyyyMMddhhmmss"),
                                                             Path.GetFileName(fulltextRequestFile)))
          My.Computer.FileSystem.RenameFile(fulltextRequestFile, Path.GetFileName(tempFile))
          Try
            ' Example: id42op.ftq gives base id42op, Substring(2) gives 42op, the text left of op
            ' is 42, so ID is 42; a name without a number gives 0 and is only traced.
            Dim ID As Integer = Tools.GetLeftOf(Path.GetFileNameWithoutExtension(fulltextRequestFile).Substring(2),
                                                _OCRSuffix_).RAToInteger(0)
            Dim fulltextcontents As String = Nothing
            Try
              fulltextcontents = Tools.ReadPlainAnsiText(tempFile)
            Catch
            End Try
            If ID <> 0 Then
              Try
                Try
                  Using dms As New DMSDocument(datasource)
                    dms._IgnoreSB = True
                    ' A request is enqueued only when Load returns the requested id itself.
                    If dms.Load(ID) = ID Then
                      'alten Request enqueuen!!!
                      EnqueueFulltextRequest(datasource, dms.Akte.PoolPath, ID, dms.Dateiname, dms.DateinameDruck,
                                             fulltextcontents, "old")
                    End If
                  End Using
                  ' Reached when enqueueing did not throw, even if the record did not load; a
                  ' FulltextNotActiveException from a full paused list skips this delete and is
                  ' swallowed silently.
                  Tools.KillFileSilentlyEvenOnProcessEnd(tempFile)
                Catch ex As FulltextNotActiveException
                Catch ex As Exception
                  Tools.ErrorMessage(ex, True)
                End Try
              Finally
                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then Tools.clsDebug.Monitor("SaveFulltext")
              End Try
            Else
              Extensions.Trace(Tools.clsDebug, "ProcessFulltextRequest", "ID=0: " & fulltextRequestFile)
            End If
          Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            My.Computer.FileSystem.RenameFile(tempFile, Path.GetFileName(fulltextRequestFile))
          End Try
        Catch ex As Exception
          Tools.ErrorMessage(ex, True)
        End Try
      End If
    End If
  End Sub

  ''' <summary>
  ''' Releases claimed requests whose claim is older than 12 hours by renaming them back to their
  ''' original names, and stops early when the data source reports a stop. The timestamp is read
  ''' from fixed positions after the leading ~, so names must follow the claim format, and a shorter
  ''' name makes Substring throw. The input array is returned unchanged.
  ''' </summary>
  Public Shared Function EnqueueAbortedRequests(datasource As DMSDocumentDataSourceBase, files As String()) As String()
    'abgebrochene Requests werden nach etwa 11,5 Stunden wieder freigegeben,
    ' sofern die _lck_ nicht zwischenzeitlich gesetzt wurde
    For Each abortedFile As String In files
      Dim requestFileName As String = Path.GetFileName(abortedFile)
      Dim stringId As String = requestFileName
      Dim created As New Date(stringId.Substring(1, 4).RAToInteger(0),
                              stringId.Substring(5, 2).RAToInteger(0),
                              stringId.Substring(7, 2).RAToInteger(0),
                              stringId.Substring(9, 2).RAToInteger(0),
                              stringId.Substring(11, 2).RAToInteger(0),
                              stringId.Substring(13, 2).RAToInteger(0))
      ' Duration makes the age positive, so a timestamp more than 12 hours in the future is
      ' released as well.
      Dim ageRequestFile As TimeSpan = DateTime.Now - created
      ageRequestFile = ageRequestFile.Duration
      If ageRequestFile.TotalHours > 12 Then
        Extensions.Trace(Tools.clsDebug, "WatchFulltextRequests", String.Format("Datei ""{0}"" wird wieder freigegeben", requestFileName))

        ' Example: ~<timestamp>-u~id42.ftq2@ keeps the text after the last ~, id42.ftq2@, and then
        ' drops the @; a failed rename, for instance because the original name exists again, is
        ' ignored.
        Dim newFileName As String = Path.GetFileName(abortedFile).Substring(stringId.LastIndexOf("~"c) + 1)
        If newFileName.EndsWith("@") Then newFileName = newFileName.Substring(0, newFileName.Length - 1)
        If File.Exists(abortedFile) Then
          Try : My.Computer.FileSystem.RenameFile(abortedFile, newFileName) : Catch : End Try
        End If
      End If
      stringId = Nothing
      If ExternCalls._ShouldStopCurrentOperation_(datasource) Then Return files
    Next
    Return files
  End Function

  ''' <summary>
  ''' Builds a request from loose values, converting the pool path to its short form relative to the
  ''' data path, and hands it to the activation-aware overload.
  ''' </summary>
  Friend Shared Function EnqueueFulltextRequest(dataSource As DMSDocumentDataSourceBase,
                                                poolpath As String,
                                                recordID As Integer,
                                                ByVal file As String,
                                                altFile As String, fulltextcontents As String, reason As String) As Boolean
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceDB_PrivateFunction, "EnqueueFulltextRequest",
                     String.Format("ID={0} File={1} AltFile={2}", recordID, file, altFile))
    Try
      Dim request As FulltextRequest = New FulltextRequest
      request.pool = Main.GetShortPool(dataSource.DatPath, poolpath)
      request.recordid = recordID
      request.file = file
      request.altfile = altFile
      request.fulltextcontents = fulltextcontents
      request.reason = reason
      Return EnqueueFulltextRequest(dataSource, request)
    Finally
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then _
        Tools.clsDebug.Monitor("EnqueueFulltextRequest", recordID.ToString())
    End Try
  End Function

  ''' <summary>
  ''' Routes a request by the current activation state, re-read from a new DMSSettings on each pass.
  ''' Active writes a request file. Paused appends the id to the paused list; if the
  ''' activation-state lock cannot be taken, it sleeps 100 ms and tries again, and the state may
  ''' have become Active meanwhile. Any other state returns False, as does a missing or dummy
  ''' engine.
  ''' </summary>
  Friend Shared Function EnqueueFulltextRequest(dataSource As DMSDocumentDataSourceBase, request As FulltextRequest) As Boolean
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceDB_PrivateFunction, "EnqueueFulltextRequest",
                     String.Format("ID={0} File={1} AltFile={2}", request.recordid, request.file, request.altfile))
    Try
      If dataSource.FullTextEngine IsNot Nothing AndAlso Not TypeOf dataSource.FullTextEngine Is DummyFullTextEngine Then
        While True
          Dim settings = New DMSSettings
          If settings.FullTextActivationState.HasFlag(FullTextActivationState.Active) Then
            Extensions.Trace(Tools.clsDebug(), "EnqueueFulltextRequest", $"Request with Id={request.recordid} will be enqueued as a request")
            Return _EnqueueAsRequest(dataSource, request)
          ElseIf settings.FullTextActivationState.HasFlag(FullTextActivationState.Paused) Then
            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then Tools.clsDebug.Monitor("Fulltext indexing service is paused", request.recordid.ToString())
            Extensions.Trace(Tools.clsDebug, "EnqueueFulltextRequest", $"Request Id={request.recordid} will be enqueued in paused list")
            If _EnqueueAsPausedRequest(dataSource, request) Then
              Return True
            Else
              Thread.Sleep(100)
            End If
          Else
            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then Tools.clsDebug.Monitor("Fulltext indexing service is disabled", request.recordid.ToString())
            Return False
          End If
        End While
      End If
    Finally
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then _
           Tools.clsDebug.Monitor("EnqueueFulltextRequest", request.recordid.ToString())
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Writes an immediate request file. Non-indexable extensions are refused. Graphics other than
  ''' PDF, and any request whose reason is the text ExistsAndRequiresOCR, get the op suffix. The
  ''' name is id plus the record id, or a new GUID when the id is 0. Before writing, the other
  ''' variant of the same name is deleted, so a record has either a plain or an op request file.
  ''' </summary>
  Private Shared Function _EnqueueAsRequest(dataSource As DMSDocumentDataSourceBase, request As FulltextRequest) As Boolean
    Dim suffix As String = Nothing
    Dim fileType = RAFileHelper.GetFileExtensionLCase(request.file)
    If StringExtensions.Contains(fileType, _NonIndexableFileExtensionPatterns,
                                 StringExtensions.SearchCriterion.EqualsToAnyPattern,
                                 StringComparison.InvariantCultureIgnoreCase) Then
      Extensions.Trace(Tools.clsDebug, "EnqueueFulltextRequest", "NonIndexable: " & request.file)
      Return False
    End If
    Dim requiresOCR As Boolean =
          String.Equals(request.reason.RANoNothing, QueryFullTextFromFileFound.ExistsAndRequiresOCR.ToString)
    If Tools.getFileKind(fileType) = FileKind.Grafik OrElse requiresOCR Then
      ' Example: a .tif of kind Grafik gets suffix op; a .pdf stays without suffix unless the
      ' reason demands OCR, whatever kind getFileKind reports for it.
      If Not String.Equals(fileType, ".pdf") OrElse requiresOCR Then suffix = _OCRSuffix_
    End If
    Dim fulltextQueuePath As String = GetFulltextQueuePath(dataSource)
    ' A plain file occupying the folder path would block creating the directory, so it is removed
    ' first.
    If File.Exists(fulltextQueuePath) Then Tools.KillFileEvenOnProcessEnd(fulltextQueuePath)
    If Not Directory.Exists(fulltextQueuePath) Then
      Try
        RARuntime.Instance.RACreatePath(fulltextQueuePath)
      Catch ex As Exception
        Throw New RADMSException($"Konnte das Verzeichnis ""{fulltextQueuePath}"" nicht erstellen.", ex)
      End Try
    End If
    Extensions.Trace(Tools.clsDebug(), "EnqueueFulltextRequest", $"fulltextQ: {Directory.Exists(fulltextQueuePath)}")

    Dim requestFilepath As String = Nothing
    If Not request.recordid.Equals(0) Then
      requestFilepath = CombinePath(fulltextQueuePath,
                                    _FulltextRequestFilePattern_Prefix_ &
                                    _FulltextRequestFilePattern2.Replace("*", request.recordid.ToString()))
    Else
      requestFilepath = CombinePath(fulltextQueuePath,
                                    $"{RARuntime.Instance.RAGetGuid()}{_FulltextRequestFilePattern_Extension2_}")
    End If
    ' Example for record 42: with suffix, id42.ftq2 is deleted and id42op.ftq2 written; without
    ' suffix, id42op.ftq2 is deleted and id42.ftq2 written.
    If Not String.IsNullOrEmpty(suffix) Then
      Tools.KillFileSilentlyEvenOnProcessEnd(requestFilepath)
      requestFilepath = CombinePath(Path.GetDirectoryName(requestFilepath),
                                    Path.GetFileNameWithoutExtension(requestFilepath)) & suffix &
                        Path.GetExtension(requestFilepath)
    Else
      Tools.KillFileSilentlyEvenOnProcessEnd(CombinePath(Path.GetDirectoryName(requestFilepath),
                                                         Path.GetFileNameWithoutExtension(requestFilepath)) & _OCRSuffix_ &
                                             Path.GetExtension(requestFilepath))
    End If
    Extensions.Trace(Tools.clsDebug, "EnqueueFulltextRequest", $"""{fileType}"" ""{requestFilepath}""")
    Return EnqueueFulltextRequest(requestFilepath, dataSource, request)
  End Function

  ''' <summary>
  ''' Writes the request as XML to the given path after deleting any file there, so a newer request
  ''' for the same name replaces the older one. Returns False when the engine is missing or a dummy,
  ''' when the old file cannot be deleted, or when serialization fails. A running
  ''' ProcessFulltextRequests sees a new .ftq2 file through its Created event.
  ''' </summary>
  Public Shared Function EnqueueFulltextRequest(requestFilepath As String, dataSource As DMSDocumentDataSourceBase,
                                                request As FulltextRequest) As Boolean
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceDB_PrivateFunction, "EnqueueFulltextRequest1",
                     String.Format("ID={0} File={1} AltFile={2}", request.recordid, request.file, request.altfile))
    Try
      If dataSource.FullTextEngine IsNot Nothing AndAlso Not TypeOf dataSource.FullTextEngine Is DummyFullTextEngine Then
        Dim canWrite As Boolean = True
        If File.Exists(requestFilepath) Then
          Try
            File.Delete(requestFilepath)
          Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            canWrite = False
          End Try
        End If
        If canWrite Then
          Try
            Extensions.Trace(Tools.clsDebug, "EnqueueFulltextRequest", String.Format("Writing ""{0}""", requestFilepath))
            XMLFileSerialization.SerializeType(request, requestFilepath)
            Extensions.Trace(Tools.clsDebug, "EnqueueFulltextRequest", "_FulltextRequestsQueue.Enqueue")
            Return True
          Catch ex As Exception
            Tools.ErrorMessage(ex, True)
            Return False
          End Try
        End If
        Extensions.Trace(Tools.clsDebug, "EnqueueFulltextRequest", "Fehler")
      End If
    Finally
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then _
        Tools.clsDebug.Monitor("EnqueueFulltextRequest1", request.recordid.ToString())
    End Try
    Return False
  End Function

  ''' <summary>
  ''' Builds the request from loose values and writes it to an explicit path; unlike the
  ''' activation-aware overload it does not look at the activation state.
  ''' </summary>
  Public Shared Function EnqueueFulltextRequest(requestFilepath As String, dataSource As DMSDocumentDataSourceBase,
                                                poolpath As String,
                                                recordID As Integer, ByVal file As String, altFile As String,
                                                fulltextcontents As String, reason As String) As Boolean
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceDB_PrivateFunction, "EnqueueFulltextRequest1",
                     String.Format("ID={0} File={1} AltFile={2}", recordID, file, altFile))
    Try
      If dataSource.FullTextEngine IsNot Nothing AndAlso Not TypeOf dataSource.FullTextEngine Is DummyFullTextEngine Then
        Dim request As FulltextRequest = New FulltextRequest
        request.file = file
        request.altfile = altFile
        request.recordid = recordID
        request.pool = Main.GetShortPool(dataSource.DatPath, poolpath)
        request.reason = reason
        request.fulltextcontents = fulltextcontents

        Return EnqueueFulltextRequest(requestFilepath, dataSource, request)
      Else
        Return False
      End If
    Finally
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then _
        Tools.clsDebug.Monitor("EnqueueFulltextRequest1", recordID.ToString())
    End Try
  End Function

  ''' <summary>
  ''' Gets text for a document from its archive files, choosing the source by altFile's extension. A
  ''' .txt rendition is copied to a temp file, decrypted and read. A .pdf rendition is used when it
  ''' exists and file is either missing or reported older than it. Anything else, or a failed copy,
  ''' falls back to copying file itself. The temp copy is deleted in Finally, and exceptions are
  ''' logged and rethrown as RADMSException.
  ''' </summary>
  Friend Shared Function QueryFullTextFromFile(datasource As DMSDocumentDataSourceBase, InFile As String,
                                               altFile As String, ByRef Found As QueryFullTextFromFileFound,
                                               allowUsingOCR As Boolean) As String
    If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_UserSR) Then Tools.clsDebug.Monitor("QueryFullText...File(0)")
    Found = QueryFullTextFromFileFound.FileDoesNotExist
    altFile = altFile.RANoNothing
    Dim filenname As String = String.Empty
    Dim cleanup As String = Nothing
    Dim tryARFile As Boolean = False
    Try
      Dim ext As String = RAFileHelper.GetFileExtensionLCase(altFile)
      Select Case ext
        Case ".txt"
          filenname = altFile.ToString()
          ' Since ext came from altFile, a missing .txt rendition sends the lookup to the original
          ' file.
          If String.IsNullOrEmpty(filenname) OrElse Not datasource.FileExists(filenname) Then
            Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "File not exist")
            tryARFile = True
          Else
            Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "FileExists")
            filenname = Tools.GetTempFile(".txt", "Q1")
            filenname = datasource.CopyFileFromArchiv(altFile, filenname)
            If Not String.IsNullOrEmpty(filenname) AndAlso File.Exists(filenname) Then
              cleanup = filenname.ToString
              Found = QueryFullTextFromFileFound.Exists
              datasource.Decrypt(filenname)
              Return Tools.ReadPlainAnsiText(filenname)
            Else
              Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "packed?")
              tryARFile = True
            End If
          End If
        Case ".pdf"
          Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "Versuche die PDF")
          Dim altFileOlder As Boolean = False
          If Not String.IsNullOrEmpty(altFile) AndAlso datasource.FileExists(altFile) Then
            If Not String.IsNullOrEmpty(InFile) AndAlso datasource.FileExists(InFile) Then
              ' The flag becomes True when IsFirstFileOlderThanSecond reports file as older than
              ' altFile, that is, when the PDF rendition is the newer of the two.
              altFileOlder = datasource.IsFirstFileOlderThanSecond(InFile, altFile)
            Else
              altFileOlder = True
            End If
          End If
          If (altFileOlder = True) Then
            Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "PDF kann verwendet werden")
            filenname = Tools.GetTempFile(".pdf", "Q1")
            filenname = datasource.CopyFileFromArchiv(altFile, filenname)
            cleanup = filenname
            If Not String.IsNullOrEmpty(filenname) AndAlso File.Exists(filenname) Then
              Found = QueryFullTextFromFileFound.Exists
              datasource.Decrypt(filenname)
              Return QueryFullTextFromFile(filenname, allowUsingOCR, Found)
            Else
              Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "Nicht da :(")
              tryARFile = True
            End If
          Else
            Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "File not exist")
            tryARFile = True
          End If
        Case Else
          Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "Non Txt")
          tryARFile = True
      End Select
      ' When file is missing as well, filenname keeps its earlier value, String.Empty for most
      ' branches, and the call below then returns String.Empty with FileDoesNotExist.
      If tryARFile Then
        Extensions.Trace(Tools.clsDebug, "QueryFullText...File(0)", "TryARFile")
        If Not String.IsNullOrEmpty(InFile) AndAlso datasource.FileExists(InFile) Then
          filenname = Tools.GetTempFile(RAFileHelper.GetFileExtensionLCase(InFile), "Q2")
          filenname = datasource.CopyFileFromArchiv(InFile, filenname)
          cleanup = filenname.ToString
          datasource.Decrypt(filenname)
        End If
      End If
      Return QueryFullTextFromFile(filenname, allowUsingOCR, Found)
    Catch ex As Exception
      Tools.ErrorMessage(ex, InFile)
      Throw New RADMSException(ex.Message, ex)
    Finally
      Tools.KillFileSilentlyEvenOnProcessEnd(cleanup)
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then Tools.clsDebug.Monitor("QueryFullText...File(0)")
    End Try
  End Function

  ''' <summary>
  ''' Extracts text from a local file: a known-encryption check first, then the default parser, then
  ''' handling by detected file type. Found starts as FileDoesNotExist and ends as Exists when text
  ''' was obtained, ExistsAndRequiresOCR when only OCR could help, or EncryptedFileNotSupported,
  ''' NotSupportedYet or NotReady. The returned text may be empty or Nothing, and unexpected errors
  ''' are logged and rethrown as RADMSException.
  ''' </summary>
  Private Shared Function QueryFullTextFromFile(ByVal filename As String, allowUsingOCR As Boolean,
                                                ByRef Found As QueryFullTextFromFileFound) As String
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceSR_PrivateFunction, "QueryFullText...File(1)",
                     """" & filename & """")
    Try

      Found = QueryFullTextFromFileFound.FileDoesNotExist
      If Not String.IsNullOrEmpty(filename) AndAlso File.Exists(filename) Then

        Try
          If Tools.IsKnownEncryptedDocument(filename) Then
            Found = QueryFullTextFromFileFound.EncryptedFileNotSupported
            Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", Found.ToString & " " & filename)
            Return String.Empty
          End If
          ' Parser text wins whenever it is non-empty after trimming; an empty result or a parser
          ' exception falls through to the type-specific handling below.
          If DefaultParser.IsParseable(filename) Then
            Dim rawText As String = String.Empty
            Try
              rawText = DefaultParser.Extract(filename).Trim()
            Catch ex As Exception
              Tools.ErrorMessage(ex, filename)
            End Try
            If Not String.IsNullOrEmpty(rawText) Then
              Found = QueryFullTextFromFileFound.Exists
              Return rawText
            End If
          End If
        Catch ex As Exception
          ' Only the first such exception in the process is logged, because the flag is shared and
          ' never reset.
          If Not _IFilterExceptionWasLogged Then
            _IFilterExceptionWasLogged = True
            Tools.ErrorMessage(ex, filename)
          End If
        End Try

        Dim detectedType As FileType = RAFileHelper.GetFileType(filename, "")
        Select Case detectedType
          Case FileType.rtf, FileType.rtf_doc, FileType.lxb, FileType.txt, FileType.doc, FileType.msg,
               FileType.ra_eml, FileType.html
            Return QueryFullTextFromTextFile(filename, Found, detectedType)
          Case FileType.mime
            Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", "Mime")
            ' Parts of a MIME message are extracted into a folder beside the file, and each part
            ' is read recursively with the same OCR setting. Their texts are joined with single
            ' spaces and each part file is deleted afterwards. Found becomes Exists if any part
            ' gave text, otherwise it stays FileDoesNotExist from above.
            Dim outpath As String = filename & ".images"
            Dim emlText As New StringBuilder
            Using converter As New galvolin.common.out.FileConversion
              Dim result As List(Of String) = converter.Mime_ExtractHTMLAndAttachments(filename, outpath)
              For Each fil As String In result
                If File.Exists(fil) Then
                  Dim tmpFoundState As QueryFullTextFromFileFound = QueryFullTextFromFileFound.FileDoesNotExist
                  Dim contentxt As String = QueryFullTextFromFile(fil, allowUsingOCR, tmpFoundState)
                  If Not String.IsNullOrEmpty(contentxt) Then
                    If emlText.Length > 0 Then
                      emlText.Append(" " & contentxt)
                    Else
                      emlText.Append(contentxt)
                    End If
                    Found = QueryFullTextFromFileFound.Exists
                  Else
                    Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", "no text in file")
                  End If
                  Tools.KillFileSilentlyEvenOnProcessEnd(fil)
                Else
                  Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", "file not exists: " & fil)
                End If
              Next
            End Using
            If Directory.Exists(outpath) Then Directory.Delete(outpath, True)
            Return emlText.ToString()
          Case FileType.pdf
            Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", "PDF")
            Using Conv As New galvolin.common.out.FileConversion
              Try
                ' Control characters 0 to 31 are removed after trimming. Empty text leads on to
                ' OCR below, while a converter exception returns an empty string with
                ' NotSupportedYet and skips OCR.
                Dim Content As String = Conv.ExtractTextFromPDF(filename).Trim.RAReplace(Main.Chars0To31, "")
                Found = If(String.IsNullOrEmpty(Content), QueryFullTextFromFileFound.NotSupportedYet, QueryFullTextFromFileFound.Exists)
                Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", Found.ToString)
                If Found = QueryFullTextFromFileFound.Exists Then Return Content
              Catch ex As Exception
                Tools.ErrorMessage(ex, filename)
                Found = QueryFullTextFromFileFound.NotSupportedYet
                Return String.Empty
              End Try
            End Using
            ' Reached only when the PDF yielded no text; if OCR is not allowed, Found remains
            ' NotSupportedYet.
            Return TryUsingOCR(filename, allowUsingOCR, Found)
          Case FileType.tif, FileType.tiff, FileType.png, FileType.jpg, FileType.jpeg, FileType.jfif, FileType.gif,
               FileType.bmp, FileType.ico
            Extensions.Trace(Tools.clsDebug, "QueryFullTextFromFile", "Bilddatei gefunden => versuche OCR")
            Return TryUsingOCR(filename, allowUsingOCR, Found)
          Case FileType.ra_msg
            Found = QueryFullTextFromFileFound.NotSupportedYet
            ' Umwandeln msg.txt 
          Case FileType.pgp
            Found = QueryFullTextFromFileFound.NotSupportedYet
            'nicht ignorieren        
          Case Else
            ' .enc files are reported as Exists with empty text, so __SaveFulltext__ passes empty
            ' text to the engine, which only deletes any old entry for the file.
            If String.Equals(Path.GetExtension(filename), ".enc", StringComparison.InvariantCultureIgnoreCase) Then
              'ignorieren
              Extensions.Trace(Tools.clsDebug, "QueryFullTextFromFile", "Verschlüsselte Datei gefunden => ignorieren")
              Found = QueryFullTextFromFileFound.Exists
              'In diesem Fall Rückgabe des Leerstrings und der aktuellen Found
              Return String.Empty
            End If
            Found = QueryFullTextFromFileFound.NotSupportedYet
        End Select
      Else
        Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", "File not exists")
      End If
      Return String.Empty
    Catch ex As Exception
      Tools.ErrorMessage(ex, filename)
      Throw New RADMSException(ex.Message, ex)
    Finally
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then _
        Tools.clsDebug.Monitor("QueryFullText...File(1)")
    End Try
  End Function

  ''' <summary>
  ''' With OCR allowed, found is first set to ExistsAndRequiresOCR. If local OCR is not permitted,
  ''' or no engine is created, that state is returned with Nothing, and the request then becomes an
  ''' op request. A created engine sets Exists and returns its trimmed text, and an engine error
  ''' gives NotReady. With OCR not allowed, found keeps the caller's value.
  ''' </summary>
  Private Shared Function TryUsingOCR(ByVal filename As String, allowUsingOCR As Boolean,
                                      ByRef found As QueryFullTextFromFileFound) As String
    If allowUsingOCR Then
      Extensions.Trace(Tools.clsDebug, "QueryFullText...File(1)", "AllowOCR")
      found = QueryFullTextFromFileFound.ExistsAndRequiresOCR
      If Not MayUseOCRLocal Then
        Extensions.Trace(Tools.clsDebug, "TryUsingOCR", "OCR nicht vorhanden / nicht erlaubt")
        Return Nothing
      End If
      Dim ocrEngine As IOCR = Factories.CreateOCREngine()
      If Not ocrEngine Is Nothing Then
        found = QueryFullTextFromFileFound.Exists
        Try
          Return ocrEngine.QueryTextSync(filename).Trim
        Catch ex As Exception
          Tools.ErrorMessage(ex, True)
          found = QueryFullTextFromFileFound.NotReady
          Return Nothing
        End Try
      End If
    Else
      Extensions.Trace(Tools.clsDebug, "TryUsingOCR...File(1)", "OCR not allowed")
    End If
    Return Nothing
  End Function


  ''' <summary>
  ''' Converts text-like formats to plain text. ra_eml is read directly, rtf goes through the RTF
  ''' converter, msg is converted to a temp text file and read, and other types go through
  ''' ConvertTextTo into a temp text file. Found is Exists when a text file was produced and
  ''' NotReady when a conversion left none. Temp files are deleted in Finally, including after the
  ''' early returns.
  ''' </summary>
  Private Shared Function QueryFullTextFromTextFile(ByVal filename As String, ByRef Found As QueryFullTextFromFileFound,
                                                    textFileType As FileType) As String
    Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceDB_PrivateFunction, "QueryFullText...File(2)", filename)

    Dim result As String = String.Empty
    Dim tmpFileName As String = String.Empty
    Try
      If Not String.IsNullOrEmpty(filename) Then
        Using lxbfile As New MyFile(filename)
          If textFileType = FileType.ra_eml Then
            'ra_eml != lxb
            result = Tools.ReadPlainAnsiText(lxbfile.File)
            Found = QueryFullTextFromFileFound.Exists
          Else
            Try
              Select Case textFileType
                Case FileType.rtf, FileType.rtf_doc
                  result = TextConversion.RTFFileToText(lxbfile.File.RANoNothing)
                  Found = QueryFullTextFromFileFound.Exists
                  Return result
                Case FileType.msg
                  Using Conv As New galvolin.common.out.FileConversion
                    tmpFileName = Conv.ConvertMsgToTxt(lxbfile.File, Tools.GetTempFile(".txt", "$ea"))
                  End Using
                  result = File.ReadAllText(tmpFileName)
                  Found = QueryFullTextFromFileFound.Exists
                  Return result
                Case Else
                  Using Conv As New galvolin.common.out.FileConversion
                    tmpFileName = Tools.GetTempFile(".txt", "$ea")
                    tmpFileName = Conv.ConvertTextTo(lxbfile.File, tmpFileName, StreamType.txt)
                  End Using
              End Select
            Catch ex As Exception
              Extensions.Trace(Tools.clsDebug, XPtraceSysDebug.XPtraceSytem_Error, "QueryFullText...File(2)",
                               String.Format("Datei {0}", lxbfile.File))
              Tools.ErrorMessage(ex, filename)
              'Das Problem mit dem Abschneiden der ZIP Dateien darf so nicht gelöst werden!
            End Try
            If Not (String.IsNullOrEmpty(tmpFileName)) AndAlso File.Exists(tmpFileName) Then
              result = Tools.ReadPlainAnsiText(tmpFileName)
              Found = QueryFullTextFromFileFound.Exists
              Tools.KillFileSilentlyEvenOnProcessEnd(tmpFileName)
            Else
              Found = QueryFullTextFromFileFound.NotReady
            End If
          End If
        End Using

        ' An empty conversion result is returned as String.Empty even though Found may already say
        ' Exists.
        If Not String.IsNullOrEmpty(result) Then Return result
      End If
      Return String.Empty
    Catch ex As Exception
      Tools.ErrorMessage(ex, filename)
      Throw New RADMSException(ex.Message, ex)
    Finally
      If Not String.IsNullOrEmpty(tmpFileName) AndAlso File.Exists(tmpFileName) _
        Then Tools.KillFileSilentlyEvenOnProcessEnd(tmpFileName)
      If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPtraceDB_DebugSR) Then _
        Tools.clsDebug.Monitor("QueryFullText...File(2)", result.RALeft(20))
    End Try
  End Function

  ''' <summary>
  ''' Appends a record id to the paused list under the activation-state lock, unless this process
  ''' already holds it as a multi-instance lock. When the list already holds MaximumRequestCount
  ''' ids, full text is deactivated instead and FulltextNotActiveException is thrown. A duplicate id
  ''' leaves the file untouched and still returns True. False means the lock was not available,
  ''' which makes the caller retry.
  ''' </summary>
  Private Shared Function _EnqueueAsPausedRequest(ds As DMSDocumentDataSourceBase, request As FulltextRequest) As Boolean
    Dim haveLock As Boolean =
          FulltextIndexingService.FullTextActivationStateLock.LockType = LockType.MultiInstaceLock
    Dim pauseLockSuccess As Boolean = False
    If Not haveLock Then pauseLockSuccess = FulltextIndexingService.FullTextActivationStateLock.Lock()
    If haveLock Or pauseLockSuccess Then
      Try
        Dim file As String = _getPausedRequestsFile(ds)
        Dim fileContentLif As Tuple(Of String, Integer) = _GetNewPausedRequestFileContent(ds, file, request)
        If fileContentLif IsNot Nothing Then
          If fileContentLif.Item2 = MaximumRequestCount() Then
            TraceLogger.LogInfo("Fulltext is now deactivated -> Enqueue Id = {0} will be ignored", request.recordid)
            Dim settings As New DMSSettings
            ' And binds tighter than Or, so only the UserSetting bit of the current state is kept
            ' and Reset is added to it.
            settings.FullTextActivationState =
              settings.FullTextActivationState And FullTextActivationState.UserSetting Or
              FullTextActivationState.Reset
            Throw New FulltextNotActiveException("Volltextsuche wurde deaktiviert")
          Else
            TraceLogger.LogInfo("Enqueue Id = {0} in paused list", request.recordid)
            ds.IoFile.WriteAllText(file, fileContentLif.Item1, System.Text.Encoding.Default)
          End If
        End If
        Return True
      Finally
        If pauseLockSuccess Then FulltextIndexingService.FullTextActivationStateLock.Unlock()
      End Try
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Cached product computed by MaximumRequestCount; 0 means not yet computed.
  ''' </summary>
  Private Shared _maximumRequestCount As Integer = 0
  Private Shared MAX_REQ_COUNT_PER_USER As Integer = 500

  ''' <summary>
  ''' Limit for the paused list: the per-user maximum (default 500) times the user count (default
  ''' the number of users read), both overridable in the options file under the data path. Example:
  ''' 500 for each of 4 users gives 2000. The value is computed once and reused while it is
  ''' non-zero.
  ''' </summary>
  Friend Shared Function MaximumRequestCount() As Integer
    If 0 = _maximumRequestCount Then
      Using uList As New RABenutzerListe
        uList.ReadBenutzer()
        _maximumRequestCount = RARuntime.Instance.RAGetProfileInteger("Fulltext", "MaxRequestsPerUser",
                                                                      MAX_REQ_COUNT_PER_USER, CombinePath(RARuntime.Instance.RAPlatz.sDatPath, EWFRuntimeOptionReadOnly)) *
                               RARuntime.Instance.RAGetProfile("Fulltext", "MaxRequestsUserCount",
                                  uList.Count.ToString(), CombinePath(RARuntime.Instance.RAPlatz.sDatPath, EWFRuntimeOptionReadOnly)).RAToInteger(uList.Count)
      End Using
    End If
    Return _maximumRequestCount
  End Function

  ''' <summary>
  ''' Returns the new list text and the number of ids already present, or Nothing if the id is
  ''' already listed. Example: content 5,9 and id 12 give 5,9,12 with count 2; a missing file gives
  ''' 12 with count 0. An empty existing file counts as one entry, because splitting an empty string
  ''' yields one empty element.
  ''' </summary>
  Private Shared Function _GetNewPausedRequestFileContent(ds As DMSDocumentDataSourceBase, file As String,
                                                          request As FulltextRequest) As Tuple(Of String, Integer)
    Dim id As String = request.recordid.ToString()
    If ds.FileExists(file) Then
      Dim content As String = ds.IoFile.ReadAllText(file, System.Text.Encoding.Default).RANoNothing()
      Dim ids As String() = content.Split(CChar(","))
      Dim idCount As Integer = ids.Length
      If ids.Contains(id) Then
        Return Nothing
      Else
        Return New Tuple(Of String, Integer)(content & "," & id, idCount)
      End If
    Else
      Return New Tuple(Of String, Integer)(id, 0)
    End If
  End Function

  ''' <summary>
  ''' Turns paused ids into real request files. The list is claimed by moving it to a name with the
  ''' user number appended, so concurrent callers do not handle it twice. Each record is loaded and
  ''' enqueued directly through _EnqueueAsRequest, bypassing the activation check; an id that throws
  ''' there is only logged. If the loop itself throws, the ids not yet enqueued are merged back into
  ''' the paused list before the claimed file is deleted.
  ''' </summary>
  Public Shared Sub EnqueuePausedRequests(ds As DMSDocumentDataSourceBase)
    If ds.FullTextEngine IsNot Nothing AndAlso Not ds.FullTextEngine.GetType() Is GetType(DummyFullTextEngine) Then
      Dim file As String = _getPausedRequestsFile(ds)
      If ds.IoFile.Exists(file) Then
        Extensions.Trace(Tools.clsDebug(), "EnqueuePausedRequests", "Enqueueing documents for paused fulltext")
        Dim processingFile = file & "." & RARuntime.Instance.RABenutzer.lNummer.ToString()
        Try
          ds.IoFile.Move(file, processingFile)
        Catch ex As Exception
          Tools.ErrorMessage(ex,
                             $"could'nt move file ""{file}"" to ""{processingFile}""")
          Return
        End Try
        Dim recordIdsOfRequests As Integer() = GetRecordIds(ds, processingFile)
        Dim idsEnqueued As New LinkedList(Of Integer)
        Try
          For Each id As Integer In recordIdsOfRequests
            Using dms As New DMSDocument(ds)
              ' The record is loaded while it is locked, and the lock is released before the
              ' request is built.
              dms.Lock(-1)
              dms.Load(id)
              dms.Unlock()

              Dim request As New FulltextRequest()
              request.pool = Main.GetShortPool(ds.DatPath, ds.PoolPath)
              request.recordid = id
              request.file = dms.Dateiname
              request.altfile = dms.DateinameDruck

              Try
                _EnqueueAsRequest(ds, request)
                idsEnqueued.AddLast(id)
              Catch ex As Exception
                Tools.ErrorMessage(ex, $"Could not enqueue fulltext file for record {id}")
              End Try
            End Using
          Next
          ' Everything should be ok now: so delete processing file
          ds.IoFile.Delete(processingFile)
          Extensions.Trace(Tools.clsDebug(), "EnqueuePausedRequests", "Enqueueing documents for paused fulltext success")
          Return
        Catch ex As Exception
          Tools.ErrorMessage(ex)
        End Try
        ' Example: ids 3, 7 and 9 with 3 enqueued before an exception leave 7 and 9 to be written
        ' back; ToArray fixes the result before the processing file is deleted.
        Dim left As IEnumerable(Of Integer) =
              Enumerable.Except(Of Integer)(recordIdsOfRequests, idsEnqueued).ToArray()
        If left.Any() Then
          ReWriteFaultedRecordIdsInPausedList(ds, file, left)
        End If
        ds.IoFile.Delete(processingFile)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Merges the given ids into the paused list, taking the activation-state lock unless this
  ''' process already holds it as a multi-instance lock, and releasing it only if taken here. Union
  ''' removes duplicates: an existing 5,9 merged with 9,12 gives 5,9,12.
  ''' </summary>
  Private Shared Sub ReWriteFaultedRecordIdsInPausedList(ds As DMSDocumentDataSourceBase, pausedRequestsFile As String, recordsLeft As IEnumerable(Of Integer))
    Extensions.Trace(Tools.clsDebug(), XPtraceSysDebug.XPtraceDB_PrivateFunction, "ReWriteFaultedRecordIdsInPausedList")
    Dim hasLock As Boolean
    If FulltextIndexingService.FullTextActivationStateLock.LockType <> LockType.MultiInstaceLock Then
      hasLock = FulltextIndexingService.FullTextActivationStateLock.Lock(-1)
    End If
    If ds.IoFile.Exists(pausedRequestsFile) Then
      ds.IoFile.WriteAllText(pausedRequestsFile,
                             String.Join(",", Enumerable.Union(GetRecordIds(ds, pausedRequestsFile), recordsLeft)), System.Text.Encoding.Default)
    Else
      ds.IoFile.WriteAllText(pausedRequestsFile, String.Join(",", recordsLeft), System.Text.Encoding.Default)
    End If
    If hasLock Then FulltextIndexingService.FullTextActivationStateLock.Unlock()
    Extensions.Trace(Tools.clsDebug(), XPtraceSysDebug.XPtraceDB_DebugSR, "ReWriteFaultedRecordIdsInPausedList")
  End Sub

  ''' <summary>
  ''' Splits the list on commas, dropping empty entries and any id that converts to 0 or less;
  ''' example 7,,0,12 gives 7 and 12.
  ''' </summary>
  Private Shared Function GetRecordIds(ds As DMSDocumentDataSourceBase, file As String) As Integer()
    Dim idsOfRequests As String() = ds.IoFile.ReadAllText(file, System.Text.Encoding.Default).RANoNothing.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
    Return idsOfRequests.Select(Function(item As String) item.RAToInteger(0)).Where(Function(item As Integer) item > 0).ToArray
  End Function

  ''' <summary>
  ''' The paused list sits beside the fulltextQ folder, not inside it, so removing the request
  ''' folder leaves it alone.
  ''' </summary>
  Private Shared Function _getPausedRequestsFile(ds As DMSDocumentDataSourceBase) As String
    Return Path.Combine(ds.DMSArchivPath, ds.DataArchivRelativeSubDir, "fulltextTempIds")
  End Function

  ''' <summary>
  ''' Resets the whole full-text state: clears the DsFtUseres entry in the E-Akte section of
  ''' Global.ini, resets the engine through a default data source and deletes the paused list.
  ''' Errors are logged, not rethrown.
  ''' </summary>
  Friend Shared Sub DeleteAllRecentFulltextData()
    TraceLogger.LogInfo("All fulltext data will bedeleted")
    Extensions.Trace(Tools.clsDebug(), "DeleteAllRecentFulltextData", "All fulltext data will be deleted")
    Try
      RARuntime.Instance.RAPutProfile("E-Akte", "DsFtUseres", Nothing, "Global.ini")
      Using ds = DMSDocumentDataSourceBase.CreateNewDefaultDataSource()
        ds.ResetFulltext()
        Dim pausedRequestsFile As String = _getPausedRequestsFile(ds)
        If ds.IoFile.Exists(pausedRequestsFile) Then
          File.Delete(pausedRequestsFile)
        End If
      End Using
    Catch ex As Exception
      Tools.ErrorMessage(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Special logger to log information about faulted fulltextRequests
  ''' </summary>
  Friend Shared Sub LogFaultedRequests(dataSource As DMSDocumentDataSourceBase,
                                       poolpath As String,
                                       recordID As Integer,
                                       ByVal file As String,
                                       altFile As String, fulltextcontents As String, reason As String)
    _tracer.funcIn("ID={0} File={1} AltFile={2}", recordID, file, altFile)
    Try
      ' The record is described in the same shape as a queued request, with reason carrying the
      ' error message or state name.
      Dim request As FulltextRequest = New FulltextRequest
      request.pool = Main.GetShortPool(dataSource.DatPath, poolpath)
      request.recordid = recordID
      request.file = file
      request.altfile = altFile
      request.fulltextcontents = fulltextcontents
      request.reason = reason
      LogFaultedRequests(dataSource, request)
    Finally
      _tracer.funcOut(recordID.ToString())
    End Try
  End Sub

  ''' <summary>
  ''' Appends one JSON line per request to ftq.failed in the queue folder, with the surrounding
  ''' array brackets trimmed. One Logger per file path is kept in the default MemoryCache without
  ''' absolute expiry, so repeated failures reuse the same rolling appender.
  ''' </summary>
  Friend Shared Sub LogFaultedRequests(dataSource As DMSDocumentDataSourceBase, request As FulltextRequest)
    _tracer.funcIn("ID={0} File={1} AltFile={2}", request.recordid, request.file, request.altfile)
    Try
      Dim loggingString As String
      Using writer As New StringWriter()
        loggingString = writer.ToJson(request).ToString()?.TrimStart("["c).TrimEnd("]"c)
      End Using
      Dim file As String = Path.Combine(GetFulltextQueuePath(dataSource), "ftq.failed")
      Dim cacheKey As String = $"{NameOf(LogFaultedRequests)}:{file}"
      Dim failureLogger As Logger = TryCast(MemoryCache.Default.Get(cacheKey), Logger)
      If failureLogger Is Nothing Then
        failureLogger = New Logger(file, "RollingLogAppenderSimple")
        ' Add does nothing if another thread cached a logger under this key meanwhile; this call
        ' then logs through its own new instance.
        MemoryCache.Default.Add(cacheKey, failureLogger,
                                New CacheItemPolicy With {.AbsoluteExpiration = DateTimeOffset.MaxValue})
      End If
      failureLogger.LogInfo(loggingString)
    Finally
      _tracer.funcOut(request.recordid.ToString())
    End Try
  End Sub
End Class
End Namespace
