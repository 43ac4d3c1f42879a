' Checks archived files on disk against the document database and passes files that have no
' database entry to subscribers, who may have them deleted. Execute takes a file lock and then
' walks three trees in order: the two-character year directories under the archive files
' directory, then the pool, Sachbearbeiterkürzel and year structure under DMSArchivPath, then the
' same structure under DMSSettings.ArchivRootPath. Each month directory's files are grouped by
' their versioning root file, and each root is looked up once. A lost root raises HandleLostFile
' for its versions; when a subscriber sets Handled, all versions and any parent directories left
' empty are removed. Progress is persisted so a later run can resume: the LastDir key in the ini
' file records the last month started, and a history file lists pool and SB directories already
' finished. A shared cancel flag, checked through ShouldStop, ends every loop early.
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data.DataSources

Namespace Data.Maintainance.General
    <JobName("CollectLostFiles")>
    Public Class CollectLostFiles : Implements IMaintainanceJob, IProgress
#Region "Inner Class"
        ''' <summary>
        ''' Adds no members of its own. It gives this job's progress events their own type, while
        ''' ProgressMax, ProgressCurrent, InfoText and Cancel come from the base class.
        ''' </summary>
        Public Class ProgressEventArgs : Inherits galvolin.bu.dms.ProgressEventArgs

        End Class
        ''' <summary>
        ''' Passed to HandleLostFile subscribers, with Cancel starting as False. Setting Handled
        ''' makes the job delete every version in FileGroup. Setting Cancel stops the whole run.
        ''' </summary>
        Public Class HandleLostFileEventArgs : Inherits System.ComponentModel.CancelEventArgs

            Public Sub New()
                MyBase.New(False)
            End Sub

            Public Property LostFilePath As String
            Public Property OriginalRelativePath As String
            Public Property Handled As Boolean
            Public Property ProgressMin As Integer
            Public Property ProgressMax As Integer
            Public Property ProgressCurrent As Integer
            ''' <summary>
            ''' Holds the versioning group whose Key is the root file. Its members are ordered and
            ''' deleted in FileNotFoundProcWithVersioning.
            ''' </summary>
            Friend Property FileGroup As IGrouping(Of String, String)

        End Class
#End Region
#Region "Stuff to debug and log..."
        Private Const REASON As String = "Dienst ist bereits durch einen anderen Prozess gesperrt"
        ''' <summary>
        ''' Reported through WhyCannotExecute. It is cleared and set by CanExecute and set by Invoke
        ''' when the file lock cannot be taken.
        ''' </summary>
        Dim _reason As String
        Private Const _Logfile As String = "CollectLostFiles.log"
        Private Const _LockFile As String = "CollectLostFiles.lck"
        Private _logger As log4net.ILog ', Logger für Datei und Console Ausgabe
        Protected _tracer As clsTraceNet  ' RA7Trace (Console Ausgabe)
#End Region
#Region "Arbeitsverzeichnisse"
        Private _TempPath As String ' temp Verarbeitungsverzeichnis für archivierung alter Verionsstände
#End Region

#Region "New and Main Entry Point"
        ''' <summary>
        ''' Shared stop flag. It is set through the Cancel property, by progress or lost-file
        ''' subscribers that set Cancel, and by CollectFiles(array) when it stops. Every directory
        ''' and file loop reads it.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)
        ''' <summary>
        ''' Count of work items started through StartThread and not yet finished through EndThread.
        ''' CollectFiles waits on _signal while it is above zero.
        ''' </summary>
        Private _BusyJobsCounter As Int64
        Private _BusyJobsCounterSyncLock As New Object

        ''' <summary>
        ''' Created anew for each CollectFiles run. EndThread sets it when the busy counter drops to
        ''' zero.
        ''' </summary>
        Private _signal As Threading.ManualResetEvent
        ''' <summary>
        ''' Lock mit FileLock und DB Lock
        ''' </summary>
        ''' <remarks></remarks>
        Private _lock As galvolin.common.out.Locks.FileLock

        Public Sub New(ByVal ds As DMSDocumentDataSourceBase)
            _dataSource = ds
            ' The per-process directory name is the temp path plus _NAME plus the process id, so
            ' parallel processes do not share it. It is registered to be removed when the process
            ' ends.
            _TempPath = StringExtensions.CombinePath(System.IO.Path.GetTempPath(), _NAME & System.Diagnostics.Process.GetCurrentProcess.Id.ToString)
            galvolin.common.out.General.FileSystem.KillDirectoryOnProcessEnd(_TempPath)
            ' Lets a long wait for the data source's system lock be abandoned when an external
            ' stop is requested.
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf WaitingForLock
        End Sub
        Private Sub WaitingForLock(sender As Object, e As System.ComponentModel.CancelEventArgs)
            e.Cancel = ExternCalls.ShouldStopCurrentOperation(1)
        End Sub

        ''' <summary>
        ''' Builds LockFilePath\sperren\CollectLostFiles.lck and creates the sperren directory
        ''' first. CanExecute and Invoke both use this same path.
        ''' </summary>
        Private Function GetLockFile() As String
            Dim sPath As String = StringExtensions.CombinePath(RARuntime.Instance.RAPlatz.LockFilePath, "sperren")
            RARuntime.Instance.RACreatePath(sPath)
            sPath = StringExtensions.CombinePath(sPath, _LockFile)
            Return sPath
        End Function

        ''' <summary>
        ''' Each progress report is raised twice: once as the typed Progress event and once through
        ''' the IProgress interface event.
        ''' </summary>
        Private Sub OnProgress(e As CollectLostFiles.ProgressEventArgs)
            RaiseEvent Progress(Me, e)
            RaiseEvent IProgress_Progress(Me, e)
        End Sub
        ''' <summary>
        ''' The tracer is created before the logger so that a failure to create the log file can
        ''' still be traced. In that case _logger stays Nothing and the Log methods write to the
        ''' tracer only.
        ''' </summary>
        Private Function Invoke() As Boolean
            Dim sLogPath As String = StringExtensions.CombinePath(Tools.LogfilePath, _Logfile)
            _tracer = New clsTraceNet(_NAME)
            Try
                _logger = Logger.CreateLogger(sLogPath)
            Catch ex As System.Exception
                _tracer.logErr(ex)
            End Try
            Using oLock As New galvolin.common.out.Locks.FileLock(GetLockFile)
                ' If another process holds the file lock, the job returns False without doing any
                ' work, and WhyCannotExecute then reports REASON.
                If oLock.Lock Then
                    Try
                        Return CollectFiles()
                    Catch ex As System.Exception
                        LogError(ex)
                    Finally
                        ' The lock is released on success and on failure alike. An exception from
                        ' CollectFiles is logged and leads to the final Return False.
                        oLock.Unlock()
                    End Try
                Else
                    _reason = REASON
                    Return False
                End If
            End Using
            Return False
        End Function

        ''' <summary>
        ''' Lists the two-character directories directly under the archive files directory; these
        ''' are the old-structure year folders. Any entry whose whole lowercased path contains "\rg"
        ''' is dropped. The test applies to the full path, not only the last segment.
        ''' </summary>
        Protected Overridable Function collectArchiveTopDirectories() As String()

            Dim arrDirs As String() = IO.Directory.GetDirectories(_dataSource.DMSArchivPath.CombinePath(_dataSource.ArchivFilesRelativeSubDir), "??", System.IO.SearchOption.TopDirectoryOnly)
            Dim lst As New List(Of String)
            For Each sDir In arrDirs
                If sDir.ToLower().IndexOf("\rg") < 0 Then
                    lst.Add(sDir)
                End If
            Next
            arrDirs = lst.ToArray
            Return arrDirs
        End Function
        Private ReadOnly Property collectLostFilesConfigFile As String
            Get
                ' A VB Static local in an instance property is kept per instance. The path is
                ' therefore built once and reused.
                Static sCollectLostFilesConfigIni As String = Nothing
                If sCollectLostFilesConfigIni Is Nothing Then
                    ' The ini file next to the data archive holds the ResetCollectFiles and
                    ' LastDir keys that control resuming.
                    sCollectLostFilesConfigIni = _dataSource.DMSArchivPath.CombinePath(_dataSource.DataArchivRelativeSubDir).CombinePath("CollectLostFiles.ini")
                End If
                Return sCollectLostFilesConfigIni
            End Get
        End Property
        Private ReadOnly Property collectLostFileHistoryFile As String
            Get
                ' Same per-instance caching as collectLostFilesConfigFile. The flag file lists
                ' finished directories, one per line, in UTF-8.
                Static sCollectLostFilesHistoryFlg As String = Nothing
                If sCollectLostFilesHistoryFlg Is Nothing Then
                    sCollectLostFilesHistoryFlg = _dataSource.DMSArchivPath.CombinePath(_dataSource.DataArchivRelativeSubDir).CombinePath("CollectLostFilesHistory.flg")
                End If
                Return sCollectLostFilesHistoryFlg
            End Get
        End Property
        ''' <summary>
        ''' Lowercased pool and SB directories already finished, loaded lazily on the first
        ''' isDirAllreadyDone call.
        ''' </summary>
        Private __hashDirDone As HashSet(Of String) = Nothing
        ''' <summary>
        ''' On first use the history is set up once. If ResetCollectFiles is False, the history file
        ''' is loaded. Otherwise (it defaults to True, so on a first run) the history file is
        ''' deleted. The key is then written as False so the next run resumes. Setting it to True in
        ''' the ini forces a fresh pass. Lookups are case-sensitive, so callers pass lowercased
        ''' paths. Any exception returns False.
        ''' </summary>
        Private Function isDirAllreadyDone(sDir As String) As Boolean
            Try
                Dim bRet As Boolean = False
                If __hashDirDone Is Nothing Then
                    __hashDirDone = New HashSet(Of String)
                    If RARuntime.Instance.RAGetProfileBoolean("FileSystem", "ResetCollectFiles", True, collectLostFilesConfigFile) = False Then
                        If (IO.File.Exists(collectLostFileHistoryFile)) Then
                            ' Quelldatei einlesen
                            Dim sContent As String() = IO.File.ReadAllLines(collectLostFileHistoryFile, System.Text.Encoding.UTF8)
                            For Each s In sContent
                                __hashDirDone.Add(s.ToLower)
                            Next
                        End If
                    Else
                        galvolin.common.out.General.FileSystem.KillFile(collectLostFileHistoryFile, False)
                    End If
                    RARuntime.Instance.RAPutProfileBoolean("FileSystem", "ResetCollectFiles", False, collectLostFilesConfigFile)
                End If
                bRet = __hashDirDone.Contains(sDir)
                Return bRet
            Catch ex As System.Exception

            End Try
        End Function
        Private Sub dirDone(sDir As String)
            ' A single-element array is reused so AppendAllLines writes exactly one line per call.
            Static arrDirsDone As String() = New String(0) {}
            Try
                arrDirsDone(0) = sDir
                ' Appends the lowercased path. isDirAllreadyDone reads it back on the next run,
                ' after a restart. A failure to write is only traced, and that directory is then
                ' checked again on the next run.
                IO.File.AppendAllLines(collectLostFileHistoryFile, arrDirsDone, System.Text.Encoding.UTF8)
            Catch ex As Exception
                Trace(clsDebug, "dirDone", ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Returns an empty list when the root is missing. Any exception returns the pools
        ''' collected so far.
        ''' </summary>
        Protected Overridable Function collectPoolDirsOn(ByVal sRootPath As String) As List(Of String)
            ' alle unterhalb von sRootPath liegende Verzeichnisse aufzählen die zum Datenpool gehören
            Dim lstResult As New List(Of String)
            Try
                If Not IO.Directory.Exists(sRootPath) Then
                    Return lstResult
                End If
                sRootPath = sRootPath.ToLower
                Dim sDatpath As String
                sDatpath = RARuntime.Instance.RAPlatz.sDatPath.ToLower()

                Dim pools As New DatenPoolCollection
                Dim pool As DatenPoolInfo
                Dim sKurz As String
                For Each pool In pools
                    If _Cancel.Value = True Then Exit For
                    ' Derives the pool's short name by removing sDatPath from the pool path and
                    ' trimming backslashes and spaces. For example, sDatPath "c:\dat" and pool
                    ' "C:\Dat\P1" give "p1", which leads to root\p1\<sDMSRelativeSubDir2022>.
                    ' Replace removes every occurrence, not only a leading one.
                    sKurz = pool.sPath.ToLower().Replace(sDatpath, "").Trim(New Char() {"\"c, " "c})
                    Dim sPath As String = IO.Path.Combine(sRootPath, sKurz, Main.Settings.sDMSRelativeSubDir2022).ToLower
                    If IO.Directory.Exists(sPath) Then
                        ' The lowercased path is what isDirAllreadyDone compares against and what
                        ' dirDone later records.
                        If Not isDirAllreadyDone(sPath) Then
                            lstResult.Add(sPath)
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            Return lstResult
        End Function
        Protected Overridable Function collectSBDirsOn(ByVal sRootPath As String) As List(Of String)
            ' alle Sachbearbeiterkürzel Verzeichnisse oberhalb von sRootPath aufzählen
            Dim lstResult As New List(Of String)
            Try
                ' Takes only two-character directories directly under the pool path. A failing
                ' GetDirectories call, for example on a missing directory, yields an empty or
                ' partial list.
                Dim arr() As String = IO.Directory.GetDirectories(sRootPath, "??", IO.SearchOption.TopDirectoryOnly)
                For Each sDir As String In arr
                    If _Cancel.Value = True Then Exit For
                    sDir = sDir.ToLower()
                    If Not isDirAllreadyDone(sDir) Then
                        lstResult.Add(sDir)
                    End If
                Next
            Catch ex As Exception

            End Try
            ' die DocStructurierung Pfad unterhalb des Poolpfades nach oben hin abarbeiten
            Return lstResult
        End Function
        Protected Overridable Function CollectFiles() As Boolean

            Try

                LogInfo("CollectFiles: start ...")
                _signal = New System.Threading.ManualResetEvent(False)
                ' The pattern is compiled once per run and used by IsArchiveFile. It must
                ' therefore be set before Execute.
                If Not String.IsNullOrEmpty(FileRegexPatternWithoutExtension) Then
                    _regex = New System.Text.RegularExpressions.Regex(FileRegexPatternWithoutExtension)
                End If

                ' The caller's mode flags are saved so they can be restored after the three
                ' passes. The database lookups in HandleFile run with IncludeDeletedDocs,
                ' IgnorePool and IncludePreviewFile.
                Dim oModeflags As DMSDocumentDataSourceBase.ModeFlagsEnum = _dataSource.Modeflags
                _dataSource.Modeflags = DMSDocumentDataSourceBase.ModeFlagsEnum.IncludeDeletedDocs Or DMSDocumentDataSourceBase.ModeFlagsEnum.IgnorePool Or DMSDocumentDataSourceBase.ModeFlagsEnum.IncludePreviewFile
                Dim arrYearDir As String() = Nothing
                arrYearDir = collectArchiveTopDirectories()
                Trace(clsDebug, "CollectFiles", "alte/bisherige Filestruktur " & _dataSource.DMSArchivPath.CombinePath(_dataSource.ArchivFilesRelativeSubDir))

                'Vorgang durchführen alte Struktur
                CollectFiles(arrYearDir)

                ' Each later pass starts only if no earlier pass was cancelled.
                If _Cancel.Value = False Then
                    'neue Struktur Pool-Sachbearbeiterkürzel-Verzeichnis
                    collectFilesOn(_dataSource.DMSArchivPath)
                End If

                If _Cancel.Value = False Then
                    'neue Struktur Pool-Sachbearbeiterkürzel-Verzeichnis für **Hauptaktenstruktur**
                    collectFilesOn(DMSSettings.ArchivRootPath)
                End If

                _dataSource.Modeflags = oModeflags

                'auf den Abschluss aller Threads warten
                If (Threading.Interlocked.Read(_BusyJobsCounter) > 0) Then _signal.WaitOne(1000)
            Catch ex As System.Exception

            Finally
                LogInfo("CollectFiles: beendet.")
            End Try
            Return True
        End Function

        ''' <summary>
        ''' A finished SB directory is recorded in the history as soon as its year directories
        ''' complete without a stop. The pool is recorded only after all its SB directories, and
        ''' only if no cancel was raised. A restarted run therefore skips finished parts. A
        ''' GetDirectories failure here propagates to CollectFiles.
        ''' </summary>
        Private Sub collectFilesOn(sRootPath As String)
            Dim allPoolPathes = collectPoolDirsOn(sRootPath)
            For Each sPoolPath In allPoolPathes
                If _Cancel.Value = False Then
                    Trace(clsDebug, "CollectFiles", "Neue Filestruktur Pool: " & sPoolPath)
                    Dim allSBPathes = collectSBDirsOn(sPoolPath)
                    For Each sSBPath In allSBPathes
                        If _Cancel.Value = False Then
                            Trace(clsDebug, "CollectFiles", "Neue Filestruktur SB: " & sSBPath)
                            Dim allJahrgangPaths() As String = IO.Directory.GetDirectories(sSBPath, "??", IO.SearchOption.TopDirectoryOnly)
                            If CollectFiles(allJahrgangPaths) Then
                                dirDone(sSBPath)
                            End If
                        End If
                    Next
                    If _Cancel.Value = False Then
                        dirDone(sPoolPath)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Runs startmethod on the thread pool while fewer than _maxParallelThreads items are busy.
        ''' Otherwise it undoes its increment, counts the item again and runs it synchronously on
        ''' the calling thread. For example, with 4 processors the limit is 8, and a ninth
        ''' concurrent call runs inline. Apart from that immediate undo, only EndThread decrements
        ''' the counter.
        ''' </summary>
        Private Sub StartThread(ByVal startmethod As Threading.WaitCallback, ByVal state As Object)
            Dim actBusyJobsCounter As Int64
            SyncLock _BusyJobsCounterSyncLock
                actBusyJobsCounter = Threading.Interlocked.Increment(_BusyJobsCounter)
                If actBusyJobsCounter <= _maxParallelThreads Then
                    Threading.ThreadPool.QueueUserWorkItem(startmethod, state)
                Else
                    Threading.Interlocked.Decrement(_BusyJobsCounter)
                End If
            End SyncLock
            If actBusyJobsCounter > _maxParallelThreads Then
                ShouldStop()
                SyncLock _BusyJobsCounterSyncLock
                    actBusyJobsCounter = Threading.Interlocked.Increment(_BusyJobsCounter)
                End SyncLock
                startmethod(state)
            End If
        End Sub
        Private Sub EndThread()
            Dim mustSignal As Boolean = False
            SyncLock _BusyJobsCounterSyncLock
                ' Only the transition to zero signals. A waiter in CollectFiles wakes when the
                ' last busy item finishes.
                If Threading.Interlocked.Decrement(_BusyJobsCounter).Equals(0) Then mustSignal = True
            End SyncLock
            If mustSignal = True Then _signal.[Set]()
        End Sub
        Protected Function ShouldStop() As Boolean
            ' Uses Or, not OrElse, so the external stop check is always evaluated, even when
            ' _Cancel is already set.
            Return _Cancel.Value Or ExternCalls.ShouldStopCurrentOperation(50)
        End Function
#End Region
#Region "DMSDocumant Analyse"
        Private _regex As System.Text.RegularExpressions.Regex
        ''' <summary>
        ''' Excludes files named exactly "lfdnr" and files whose name is two digits plus ".zip". For
        ''' example, "07.ZIP" is lowered to "07.zip" and matches "##.zip", so it returns False. With
        ''' a regex set, the name without extension must contain a match, since the pattern is not
        ''' anchored here. With no regex, every remaining file counts.
        ''' </summary>
        Private Function IsArchiveFile(file As String) As Boolean
            Dim filename As String = System.IO.Path.GetFileName(file)
            If filename.Equals("lfdnr", StringComparison.CurrentCultureIgnoreCase) Then Return False
            If filename.ToLower Like "##.zip" Then Return False
            If _regex IsNot Nothing Then
                Return _regex.Match(System.IO.Path.GetFileNameWithoutExtension(file)).Success
            Else
                Return True
            End If
        End Function

#End Region

#Region "Public API"
        Dim _dataSource As DMSDocumentDataSourceBase
        Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property
        ''' <summary>
        ''' gibt an ob die Verarbeitung nach punctum ( Dateientscheiden) unterbrochen werden soll
        ''' </summary>
        Public Property Cancel() As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(ByVal value As Boolean)
                ' Setting True makes each directory and file loop exit at its next ShouldStop
                ' check.
                _Cancel.Value = value
            End Set
        End Property
        Public Sub LogInfo(ByVal message As String)
            If _logger IsNot Nothing Then
                _logger.Info(message)
            End If
            ' _tracer is created in Invoke, so these logging methods rely on Invoke having run
            ' first.
            _tracer.logInfo(message)
        End Sub
        Protected Sub LogError(ByVal message As String)
            If _logger IsNot Nothing Then
                _logger.[Error](message)
            End If
            _tracer.logErr(message)
        End Sub
        Protected Sub LogError(ByVal ex As System.Exception)
            If _logger IsNot Nothing Then
                _logger.[Error](ex)
            End If
            _tracer.logErr(ex)
        End Sub
        Friend Const _NAME As String = "CollectLostFiles"
#End Region

#Region "Private"
        ''' <summary>
        ''' Text after the first "A" in RADat(688), read in CollectFiles(array). Month directories
        ''' ending with this text get per-file detail logging.
        ''' </summary>
        Private _detailTraceForPath As String
        Private _enableDetailTrace As Boolean = False
        ''' <summary>
        ''' VB string literals do not interpret \t, so the placeholders are replaced with real tab
        ''' characters once.
        ''' </summary>
        Private Shared _detailLogInfoPattern As String = "Prüfe Datei {0}\tRelative={1}\tInDB={2}".Replace("\t", vbTab)
        Protected Sub OnFileProgress(args As CollectLostFiles.ProgressEventArgs)
            RaiseEvent FilePorgress(Me, args)
        End Sub
        Protected Sub OnErrorInfo(args As ErrorEventArgs)
            RaiseEvent ErrorInfo(Me, args)
        End Sub

#End Region
#Region "Main Work"
        ''' <summary>
        ''' Returns True when the run should stop. This is the override point for handling one month
        ''' directory.
        ''' </summary>
        Protected Overridable Function HandleMonthDirectory(subdir As String, progressArgs As CollectLostFiles.ProgressEventArgs, percentSubdirProgress As Integer) As Boolean
            Return HandleMonthDirectoryConsideringVersioning(subdir, progressArgs, percentSubdirProgress)
        End Function
        Private Function HandleMonthDirectoryConsideringVersioning(subdir As String, progressArgs As CollectLostFiles.ProgressEventArgs, percentSubdirProgress As Integer) As Boolean
            _enableDetailTrace = False
            If Not String.IsNullOrEmpty(Me._detailTraceForPath) Then
                _enableDetailTrace = subdir.EndsWith(Me._detailTraceForPath)
            End If
            ' Every file below subdir that matches FilePattern, at any depth, is grouped under its
            ' versioning root file, so each set of versions is checked only once. The GroupBy
            ' query is deferred, so Count and the For Each each enumerate it and call
            ' GetVersioningRootFile again.
            Dim fileGroups As IEnumerable(Of IGrouping(Of String, String)) = IO.Directory.GetFiles(subdir, Me.FilePattern, System.IO.SearchOption.AllDirectories).GroupBy(Of String)(Function([file] As String) _dataSource.GetVersioningRootFile([file]))
            Dim actProgressCurrent As Integer = 0
            Dim eventArgs As New CollectLostFiles.ProgressEventArgs
            eventArgs.ProgressMax = fileGroups.Count
            Dim lastDirectory As String = String.Empty
            For Each fileGroup In fileGroups
                ' Groups arrive in the order of their first file, so the directory-level progress
                ' fires whenever the root's directory changes. It reuses the caller's percentage
                ' for the month.
                If lastDirectory <> System.IO.Path.GetDirectoryName(fileGroup.Key) Then
                    lastDirectory = System.IO.Path.GetDirectoryName(fileGroup.Key)
                    progressArgs.InfoText = String.Format("Datenbanküberprüfung {0} {1}%", lastDirectory & "\", percentSubdirProgress)
                    Call OnProgress(progressArgs)
                End If
                actProgressCurrent += 1
                eventArgs.ProgressCurrent = actProgressCurrent
                eventArgs.InfoText = String.Format("Überprüfung Datei {0}", _dataSource.GetFilePath(fileGroup.Key, "", False, ""))
                OnFileProgress(eventArgs)
                ' A FilePorgress subscriber that sets Cancel stops the whole job. The current file
                ' is then not checked.
                If eventArgs.Cancel = True Then
                    Me.Cancel = True
                Else
                    HandleFile(fileGroup, eventArgs.ProgressMax, actProgressCurrent)
                End If
                If Me.ShouldStop = True Then
                    Return True
                End If
            Next
            Return False
        End Function
        Private Sub HandleFile([file] As IGrouping(Of String, String), maxValue As Integer, current As Integer)
            Dim relativePath As String = Nothing
            Dim found As Boolean = False
            Try
                ' The database is queried by the root file's relative path; the other versions in
                ' the group are never looked up.
                relativePath = _dataSource.GetFilePath([file].Key, "", False, "")
                Dim isArchiveFile As Boolean = Me.IsArchiveFile([file].Key)
                ' Attribute files are excluded even when IsArchiveFile accepts them.
                If isArchiveFile Then isArchiveFile = Not IsAttributeFile([file].Key)
                'Ist diese Datei in der Datenbank ?
                If (isArchiveFile) Then
                    Using oList As New DMSDocumentList(_dataSource)
                        ' Locking on the data source serialises database queries across threads. A
                        ' stop requested here returns before querying, but the Finally detail
                        ' logging still runs.
                        SyncLock _dataSource
                            If ShouldStop() Then Return
                            ' nur echte abgelegte dokumente aufzählen
                            found = Not oList.QueryDocuments(relativePath).Equals(0)
                        End SyncLock
                        ' A non-zero QueryDocuments result means the root is known. Otherwise the
                        ' lost file is handled synchronously on this thread. An exception in this
                        ' method is not caught here and ends the enclosing CollectFiles(array)
                        ' call.
                        If Not found Then
                            Dim oArg As New CollectLostFiles.HandleLostFileEventArgs
                            oArg.LostFilePath = [file].Key
                            oArg.OriginalRelativePath = _dataSource.GetFilePath([file].Key, "", False, "")
                            oArg.ProgressMax = maxValue
                            oArg.ProgressCurrent = current
                            oArg.FileGroup = [file]
                            FileNotFoundProcWithVersioning(oArg)
                        End If
                    End Using
                End If
            Finally
                If _enableDetailTrace Then
                    If Not String.IsNullOrEmpty(relativePath) Then
                        ' found is still False in this log line when the file was not an archive
                        ' file or the query was skipped.
                        LogInfo(String.Format(_detailLogInfoPattern, [file].Key, relativePath, found))
                    Else
                        LogInfo(String.Format(_detailLogInfoPattern, [file].Key, "<Undefiniert>", found))
                    End If
                End If
            End Try
        End Sub
        Private Function IsAttributeFile(ByVal [file] As String) As Boolean
            Return DMSDocument.getAttributeFileType([file]) <> DMSDocument.TAttributeFileType.Unknown
        End Function
        Private Sub FileNotFoundProcWithVersioning(state As Object)
            Dim tempFile As String = Nothing
            Dim displayName As String = String.Empty
            Try
                Dim args As CollectLostFiles.HandleLostFileEventArgs = TryCast(state, CollectLostFiles.HandleLostFileEventArgs)
                displayName = args.LostFilePath

                ' event ist nur für die Gruppe von Interesse, um aufräum Operationen auszuführen
                Dim fileVersions As IEnumerable(Of String) = DMSDocumentDataSourceBase.GetDescOrderedFileVersionsFromAR(args.FileGroup)
                ' Versions are visited newest first, and only those still on disk are offered. The
                ' same args object is reused, so Handled or Cancel set by one subscriber call
                ' stays set for the next version. For example, with v3, v2 and v1 on disk, if v3
                ' is not handled, v2 is raised next with LostFilePath set to v2.
                For Each file As String In fileVersions
                    If Not String.IsNullOrEmpty(file) AndAlso IO.File.Exists(file) Then
                        Trace(clsDebug, "FileNotFoundProc", file)
                        LogInfo(String.Format("Datei ""{0}"" wurde in der Datenbank nicht gefunden.", displayName))
                        Trace(clsDebug, "FileNotFoundProc", " Raising event:" & file)
                        args.LostFilePath = file
                        RaiseEvent HandleLostFile(Me, args)
                        If args.Cancel = True Then
                            _Cancel.Value = True
                        ElseIf args.Handled Then
                            ' Once handled, every version in the group is deleted, even those not
                            ' yet offered to subscribers. With a debugger attached, deletion is
                            ' only logged.
                            For Each f In fileVersions
                                If Debugger.IsAttached = False Then
                                    _dataSource.DeleteFile(f)
                                End If
                                LogInfo(String.Format("Datei ""{0}"" wurde gelöscht", f))
                            Next
                            ' go for delete if possible
                            Dim dir As String = IO.Path.GetDirectoryName(displayName)
                            ' Climbs from the lost file's directory towards the root, deleting
                            ' each directory. Directory.Delete is not recursive and throws on the
                            ' first non-empty or undeletable directory. The Catch then leaves the
                            ' outer version loop, so no further versions are raised.
                            Do
                                Try
                                    If Debugger.IsAttached = False Then
                                        IO.Directory.Delete(dir)
                                    End If
                                    LogInfo(String.Format("Verzeichnis ""{0}"" wurde gelöscht", dir))
                                    dir = IO.Path.GetDirectoryName(dir)
                                Catch
                                    Exit For
                                End Try
                            Loop
                        End If
                    End If
                Next
            Catch ex As System.Exception
                LogInfo(String.Format("Datei ""{0}"" hat einen Fehler verursacht!", displayName))
                LogError(ex)
            Finally
                'Temp-Datei nach einem Tausch auch Löschen 
                '(verringert hoffentlich die Wahrscheinlichkeit, das die Datei bei einem
                'evtl. Stromausfall in der Temp verbleibt und auch mit dem nächsten
                'Durchlauf immer noch dort liegen bleibt...)
                If Not String.IsNullOrEmpty(tempFile) Then
                    KillFileSilentlyEvenOnProcessEnd(tempFile)
                End If
            End Try
        End Sub

        '###############################################################################
        '                        Helper
        '###############################################################################
#Region "Helper"
        ''' <summary>
        ''' A year directory is one whose last path segment is two digits; "??" listings can also
        ''' return names such as "ab", which are skipped here.
        ''' </summary>
        Private Function ShouldHandleYearDirectory(dir As String) As Boolean
            Return System.IO.Path.GetFileName(dir) Like "##"
        End Function
        ''' <summary>
        ''' Returns Not _Cancel: True when the directories completed or the database could not be
        ''' reached. collectFilesOn then marks the SB directory done.
        ''' </summary>
        Private Function CollectFiles(arrJahrgangDirs() As String) As Boolean
            Try
                Dim bStopped As Boolean = False
                'Jahrgangsverzeichnisse sortieren, beginnen beim aktuellsten
                Array.Sort(arrJahrgangDirs)
                Array.Reverse(arrJahrgangDirs)

                Dim oProgressEventArgs As New CollectLostFiles.ProgressEventArgs()

                '####################################################################################################
                'Start
                '####################################################################################################
                'alle Verzeichnisse durchlaufen 
                oProgressEventArgs.ProgressMax = arrJahrgangDirs.Length
                ' With a debugger attached, nothing is checked and True is returned.
                If System.Diagnostics.Debugger.IsAttached Then Return True 'do not run for now. takes too much time on test server.
                ' LastDir is stored in the relative form written after each month and is converted
                ' back with the True flag. Its parent is the year directory to resume in.
                Dim sLastDir As String = _dataSource.GetFilePath(RARuntime.Instance.RAGetProfile("FileSystem", "LastDir", "", collectLostFilesConfigFile), "", True, "")
                Dim lastDirectory As String = Nothing
                If Not String.IsNullOrEmpty(sLastDir) Then lastDirectory = System.IO.Path.GetDirectoryName(sLastDir)
                Dim bLastDirReached As Boolean = False
                ' trace for path. this path will be examined in detail over logs. 
                Dim iPos As Integer = RARuntime.Instance.RADat(688).IndexOf("A")
                If iPos >= 0 Then
                    _detailTraceForPath = RARuntime.Instance.RADat(688).Substring(iPos + 1)
                End If

                If _dataSource.CanConnect() Then
                    Try

                        For Each sDir As String In arrJahrgangDirs
                            oProgressEventArgs.ProgressCurrent += 1
                            oProgressEventArgs.InfoText = String.Empty
                            OnProgress(oProgressEventArgs)
                            If oProgressEventArgs.Cancel Then
                                _Cancel.Value = True
                            Else
                                ' Until the resume point is reached, every year other than the
                                ' stored one is skipped. For example, with LastDir ending in
                                ' \23\05 and years 24, 23 and 22, year 24 is skipped and year 23
                                ' is entered.
                                If Not bLastDirReached AndAlso Not String.IsNullOrEmpty(lastDirectory) AndAlso Not (sDir.Equals(lastDirectory, StringComparison.CurrentCultureIgnoreCase) = True) Then
                                    Trace(clsDebug, "CollectFiles", "Überspringe " & sDir)
                                ElseIf ShouldHandleYearDirectory(sDir) Then
                                    ' is a year
                                    Dim arrMonatDirs() As String = System.IO.Directory.GetDirectories(sDir, "??", System.IO.SearchOption.TopDirectoryOnly)
                                    Array.Sort(arrMonatDirs)
                                    Array.Reverse(arrMonatDirs)
                                    Dim actPercent As Integer = 0
                                    For Each sMonatDir As String In arrMonatDirs
                                        actPercent += 1
                                        ' Gives the month's position as a rounded percentage of
                                        ' the year. For example, the 3rd of 12 months gives
                                        ' CInt(3/12*100) = 25.
                                        oProgressEventArgs.InfoText = String.Format("Datenbanküberprüfung {0} {1}%", sMonatDir & "\", CInt(actPercent / arrMonatDirs.Length * 100.0))
                                        OnProgress(oProgressEventArgs)
                                        If oProgressEventArgs.Cancel Then
                                            _Cancel.Value = True
                                        Else
                                            ' Months before the stored one are skipped. The stored
                                            ' month itself is handled again, because
                                            ' bLastDirReached is set before processing. If the
                                            ' stored month no longer exists, every directory in
                                            ' this call is skipped, and LastDir is then cleared.
                                            If Not bLastDirReached AndAlso Not String.IsNullOrEmpty(lastDirectory) AndAlso Not (sMonatDir.Equals(sLastDir, StringComparison.CurrentCultureIgnoreCase) = True) Then
                                                Trace(clsDebug, "CollectFiles", "Überspringe " & sMonatDir)
                                            Else
                                                bLastDirReached = True
                                                If IO.Path.GetFileName(sMonatDir) Like "##" Then
                                                    ' bStopped takes each month's result, replacing the
                                                    ' previous one. The ShouldStop check below decides
                                                    ' whether the loop ends.
                                                    bStopped = HandleMonthDirectory(sMonatDir, oProgressEventArgs, CInt(actPercent / arrMonatDirs.Length * 100.0))

                                                    ' Recorded after the month, so a run stopped during
                                                    ' this month resumes at the month after it in
                                                    ' descending order.
                                                    RARuntime.Instance.RAPutProfile("FileSystem", "LastDir", _dataSource.GetFilePath(sMonatDir, "", False, ""), collectLostFilesConfigFile)
                                                End If
                                            End If
                                        End If
                                        If Me.ShouldStop Then
                                            bStopped = True
                                            Exit For
                                        End If
                                    Next

                                End If
                            End If
                            If Me.ShouldStop Then
                                bStopped = True
                                Exit For
                            End If
                        Next
                        If bStopped = False Then
                            ' A full pass without a stop clears LastDir, so the next call starts
                            ' at the newest year again. All calls share this one key.
                            RARuntime.Instance.RAPutProfile("FileSystem", "LastDir", "", collectLostFilesConfigFile)
                        End If
                    Finally
                        ' A stop is turned into a job-wide cancel. Later pools, SB directories and
                        ' passes are then skipped.
                        If _Cancel.Value = False Then _Cancel.Value = bStopped
                    End Try
                End If
            Catch ex As System.Exception

            End Try
            Return Not _Cancel.Value
        End Function
#End Region '"Helper"

#End Region '"Main Work"
        ''' <summary>
        ''' Raised once for each existing version of a lost root, until a subscriber sets Handled or
        ''' the directory cleanup ends the loop.
        ''' </summary>
        Public Event HandleLostFile As EventHandler(Of CollectLostFiles.HandleLostFileEventArgs)
        Public Event Progress As EventHandler(Of CollectLostFiles.ProgressEventArgs)
        ''' <summary>
        ''' Raised once for each version group in a month directory. Setting Cancel here cancels the
        ''' job.
        ''' </summary>
        Public Event FilePorgress As EventHandler(Of CollectLostFiles.ProgressEventArgs)
        Public Event ErrorInfo As ErrorEventHandler
        ''' <summary>
        ''' Search pattern for Directory.GetFiles in each month directory, applied at every depth.
        ''' </summary>
        Public Property FilePattern As String = "*.*"
        Private Event IProgress_Progress As ProgressEventHandler Implements IProgress.Progress

        ''' <summary>
        ''' Clears _reason and then refuses while _lock has the type sysUpdateDMS or the lock file
        ''' exists. It only checks that the file exists; it does not try to acquire the lock.
        ''' </summary>
        Public ReadOnly Property CanExecute As Boolean Implements IJob.CanExecute
            Get
                _reason = Nothing
                If Not _lock Is Nothing AndAlso _lock.LockType = galvolin.common.out.Locks.LockType.sysUpdateDMS Then
                    _reason = REASON
                    Return False
                End If
                If System.IO.File.Exists(GetLockFile()) Then
                    _reason = REASON
                    Return False
                End If
                Return True
            End Get
        End Property

        Public Overridable ReadOnly Property DisplayName As String Implements IJob.DisplayName
            Get
                Return "Dateien auf Datenbankeintrag prüfen"
            End Get
        End Property

        Public Function Execute() As Boolean Implements IJob.Execute
            Return Invoke()
        End Function

        Public Overridable ReadOnly Property Name As String Implements IJob.Name
            Get
                Return _NAME
            End Get
        End Property
        ''' <summary>
        ''' Nothing after a successful CanExecute. REASON after a refusal by CanExecute or a failed
        ''' lock in Invoke.
        ''' </summary>
        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        ''' <summary>
        ''' No named properties are supported: GetProperty returns Nothing for any name and
        ''' SetProperty ignores its input.
        ''' </summary>
        Public Overridable Function GetProperty(ByVal propertyName As String) As Object Implements IJob.GetProperty
            Return Nothing
        End Function

        Public Overridable Sub SetProperty(ByVal propertyName As String, ByVal value As Object) Implements IJob.SetProperty

        End Sub

        ''' <summary>
        ''' Limit used by StartThread for thread-pool work items. For example, 8 processors give 16.
        ''' </summary>
        Private _maxParallelThreads As Integer = 2 * Environment.ProcessorCount

        ''' <summary>
        ''' The regex is applied to file names without extension. When it is Nothing or empty, no
        ''' name filter is applied beyond the fixed exclusions in IsArchiveFile.
        ''' </summary>
        Public Property FileRegexPatternWithoutExtension As String = Nothing
    End Class
End Namespace
