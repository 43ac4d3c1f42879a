' Finds numbers (Nr) that occur more than once in the Access archive table tblElo_AktenArchiv,
' decides per group which rows are exact copies to drop, which keep the original number and which
' must be stored under a new number, and rebuilds the table in a temporary copy of the database
' file. Invoke takes the multi-instance lock and hands over to DoWork, which runs the phases in a
' fixed order: clean, search, confirm, back up, copy, delete, re-index, reinsert with reference
' fixes, then swap the copy in. The phases share the duplicate dictionary, the counters, the
' progress arguments and the cached log name. Simulation mode skips the table writes but still
' logs every decision.
Imports galvolin.bu.dms.DB.Definitions
Imports galvolin.bu.dms.Data.DataSources
Imports System.Data.Common
Imports galvolin.common.ramain
Imports log4net
Imports galvolin.common.[in]

Namespace Data.Maintainance.MDB

    ''' <summary>
    ''' The job declares dependencies on the CheckIndexes and SaveAndCompactDatabase jobs and
    ''' registers under _NAME, which is also the prefix of every log and backup file name built
    ''' here.
    ''' </summary>
    <JobDependancy("CheckIndexes")>
    <JobDependancy("SaveAndCompactDatabase")>
    <JobName(RepairDuplicateDocs._NAME)>
    Friend Class RepairDuplicateDocs
        Implements IMaintainanceJob
        Implements IProgressEx
        Implements ISupportsEWFProtocolLog

        ''' <summary>
        ''' Used as job name, tracer name and first part of the log file name, so renaming it
        ''' changes the names of backups that rollback later looks for.
        ''' </summary>
        Friend Const _NAME As String = "RepairDuplicateDocs"

        Private _reason As String
        Private _dataSource As DMSDocumentSource_MDB
        Private _logger As log4net.ILog
        Private _tracer As clsTraceNet

        Private _Cancel As New SyncValue(Of Boolean)
        Private _sLogFile As String = String.Empty
        Private _sCurrentLogFile As String = String.Empty

        ''' <summary>
        ''' Read by Invoke for both log files and by createDBBackup and rollback for the backup
        ''' name; because the value is cached, all of them share one time stamp.
        ''' </summary>
        Private ReadOnly Property _Logfile As String
            Get
                ' Built only once per instance; a second Invoke on the same object reuses the
                ' first name, so log and backup files would collide.
                If String.IsNullOrEmpty(_sCurrentLogFile) Then
                    Dim d As Date = Now
                    ' The name is the job name, '#', day-month-year, '#', then hour, minute and
                    ' second two digits wide and a four-digit millisecond part, all joined with
                    ' hyphens.
                    _sCurrentLogFile = String.Format("{0}#{1:00}-{2:00}-{3}#{4:00}-{5:00}-{6:00}-{7:0000}.log", _NAME, d.Day, d.Month, d.Year, d.Hour, d.Minute, d.Second, d.Millisecond)
                End If
                Return _sCurrentLogFile
            End Get
        End Property

#Region "Fortschritt"
        ''' <summary>
        ''' Re-raised from CancelEventHandler while the data source's system lock is waiting; a
        ''' listener that sets Cancel on the arguments also sets this job's Cancel property.
        ''' </summary>
        Event WaitingForLock As System.ComponentModel.CancelEventHandler

        Private C_PROGRESS_MAX As Integer = 100

        ''' <summary>
        ''' Step weights for the progress bar; the constructor adds most of them into ProgressCount,
        ''' and each phase moves args.ProgressCurrent forward by about its own weight.
        ''' </summary>
        Const STEPSCOUNT_RemoveInvalidDatarows = 1
        Const STEPSCOUNT_search4Duplicates = 3
        ''' <summary>
        ''' Not constant because it is copied from a CreateIndexes job at construction, so the
        ''' rebuild's own step count is reserved in the total.
        ''' </summary>
        Private STEPSCOUNT_recreateIndexes As Integer = 0
        Const STEPSCOUNT_createDBBackup = 2
        Const STEPSCOUNT_repairDuplicates = 10
        Const STEPSCOUNT_removeDuplicates = 10
        Const STEPSCOUNT_writeData2DB = 10
        Const STEPSCOUNT_loadDocuments = 10
        Const STEPSCOUNT_EndWork = 1
        Const STEPSCOUNT_rollback = 2

        ''' <summary>
        ''' Running number of groups that summaryAnalyzeSpecialCases_1 reported; it is passed in as
        ''' that method's index and printed by summarySpecialCases_1.
        ''' </summary>
        Private _iCountSpecialCases_1 As Integer = 0

        ''' <summary>
        ''' Raised with one shared ProgressEventArgs that DoWork passes through every phase;
        ''' listeners may set Cancel on it, and the phases check that flag right after raising.
        ''' </summary>
        Event Progress As ProgressEventHandler Implements IProgressEx.Progress

#End Region

        ''' <summary>
        ''' When set, the backup copy, the index rebuild, the deletes, inserts, updates and saves on
        ''' the table and the restore in rollback are skipped, while the decision logic, counters
        ''' and logs still run.
        ''' </summary>
        Private _bSimulation As Boolean
        ''' <summary>
        ''' Keyed by the duplicated Nr and filled by search4Duplicates; every later phase, summary
        ''' and rollback read it, and it stays Nothing until the search has run.
        ''' </summary>
        Private _listOfRecIDs As Dictionary(Of Integer, DuplicateInfo) = Nothing
        ''' <summary>
        ''' Sum of the per-number row counts: if Nr 7 occurs three times and Nr 9 twice, the
        ''' dictionary holds 2 entries and this field holds 5.
        ''' </summary>
        Private _iDSCount As Integer
        ''' <summary>
        ''' Both are raised by repairDuplicate: rows that get a number of zero or above count as
        ''' repaired, rows marked negative count as deleted.
        ''' </summary>
        Private _iDSRepaired As Integer
        Private _iDSDeleted As Integer

        ''' <summary>
        ''' repairDuplicate counts rows that keep or lose the original number in _iDSCase1 and rows
        ''' that receive a new number in _iDSCase2.
        ''' </summary>
        Private _iDSCase1 As Integer
        Private _iDSCase2 As Integer
        Private _iDSCase3 As Integer
        Private _iUnknownCase As Integer
        Private _bRDDSimu2 As Boolean

        ''' <summary>
        ''' When set, every group, row decision and reference fix is written out, and a second log
        ''' collects groups whose kept rows share a file name.
        ''' </summary>
        Private _bCompleteLog As Boolean
        Private _specialCasesLogger As log4net.ILog
        Private _specialCasesLoggerFile As String


        ''' <summary>
        ''' One entry per duplicated number; DSCount comes from the GROUP BY count, RecordID is that
        ''' number, and the document list is loaded later by repairDuplicate.
        ''' </summary>
        Private Class DuplicateInfo
            Public Property DSCount As Integer
            Public Property RecordID As Integer
            ''' <summary>
            ''' Nothing until repairDuplicate loads it; repairDuplicatesEx clears it and sets it
            ''' back to Nothing once the group is written, so it must not be read after that.
            ''' </summary>
            Public Property lstDuplicateDS As List(Of DMSDocumentFields)
        End Class

        ''' <summary>
        ''' Inserts a row carrying only the number, so that SaveDMSFieldValues then writes the
        ''' document's fields for that number.
        ''' </summary>
        Private Const SQL_INSERT_DOCUMENT = "INSERT INTO tblElo_AktenArchiv (Nr) VALUES (@RecordID)"

        ''' <summary>
        ''' DirectCast makes any data source of a type other than DMSDocumentSource_MDB throw
        ''' InvalidCastException here rather than later in the run.
        ''' </summary>
        Sub New(ByVal ds As DMSDocumentDataSourceBase)

            _bSimulation = False
            _bRDDSimu2 = False

            ' Simulation is on when the RADat entry contains "RDDSimu" or "SupportEXSimu"; the
            ' text "RDDSimu>2" in the same entry also sets _bRDDSimu2.
            If RARuntime.Instance.RADat(684).Contains("RDDSimu") OrElse RARuntime.Instance.RADat(684).Contains("SupportEXSimu") Then
                _bSimulation = True
                If RARuntime.Instance.RADat(684).Contains("RDDSimu>2") Then _bRDDSimu2 = True
            End If

            _dataSource = DirectCast(ds, DMSDocumentSource_MDB)
            ' Full logging always comes with simulation and can also be switched on by itself when
            ' the other RADat entry contains "*LON*".
            _bCompleteLog = _bSimulation

            If RARuntime.Instance.RADat(283).Contains("*LON*") Then _bCompleteLog = True

            ' A throwaway CreateIndexes instance on the same data source supplies the step count
            ' that recreateIndexes will later consume through its progress handler.
            Dim duplicateWorker As IProgressEx = New CreateIndexes(_dataSource)
            If duplicateWorker Is Nothing Then
                STEPSCOUNT_recreateIndexes = 1
            Else
                STEPSCOUNT_recreateIndexes = duplicateWorker.ProgressCount
            End If
            ' Total = 3 + index steps + 2 + 10 + 10 + 10 + 1 + 2 + 1, with EndWork counted twice;
            ' with 5 index steps the bar runs from 0 to 44.
            ProgressCount = STEPSCOUNT_search4Duplicates _
                            + STEPSCOUNT_recreateIndexes _
                            + STEPSCOUNT_createDBBackup _
                            + STEPSCOUNT_repairDuplicates _
                            + STEPSCOUNT_removeDuplicates _
                            + STEPSCOUNT_writeData2DB _
                            + STEPSCOUNT_EndWork _
                            + STEPSCOUNT_rollback _
                            + STEPSCOUNT_EndWork

        End Sub

#Region "ISupportsEWFProtocolLog"

        ''' <summary>
        ''' Optional protocol set by the caller; LogToEWFProtocol writes to it only when it is not
        ''' Nothing.
        ''' </summary>
        Public Property EWFProtocol As SELVOLIO.Central.EWF.Protocol.EWFProtocol Implements ISupportsEWFProtocolLog.EWFProtocol

        ''' <summary>
        ''' Always present, so every start and end message reaches at least this protocol even when
        ''' no caller-supplied protocol is set.
        ''' </summary>
        Protected Property EWFProtocolBen0 As New SELVOLIO.Central.EWF.Protocol.EWFProtocol(0, "", "E-Akte Wartung")

        ''' <summary>
        ''' Writes the same entry to both protocols, with DisplayName as the first field and an
        ''' empty third field.
        ''' </summary>
        Protected Sub LogToEWFProtocol(infoText As String, Optional state As String = "", Optional source As String = "")
            EWFProtocolBen0.Write(DisplayName, source, String.Empty, infoText, state)
            If EWFProtocol IsNot Nothing Then
                EWFProtocol.Write(DisplayName, source, String.Empty, infoText, state)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Evaluated on every read, and each failing read overwrites _reason and logs an error.
        ''' </summary>
        Public ReadOnly Property CanExecute() As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return checkCanExecute()
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Bereinigung von Duplikaten"
            End Get
        End Property

        ''' <summary>
        ''' Execute runs the whole job synchronously through Invoke and returns its overall result.
        ''' </summary>
        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return Invoke()
        End Function

        Public ReadOnly Property Name() As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property

        ''' <summary>
        ''' Filled by checkCanExecute, by a failed lock in Invoke, and by exceptions in the phases;
        ''' it is never cleared, so it can still hold an older message.
        ''' </summary>
        Public ReadOnly Property WhyCannotExecute() As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        Public Function GetProperty(ByVal propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(ByVal propertyName As String, ByVal value As Object) Implements IMaintainanceJob.SetProperty
        End Sub

        Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

        ''' <summary>
        ''' Backed by a SyncValue; set from CancelEventHandler and from the progress handler inside
        ''' recreateIndexes.
        ''' </summary>
        Public Property Cancel() As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Set once by the constructor and used by DoWork as ProgressMax.
        ''' </summary>
        Private Property ProgressCount As Integer Implements IProgressEx.ProgressCount

        ''' <summary>
        ''' Creates tracer and logs, takes the multi-instance lock, resets the counters and runs
        ''' DoWork, releasing the lock in every outcome.
        ''' </summary>
        Private Function Invoke() As Boolean

            _tracer = New clsTraceNet(_NAME)

            ' The main log goes to the tool's log folder under the cached _Logfile name.
            _sLogFile = Tools.LogfilePath.CombinePath(_Logfile)
            ' A logger that cannot be created is only traced; the LogInfo and LogError helpers
            ' check for Nothing, so the job runs on with tracer output only.
            Try
                _logger = Logger.CreateLogger(_sLogFile)
                If _bCompleteLog Then
                    ' The special-cases log lives in the temp folder under the main log name plus
                    ' "sc"; summarySpecialCases_1 later copies its text into the main log and
                    ' deletes it.
                    _specialCasesLoggerFile = IO.Path.Combine(IO.Path.GetTempPath, _Logfile & "sc")
                    _specialCasesLogger = Logger.CreateLogger(_specialCasesLoggerFile)
                End If
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            ' Lets a wait on the system lock reach this job's listeners and be cancelled through
            ' WaitingForLock.
            AddHandler _dataSource.SystemLock.WaitingForLock, New System.ComponentModel.CancelEventHandler(AddressOf CancelEventHandler)
            ' Everything after this runs only while the lock is held; the Finally below releases
            ' it for every return path, including exceptions.
            If DataSource.SystemLock.SetMultiInstanceLock(60000) Then
                Try
                    ' Checked again under the lock, and a failure leaves the explanation in
                    ' _reason.
                    If Not checkCanExecute() Then Return False

                    ' Counters are reset here rather than at the start of DoWork, so each call on
                    ' the same instance starts a fresh tally.
                    _iDSCount = 0
                    _iDSRepaired = 0
                    _iDSDeleted = 0
                    _iDSCase1 = 0
                    _iDSCase2 = 0
                    _iDSCase3 = 0
                    _iUnknownCase = 0
                    Return DoWork()

                Catch ex As Exception
                    LogError(ex)
                    ' Keeps a more specific reason already set by a phase and only falls back to
                    ' the exception text.
                    If String.IsNullOrEmpty(_reason) Then
                        _reason = Tools.GetMessegesFromException(ex)
                    End If
                    Return False

                Finally

                    ' Release comes before the handler is removed; RemoveHandler with a new
                    ' delegate works because VB delegate equality compares target and method.
                    DataSource.SystemLock.ReleaseMultiInstanceLock()

                    RemoveHandler _dataSource.SystemLock.WaitingForLock, New System.ComponentModel.CancelEventHandler(AddressOf CancelEventHandler)
                End Try

            Else
                ' Reached when SetMultiInstanceLock returns False; nothing has been changed at
                ' that point.
                _reason = _
                    "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt."
                Return False
            End If

        End Function

        ''' <summary>
        ''' Forwards the lock-wait event and copies the listener's decision into Cancel.
        ''' </summary>
        Private Sub CancelEventHandler(sender As Object, e As System.ComponentModel.CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Cancel = e.Cancel
        End Sub

        ''' <summary>
        ''' Runs the phases in a fixed order on the live database and a temp copy; every Return
        ''' inside the Try still passes the Finally, which logs, shows the summary and calls
        ''' rollback when the result is False.
        ''' </summary>
        Private Function DoWork() As Boolean
            Dim bDataOK = False

            Dim args As New ProgressEventArgs
            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try

                If _bSimulation Then
                    LogInfo("***{0} start SIMULATION...", DisplayName)
                    LogToEWFProtocol($"Duplikatprüfung E-Akte-DB SIMULATION gestartet von {RARuntime.Instance.RABenutzer.lNummer}")
                Else
                    LogInfo("***{0} start...", DisplayName)
                    LogToEWFProtocol($"Duplikatprüfung E-Akte-DB gestartet von {RARuntime.Instance.RABenutzer.lNummer}")
                End If

                ' One args object carries the progress through every phase; each phase adds its
                ' own steps to ProgressCurrent and may read Cancel from it.
                args.Cancel = False
                args.DMSDocumentFields = Nothing
                args.ProgressMax = ProgressCount
                args.ProgressCurrent = 0
                args.ProgressMin = 0

                args.InfoText = DisplayName

                RaiseEvent Progress(Me, args)

                ' Rows with an empty Nr are deleted from the live database first, so they can
                ' neither be grouped as duplicates nor fail the index rebuild.
                args.InfoText = "Leere Datensätze entfernen"
                RemoveInvalidDatarows()
                args.ProgressCurrent += 1
                RaiseEvent Progress(Me, args)

                LogInfo("")
                LogInfo("##############################################################################################")
                ' On success _listOfRecIDs holds one entry per duplicated number; on failure or
                ' cancel it is empty or partly filled and bDataOK is False.
                bDataOK = search4Duplicates(1, args)

                If bDataOK Then
                    ' Count is used as a Boolean here, so any non-zero number of groups means
                    ' duplicates were found.
                    If _listOfRecIDs.Count Then
                        ' Any answer other than No goes on to the repair; the question shows the
                        ' number of groups and the total rows.
                        If RARuntime.Instance.RAMsgBoxEx(String.Format("Es wurden {0} Duplikate mit {1} Datensätzen in der Datenbank gefunden. Sollen sie korrigiert werden?",
                                                                      _listOfRecIDs.Count, _iDSCount),
                                                                  MsgBoxStyle.YesNo, DisplayName) <> MsgBoxResult.No Then
                            GoTo repairDuplicates
                        Else
                            ' Declining returns True, so the Finally logs and shows the summary
                            ' but rollback is not called.
                            Return bDataOK
                        End If

                    Else
                        ' With no duplicates the indexes are rebuilt directly on the live
                        ' database, without backup or temp copy, and the result stays True so no
                        ' rollback follows.
                        RARuntime.Instance.RAMsgBoxEx($"{DisplayName} ist abgeschlossen. Es wurden keine Duplikate gefunden.", DisplayName, MessageBoxButtons.OK)
                        LogInfo("")
                        LogInfo("##############################################################################################")
                        recreateIndexes(_dataSource, args)
                        Return bDataOK
                    End If

                Else
                    ' A failed or cancelled search still rebuilds the indexes; bDataOK stays
                    ' False, so the Finally calls rollback, which only deletes the backup because
                    ' no duplicates are listed.
                    LogInfo("")
                    LogInfo("##############################################################################################")
                    recreateIndexes(_dataSource, args)
                    Return bDataOK
                End If

repairDuplicates:
                LogInfo("")
                LogInfo("##############################################################################################")
                ' The backup sits next to the live database and is the copy rollback restores if
                ' anything later fails.
                bDataOK = createDBBackup(5, args)

                If Not bDataOK Then Return bDataOK

                Dim dbSourcePath As String = _dataSource.GetDatabaseFullpath

                ' The temp file keeps the database name but gets the current time stamp as
                ' extension, e.g. the DatabaseName with its ".mdb" replaced by twelve digits of
                ' year to second.
                Dim dbTmpPath As String = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.ChangeExtension(_dataSource.DatabaseName, Date.Now.ToString("yyMMddHHmmss")))
                LogInfo($"Creating DB copy: {dbTmpPath}")
                ' All deletes and reinserts happen in this copy; the live file stays untouched
                ' until it is replaced after a successful repair.
                IO.File.Copy(dbSourcePath, dbTmpPath)

                ' The clone is pointed at the temp file, so removeDuplicates, recreateIndexes and
                ' the inserts in repairDuplicatesEx act on the copy only.
                Using dsTemp As DMSDocumentSource_MDB = CType(_dataSource.Clone, DMSDocumentSource_MDB)
                    ' A shared connection to the live database stays open for the whole block,
                    ' because repairDuplicate loads the original rows from the live database while
                    ' the copy is being changed.
                    Using dbconnTemp As IDisposable = _dataSource.CreateSharedConnection
                        dsTemp.DatabaseName = dbTmpPath

                        LogInfo("")
                        LogInfo("##############################################################################################")
                        ' In the copy every row whose Nr is duplicated is deleted, not only the
                        ' extra ones; repairDuplicatesEx later reinserts the rows to keep.
                        bDataOK = removeDuplicates(dsTemp, args)

                        If Not bDataOK Then Return bDataOK

                        LogInfo("")
                        LogInfo("##############################################################################################")
                        ' The index rebuild on the copy runs after the delete, so no duplicated Nr
                        ' remains when the primary key and unique options are applied.
                        bDataOK = recreateIndexes(dsTemp, args)

                        If Not bDataOK Then Return bDataOK

                        If Not bDataOK Then Return bDataOK

                        LogInfo("")
                        LogInfo("##############################################################################################")
                        ' Decides each group from the live rows and writes the kept rows into the
                        ' copy, one transaction per group.
                        bDataOK = repairDuplicatesEx(dsTemp, args)

                    End Using
                End Using

                ' On failure the temp copy is removed and the live file stays as it was; rollback
                ' in the Finally then restores the backup as well.
                If Not bDataOK Then
                    LogInfo($"Deleteing DB copy: {dbTmpPath}")
                    IO.File.Delete(dbTmpPath)
                    Return bDataOK
                End If

                LogInfo($"Deleting original DB: {dbSourcePath}")
                ' The swap runs only after every phase has returned True; the live file is deleted
                ' and the repaired copy is moved into its place.
                IO.File.Delete(dbSourcePath)
                LogInfo($"Moving tempDB {dbTmpPath} to original DB {dbSourcePath}")
                IO.File.Move(dbTmpPath, dbSourcePath)

                LogInfo("")

            Catch ex As Exception
                ' Any exception, including one from the file swap, leaves bDataOK False, so the
                ' Finally also runs rollback.
                LogError(ex)
                _reason = ex.Message
            Finally
                ' Runs for every exit from the Try above, including the early returns after the
                ' user's answer or a failed phase.
                LogInfo("")
                If _bSimulation Then
                    LogInfo("***{0} SIMULATION ist abgeschlossen, Ergebnis: {1}", DisplayName, bDataOK)
                    LogToEWFProtocol($"Duplikatprüfung E-Akte-DB SIMULATION abgeschlossen: {_listOfRecIDs.Count} Duplikate mit {_iDSCount} Datensätzen gefunden.", bDataOK.ToString)
                Else
                    LogInfo("***{0} abgeschlossen, Ergebnis: {1}", DisplayName, bDataOK)
                    LogToEWFProtocol($"Duplikatprüfung E-Akte-DB abgeschlossen: {_listOfRecIDs.Count} Duplikate mit {_iDSCount} Datensätzen gefunden.", bDataOK.ToString)
                End If

                args.InfoText = String.Format("{0} abgeschlossen", DisplayName)
                ' Whatever phase ended the run, the bar is moved to its end before the summary.
                args.ProgressCurrent = args.ProgressMax
                RaiseEvent Progress(Me, args)

                LogInfo("")
                LogInfo("##############################################################################################")
                summary()

                ' Only a False result restores the backup; a user's No or a run without duplicates
                ' keeps the live database as it is.
                If Not bDataOK Then
                    LogInfo("")
                    LogInfo("##############################################################################################")
                    rollback()
                End If

                ' Shown on every exit, also after errors, and points to the main log file.
                RARuntime.Instance.RAMsgBoxEx($"{DisplayName} ist abgeschlossen. Die Protokolldatei findet man unter: {_sLogFile}", DisplayName, MessageBoxButtons.OK)
            End Try
            _tracer.funcOut("{0}", bDataOK)

            Return bDataOK
        End Function

        ''' <summary>
        ''' Works on the live database under a WriteConnection, as the first change of the run.
        ''' </summary>
        Private Sub RemoveInvalidDatarows()

            Using cWriteLock As New WriteConnection(Me.DataSource)

                Using dbcmd As DbCommand = _dataSource.Connection.CreateCommand

                    ' Deletes every row whose Nr is Null, since such rows have no number to group
                    ' or index on.
                    dbcmd.CommandText = $"DELETE tblElo_AktenArchiv.Nr From tblElo_AktenArchiv Where (((tblElo_AktenArchiv.Nr) Is Null));"
                    Dim iiCount = CType(dbcmd.ExecuteScalar, Integer)
                    If iiCount <> 0 Then
                        LogInfo("Es wurden {0} Datensätze mit Nr = leer gelöscht", iiCount)
                    End If

                    Return

                End Using
            End Using
        End Sub
        ''' <summary>
        ''' Writes the counters to the log; any exception is caught and dropped so the summary can
        ''' never stop DoWork's Finally from reaching rollback.
        ''' </summary>
        Private Sub summary()
            Try
                LogInfo("SUMMARY:")
                LogInfo("Insgesamt {0} Duplikate mit {1} Datensätzen", _listOfRecIDs.Count, _iDSCount)
                LogInfo("{0} Datensätze wurden wiederhergestellt.", _iDSRepaired)
                LogInfo("{0} Duplikate wurden verworfen/gelöscht.", _iDSDeleted)

                LogInfo("Fall 1: {0} Datensätze", _iDSCase1)
                LogInfo("Fall 2: {0} Datensätze", _iDSCase2)
                LogInfo("Fall 3: {0} Datensätze", _iDSCase3)
                LogInfo("Unbekannter Fall/nicht wiederherstellbar: {0} Datensätze", _iUnknownCase)

                ' The special-cases list exists only when full logging created its separate logger
                ' in Invoke.
                If _bCompleteLog Then summarySpecialCases_1()

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Appends the collected special-case groups to the main log under a notice, then removes
        ''' the separate file.
        ''' </summary>
        Private Sub summarySpecialCases_1()
            Dim bRet As Boolean = False
            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try
                LogInfo("")
                LogInfo("")
                LogInfo("********************************************************************************************")
                LogInfo("******************************* Wichtiger Hinweis ******************************************")
                LogInfo("*** Liste von Duplikaten mit unterschiedlichen Metadaten, ABER MIT GLEICHEM DATEIVERWEIS ***")
                LogInfo("********************************** BITTE PRÜFEN ********************************************")
                LogInfo("********************************************************************************************")
                LogInfo("'*' ---> Der DS wurde mit der ursprunglichen Datensatznummer wiederhergestellt.")
                LogInfo("'+' ---> Der DS wurde als neuer Datensatz mit einer neuen Datensatznummer erstellt.")
                LogInfo("********************************************************************************************")
                LogInfo("")

                ' After this line the repair no longer writes to the special-cases file; LogInfo
                ' with a Nothing logger only writes to the tracer.
                _specialCasesLogger = Nothing
                ' The text is read from a temporary copy and passed through the single-string
                ' LogInfo overload, so braces in it are not taken as format items; copy and
                ' original are then deleted.
                RAFileHelper.CopyFile(_specialCasesLoggerFile, _specialCasesLoggerFile & "tmp")
                LogInfo(System.IO.File.ReadAllText(_specialCasesLoggerFile & "tmp"))
                IO.File.Delete(_specialCasesLoggerFile & "tmp")
                galvolin.common.[out].General.FileSystem.KillFile(_specialCasesLoggerFile, False)

                bRet = True

                LogInfo("")
                LogInfo("********************************************************************************************")
                LogInfo("Es war/en {0} wiederhergestellte/s Duplikat/e, dessen/deren Richtigkeit semantisch geprüft werden sollte.", _iCountSpecialCases_1)
                LogInfo("********************************************************************************************")

            Catch ex As Exception
                LogError(ex)
                _reason = ex.Message
            End Try
            _tracer.funcOut("{0}", bRet)
        End Sub


        ''' <summary>
        ''' Copies the live database file in the archive folder to a name derived from the cached
        ''' log name, so rollback can find it again.
        ''' </summary>
        Private Function createDBBackup(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bDataOK = False
            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try

                LogInfo("*** Start - Datenbanksicherung...")

                ' The live file path is archive path + data sub-folder + database name, the same
                ' combination that rollback builds.
                Dim fullDBPath As String = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(DataSource.DatabaseName)
                ' ".log" in the log name is replaced by '#' plus the database name, giving the job
                ' name, the two time-stamp parts and then the database name.
                Dim logfile As String = _Logfile.Replace(".log", "#" & DataSource.DatabaseName)
                Dim fullDBCopyPath As String = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(logfile)

                args.InfoText = "Datenbanksicherung"
                args.ProgressCurrent += 1
                RaiseEvent Progress(Me, args)

                ' A Cancel set by a listener on the first progress event stops the backup, and
                ' DoWork then stops before any change.
                If args.Cancel Then
                    Return bDataOK
                End If

                ' Overwrites an existing file of the same name; in simulation no copy is made, but
                ' the log line below is still written.
                If Not _bSimulation Then
                    IO.File.Copy(fullDBPath, fullDBCopyPath, True)
                End If
                args.ProgressCurrent += 1

                RaiseEvent Progress(Me, args)

                LogInfo("Datenbank wurde nach {0} kopiert.", fullDBCopyPath)
                bDataOK = True
            Catch ex As Exception
                LogError(ex)
            Finally
                LogInfo("*** Ende - Datenbanksicherung")
            End Try
            _tracer.funcOut()

            Return bDataOK
        End Function

        ''' <summary>
        ''' Restores the live database from the backup made by createDBBackup, or only deletes the
        ''' backup when no duplicates were found.
        ''' </summary>
        Private Function rollback() As Boolean
            Dim bDataOK = False
            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try

                LogInfo("*** Start - Datenbank Wiederherstellung wegen Fehler...")

                ' Uses its own progress arguments with a maximum of 100, separate from the bar
                ' used by DoWork.
                Dim args As New ProgressEventArgs
                args.Cancel = False
                args.DMSDocumentFields = Nothing
                args.ProgressMax = 100
                args.ProgressCurrent = 0
                args.ProgressMin = 0
                args.InfoText = DisplayName

                ' Rebuilds the same paths as createDBBackup; this works only because _Logfile is
                ' cached and returns the same name.
                Dim fullDBPath As String = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(DataSource.DatabaseName)
                Dim logfile As String = _Logfile.Replace(".log", "#" & DataSource.DatabaseName)
                Dim fullDBCopyPath As String = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(logfile)

                args.InfoText = "Datenbank wiederherstellen"
                args.ProgressCurrent += 1
                RaiseEvent Progress(Me, args)

                If args.Cancel Then
                    Return bDataOK
                End If

                If Not _bSimulation Then
                    ' Without a backup file, for example after a failed copy, nothing is restored
                    ' and the result stays False.
                    If IO.File.Exists(fullDBCopyPath) Then
                        Try
                            ' With no duplicates the database was never replaced, so the backup is
                            ' not needed and is deleted.
                            If _listOfRecIDs Is Nothing OrElse _listOfRecIDs.Count = 0 Then
                                'kann gelöscht werden, weil es keine Änderungen mehr in der DB vorgefunden wurden, die eine Rücknahme verlangen!
                                IO.File.Delete(fullDBCopyPath)
                                LogInfo("Keine Duplikate gefunden: Sicherung der Datenbank {0} wurde wieder gelöscht.", fullDBCopyPath)
                            Else
                                ' The live file is deleted before the backup is copied back; if
                                ' the copy then fails, the message below asks for a manual restore
                                ' from the backup path.
                                IO.File.Delete(fullDBPath)
                                IO.File.Copy(fullDBCopyPath, fullDBPath, True)
                                LogInfo("Sicherung der Datenbank {0} wurde nach {1} zurück kopiert.", fullDBCopyPath, fullDBPath)
                            End If
                            bDataOK = True
                        Catch ex As Exception
                            LogError(ex)
                            LogInfo("{0} konnte nicht gelöscht werden. Bitte stellen die Datenbank aus {1} manuell wiederher!", fullDBPath, fullDBCopyPath)
                        End Try
                    End If
                Else
                    ' Simulation only logs what a restore would do.
                    LogInfo("SIMULATION: Sicherung der Datenbank {0} wurde nach {1} zurück kopiert.", fullDBCopyPath, fullDBPath)
                End If

                args.ProgressCurrent += 1
                RaiseEvent Progress(Me, args)

            Catch ex As Exception
                LogError(ex)
            Finally
                LogInfo("*** Ende - Datenbank Wiederherstellung wegen Fehler")
            End Try
            _tracer.funcOut()

            Return bDataOK
        End Function

        ''' <summary>
        ''' Groups the table by Nr and records every number with more than one row together with its
        ''' count; maxProgressSteps is not read.
        ''' </summary>
        Private Function search4Duplicates(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bDataOK = False
            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try

                LogInfo("*** Start - Suchen nach Duplikaten...")

                ' A new dictionary and a zero total on every call, so a repeated search never
                ' mixes with an earlier result.
                _listOfRecIDs = New Dictionary(Of Integer, DuplicateInfo)
                _iDSCount = 0

                args.InfoText = "Suchen nach Duplikaten"
                args.ProgressCurrent += 1
                RaiseEvent Progress(Me, args)

                If args.Cancel Then
                    Return bDataOK
                End If

                ' COUNT(Nr) skips Null values, so rows with an empty Nr could never form a group
                ' even without the earlier clean-up.
                Dim query = "SELECT Nr, COUNT(Nr) as Anzahl FROM tblelo_aktenarchiv GROUP BY Nr HAVING (COUNT(Nr) > 1)"

                Using cmdCreator As Global.galvolin.bu.dms.Data.DataSources.SQL.IConnectionCreator = _dataSource.CreatConnectionCreator
                    Using dbCmd As DbCommand = cmdCreator.CreateCommand
                        dbCmd.CommandText = query
                        dbCmd.CommandType = CommandType.Text
                        ' The timeout comes from the application settings and is used for all
                        ' reads and writes in this job.
                        dbCmd.CommandTimeout = Main.Settings.iCommandTimeout

                        ' Progress advances once after the query has run and once after all rows
                        ' are read, using two of the three search steps.
                        Using dbRdr As DbDataReader = dbCmd.ExecuteReader
                            args.ProgressCurrent += 1
                            RaiseEvent Progress(Me, args)
                            If args.Cancel Then
                                Return bDataOK
                            End If

                            Dim newItem As DuplicateInfo
                            Do While dbRdr.Read
                                newItem = New DuplicateInfo
                                newItem.RecordID = dbRdr("Nr")
                                newItem.DSCount = dbRdr("Anzahl")
                                ' Each Nr appears once in a GROUP BY result, so Add cannot meet an
                                ' existing key.
                                _listOfRecIDs.Add(newItem.RecordID, newItem)

                                _iDSCount += newItem.DSCount

                            Loop
                            args.ProgressCurrent += 1

                            RaiseEvent Progress(Me, args)
                            If args.Cancel Then
                                Return bDataOK
                            End If
                        End Using
                    End Using

                    ' Reached only when neither cancel check returned early; the earlier returns
                    ' leave bDataOK False.
                    bDataOK = True
                    LogInfo("{0} Duplikat/e (RecordIDs) mit insgesamt {1} Datensätzen gefunden.", _listOfRecIDs.Count, _iDSCount)
                End Using
            Catch ex As Exception
                LogError(ex)
                _reason = ex.Message
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - Suchen nach Duplikaten!")
                Else
                    LogInfo("*** Ende - Suchen nach Duplikaten")
                End If
            End Try
            _tracer.funcOut("{0}", bDataOK)

            Return bDataOK

        End Function

        Private Function createTempTable(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Return True
        End Function

        Private Function repairDuplicates(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bDataOK = False

            Dim dbconn As DbConnection = Nothing

            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try
                LogInfo("*** Start - Korrektur aller Duplikate ({0} Datensätze)...", _iDSCount)
                If _bCompleteLog Then
                    LogInfo("'*' ---> wird mit der ursprunglichen Datensatznummer wiederhergestellt.")
                    LogInfo("'+' ---> wird als neuer Datensatz mit einer neuen Datensatznummer erstellt.")
                    LogInfo("'-' ---> wird verworfen/gelöscht.")
                    LogInfo("")
                End If

                args.InfoText = "Korrektur von Duplikaten"
                RaiseEvent Progress(Me, args)

                If args.Cancel Then
                    Return bDataOK
                End If

                Dim iCount As Integer = 1
                Dim iteration As Integer = Math.Max(1, CInt(_listOfRecIDs.Values.Count / STEPSCOUNT_repairDuplicates))
                Dim maxProgressCurrent As Integer = args.ProgressCurrent + STEPSCOUNT_repairDuplicates

                For Each duplicate_Info In _listOfRecIDs.Values
                    If iCount Mod iteration = 0 Then
                        args.ProgressCurrent += 1
                        RaiseEvent Progress(Me, args)
                        If args.Cancel Then
                            Return bDataOK
                        End If
                    End If

                    If _bRDDSimu2 Then
                        If (duplicate_Info.DSCount > 2) Then
                            repairDuplicate(duplicate_Info, iCount)
                            If _bCompleteLog Then LogInfo("")
                        End If
                    Else
                        repairDuplicate(duplicate_Info, iCount)
                        If _bCompleteLog Then LogInfo("")
                    End If
                    iCount += 1
                Next

                If args.ProgressCurrent <> maxProgressCurrent Then
                    args.ProgressCurrent = maxProgressCurrent
                    RaiseEvent Progress(Me, args)
                End If

                bDataOK = True
                LogInfo("{0} Datensätze werden wiederhergestellt und {1} Duplikat/e werden verworfen.", _iDSRepaired, _iDSDeleted)

            Catch ex As Exception
                LogError(ex)
                _reason = ex.Message
            Finally
                If dbconn IsNot Nothing Then
                    _dataSource.CloseConnection(dbconn)
                End If
                dbconn = Nothing
                If args.Cancel Then
                    LogInfo("*** CANCELED - Korrektur aller Duplikate!")
                Else
                    LogInfo("*** Ende - Korrektur aller Duplikate ({0} Datensätze)", _iDSCount)
                End If
            End Try
            _tracer.funcOut("{0}", bDataOK)

            Return bDataOK
        End Function

        ''' <summary>
        ''' Deletes, in the copy passed in, all rows of every duplicated number, in slices of up to
        ''' 500 numbers per statement under one WriteConnection.
        ''' </summary>
        Private Function removeDuplicates(ByVal ds As DMSDocumentSource_MDB, ByVal args As ProgressEventArgs) As Boolean
            Dim bDataOK = False
            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try
                LogInfo("*** Start - Bereinigung aller Duplikate ({0} Datensätze)...", _iDSCount)

                args.InfoText = "Bereinigung von Duplikaten"

                ' The delete statements get a hundred times the usual command timeout, since a
                ' single IN list may hit many rows.
                Dim iCmdTimeout = Main.Settings.iCommandTimeout * 100

                Dim iCount As Integer = 1
                ' The progress interval is based on the number of keys, but iCount counts slices:
                ' with 2000 keys the interval is 200, so four slices raise no tick and the final
                ' step below sets the bar.
                Dim iteration As Integer = Math.Max(1, CInt(_listOfRecIDs.Count / STEPSCOUNT_removeDuplicates))
                Dim maxProgressCurrent As Integer = args.ProgressCurrent + STEPSCOUNT_removeDuplicates

                Using cWriteLock As New WriteConnection(ds)
                    ' One buffer of 500 numbers is reused for every slice to avoid a new array per
                    ' statement.
                    Dim fastList = New Integer(499) {}
                    For Each kp In _listOfRecIDs.Keys.ToSlices(500)
                        ' iDelCt is how many numbers this slice put in the buffer; only those are
                        ' used below, so a shorter last slice never carries stale numbers left
                        ' over from a fuller one.
                        Dim iDelCt = kp.CopyToArray(fastList)
                        If iCount Mod iteration = 0 Then
                            args.ProgressCurrent += 1

                            RaiseEvent Progress(Me, args)
                            If args.Cancel Then
                                Return bDataOK
                            End If
                        End If
                        If _bCompleteLog Then _tracer.logInfo("{0} Duplikate werden aus der DB gelöscht.", iDelCt)
                        ' Calls the overload that builds and runs the single IN-list delete for
                        ' this slice.
                        removeDuplicates(ds, iCmdTimeout, fastList.Take(iDelCt))
                        iCount += 1
                    Next

                End Using
                If args.ProgressCurrent <> maxProgressCurrent Then
                    args.InfoText = "Das Löschen der Duplikate abgeschlossen"
                    args.ProgressCurrent = maxProgressCurrent
                    RaiseEvent Progress(Me, args)
                End If

                ' A cancel seen in a progress event also makes the phase fail, so DoWork stops
                ' before re-indexing.
                bDataOK = Not args.Cancel

                LogInfo("Die Datenbank wurden von Duplikaten aus {0} Datensätzen bereinigt.", _iDSCount)

            Catch ex As Exception
                LogError(ex)
                _reason = ex.Message
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - Bereinigung aller Duplikate!")
                Else
                    LogInfo("*** Ende - Bereinigung aller Duplikate ({0} Datensätze)", _iDSCount)
                End If
            End Try
            _tracer.funcOut("{0}", bDataOK)

            Return bDataOK
        End Function

        ''' <summary>
        ''' Builds "delete from tblElo_AktenArchiv where Nr in (…)" from the given numbers and
        ''' returns the number of rows affected, or 0 in simulation, where the command is built but
        ''' never run.
        ''' </summary>
        Private Function removeDuplicates(ds As DMSDocumentSource_MDB, iCmdTimeOut As Integer, rec2Deletes As IEnumerable(Of Integer)) As Integer
            Dim recIDList As String = String.Join(",", rec2Deletes)
            Dim query = "delete from tblElo_AktenArchiv" & $" where Nr in ({recIDList});"
            Using dbcmd As DbCommand = ds.Connection.CreateCommand
                dbcmd.CommandType = CommandType.Text
                dbcmd.CommandTimeout = iCmdTimeOut
                dbcmd.CommandText = query
                If Not _bSimulation Then
                    Return dbcmd.ExecuteNonQuery
                End If
            End Using

            Return 0
        End Function

        ''' <summary>
        ''' For each group, loads and classifies the live rows, writes the rows to keep into dsNew
        ''' and fixes references to the old number, each group in its own transaction.
        ''' </summary>
        Private Function repairDuplicatesEx(dsNew As DMSDocumentSource_MDB, args As ProgressEventArgs) As Boolean
            '-------------- Anfang Tracing
            _tracer.funcIn()
            Dim bDataOK = False

            ' Both databases keep a shared connection open for the whole loop, the live one for
            ' reading rows and references and the copy for writing.
            Using dbconnSource As IDisposable = DataSource.CreateSharedConnection
                Using dbconnNew As IDisposable = dsNew.CreateSharedConnection

                    Try
                        LogInfo("*** Start - Korrektur aller Duplikate ({0} Datensätze)...", _iDSCount)
                        If _bCompleteLog Then
                            LogInfo("'*' ---> wird mit der ursprunglichen Datensatznummer wiederhergestellt.")
                            LogInfo("'+' ---> wird als neuer Datensatz mit einer neuen Datensatznummer erstellt.")
                            LogInfo("'-' ---> wird verworfen/gelöscht.")
                            LogInfo("")
                        End If

                        ' Local tallies of rows written with the original and with a new number;
                        ' the fields _iDSRepaired and _iDSDeleted are raised separately inside
                        ' repairDuplicate.
                        Dim iDSRepaired As Integer = 0
                        Dim iDSNew As Integer = 0

                        Dim iCount As Integer = 1
                        ' The repair and delete weights are both spent here: 100 groups give an
                        ' interval of 5 and 20 ticks; 30 groups give 1.5, which CInt rounds to 2,
                        ' and 15 ticks before the final step.
                        Dim iteration As Integer = Math.Max(1, CInt(_listOfRecIDs.Count / (STEPSCOUNT_repairDuplicates + STEPSCOUNT_removeDuplicates)))
                        Dim maxProgressCurrent As Integer = args.ProgressCurrent + STEPSCOUNT_repairDuplicates + STEPSCOUNT_removeDuplicates

                        For Each duplicate_Info In _listOfRecIDs.Values
                            args.InfoText = "Korrektur, Bereinigung und Zurückschreiben der korrigierten Datensätze"
                            If iCount Mod iteration = 0 Then
                                args.ProgressCurrent += 1
                                RaiseEvent Progress(Me, args)
                                If args.Cancel Then
                                    Return bDataOK
                                End If
                            End If

                            ' Loads the group from the live database and marks each row's
                            ' RecordID: positive keeps the number, 0 gets a new one, negative is
                            ' dropped.
                            repairDuplicate(duplicate_Info, iCount)

                            If iCount Mod iteration = 0 Then
                                RaiseEvent Progress(Me, args)
                                If args.Cancel Then
                                    Return bDataOK
                                End If
                            End If

                            ' zu reparierende Daten in DB schreiben
                            dsNew.BeginTransaction()
                            ' Original-number rows go in before new ones, so reference checks run
                            ' while the original number already exists in the copy.
                            Try
                                'Schritt 1: Datensätze mit der gleichen Datensatznummer wieder eintragen (analog create)
                                iDSRepaired += writeDataToDB_WithRecordIdGT0(dsNew, duplicate_Info.lstDuplicateDS)


                                'Schritt 2: Datensätze mit der neuen Datensatznummer eintragen (analog forceNewRecID)
                                iDSNew += writeDataToDB_NewRecords(dsNew, duplicate_Info)

                                ' A failure rolls back only this group's inserts and updates; it
                                ' is logged and the loop goes on, so the phase can still end True
                                ' with that group missing from the copy.
                                dsNew.Commit()
                            Catch ex As Exception
                                dsNew.Rollback()
                                LogError(ex)
                            End Try

                            ' Called after the writes, so rows saved as new already carry the
                            ' number the save assigned when their file names are compared.
                            If _bCompleteLog Then
                                'zwischenprotokollierung für Sonderfälle:
                                If summaryAnalyzeSpecialCases_1(_specialCasesLogger, duplicate_Info, _iCountSpecialCases_1) Then
                                    LogInfo("")
                                    ' Raised after the call, so the method sees the running count
                                    ' as its index and prints it plus one.
                                    _iCountSpecialCases_1 += 1
                                    LogInfo(_specialCasesLogger, "")
                                End If
                            End If

                            iCount += 1

                            ' Releases the loaded rows once the group is written; after this the
                            ' entry only holds number and count.
                            duplicate_Info.lstDuplicateDS.Clear()
                            duplicate_Info.lstDuplicateDS = Nothing

                        Next

                        If args.ProgressCurrent <> maxProgressCurrent Then
                            args.InfoText = "Reparatur abgeschlossen"
                            args.ProgressCurrent = maxProgressCurrent
                            RaiseEvent Progress(Me, args)
                        End If

                        ' Reached without cancel; per-group write errors do not change this
                        ' result.
                        bDataOK = True
                        LogInfo("")
                        LogInfo("Die Datenbank wurde von Duplikaten aus {0} Datensätzen bereinigt.", _iDSCount)
                        ' The first line reports the count from repairDuplicate, the next two the
                        ' rows actually written in this phase, split by original and new number.
                        LogInfo("{0} Datensätze wurden in der DB wiederhergestellt, davon sind", _iDSRepaired)
                        LogInfo("- {0} mit der ursprunglichen Datensatznummer und ", iDSRepaired)
                        LogInfo("- {0} mit einer neuen DatansatzNummer.", iDSNew)
                        LogInfo("{0} reine Duplikat/e wurden verworfen/gelöscht.", _iDSDeleted)
                        LogInfo("")

                    Catch ex As Exception
                        LogError(ex)
                        _reason = ex.Message
                    Finally
                        If args.Cancel Then
                            LogInfo("*** CANCELED - Korrektur aller Duplikate!")
                        Else
                            LogInfo("*** Ende - Korrektur aller Duplikate ({0} Datensätze)", _iDSCount)
                        End If
                    End Try
                End Using
            End Using
            _tracer.funcOut("{0}", bDataOK)

            Return bDataOK
        End Function


        ''' <summary>
        ''' Runs a CreateIndexes job on the given data source as part of this job, mapping its
        ''' progress onto this job's bar.
        ''' </summary>
        Private Function recreateIndexes(ds As DMSDocumentSource_MDB, args As ProgressEventArgs) As Boolean
            Dim bResult As Boolean = False
            _tracer.funcIn()

            Try
                LogInfo("*** Start - Tabellenindex neu erstellen...")

                Dim indexUpdateJob As CreateIndexes = New CreateIndexes(ds)
                ' The sub-job logs into this job's log file, and the flags ask for primary key and
                ' unique entry and force every index to be created again.
                indexUpdateJob._logger = Me._logger
                indexUpdateJob.IsInternalUse = True
                indexUpdateJob.ApplyPrimaryKey = True
                indexUpdateJob.ApplyUniqueEntry = True
                indexUpdateJob.ForceIndexNewCreation = True

                ' When the sub-job cannot run, its reason is logged and False is returned, which
                ' makes the repair path stop before reinserting.
                If indexUpdateJob.CanExecute Then
                    ' The sub-job counts its steps from zero, so its progress is added to the
                    ' position reached so far: offset 8 plus sub-step 3 shows step 11.
                    Dim currentProzessOffset As Integer = args.ProgressCurrent

                    'ja dann hier weiter
                    Dim progressHandler As ProgressEventHandler = Sub(sender As Object, e As ProgressEventArgs)
                                                                      args.ProgressCurrent = currentProzessOffset + e.ProgressCurrent
                                                                      RaiseEvent Progress(Me, args)

                                                                      ' A cancel set by a listener on this job's event is
                                                                      ' copied from the sub-job's arguments into this
                                                                      ' job's Cancel property.
                                                                      Me.Cancel = e.Cancel
                                                                  End Sub

                    AddHandler indexUpdateJob.Progress, progressHandler
                    Try
                        args.InfoText = "Tabellenindex neu erstellen"

                        ' Simulation skips the index job entirely but still logs it as updated.
                        If Not _bSimulation Then bResult = indexUpdateJob.Execute

                        LogInfo("Tabellenindex wurde aktualisiert/repariert.")
                        bResult = True
                    Finally
                        ' The handler is removed even when Execute throws, so the sub-job holds no
                        ' reference to this job's arguments afterwards.
                        RemoveHandler indexUpdateJob.Progress, progressHandler
                    End Try
                Else
                    LogError(indexUpdateJob.WhyCannotExecute)
                    Return bResult
                End If

            Catch ex As Exception
                LogError(ex)
            Finally
                LogInfo("*** Ende - Tabellenindex neu erstellen")

            End Try
            _tracer.funcOut()

            Return bResult
        End Function

        Private Function writeData2DB(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bDataOK = False

            Dim dbconn As DbConnection = Nothing

            '-------------- Anfang Tracing
            _tracer.funcIn()

            Try
                LogInfo("*** Start - Korrigierte Datensätze in die Datenbank zurückschreiben")

                args.InfoText = "Datenbank aktualisieren"
                RaiseEvent Progress(Me, args)

                If args.Cancel Then
                    Return bDataOK
                End If

                Dim iNewDS As Integer = 0
                Dim iRepairedDS As Integer = 0

                Using cWriteLock As New WriteConnection(Me.DataSource)

                    DataSource.BeginTransaction()

                    Dim i As Integer = 0

                    'beginnen mit dem diejenigen DS mit ORGINAL RecID ("RecordID > 0")
                    Dim iteration As Integer = CInt(10 / _listOfRecIDs.Values.Count / 2)
                    Dim lastPercentage As Integer = args.ProgressCurrent
                    Dim maxProgressCurrent As Integer = args.ProgressCurrent + STEPSCOUNT_writeData2DB

                    For Each _ddi In From itm In _listOfRecIDs.Values Where itm?.lstDuplicateDS IsNot Nothing
                        iRepairedDS += writeDataToDB_WithRecordIdGT0(Me._dataSource, _ddi.lstDuplicateDS)
                        i += 1
                        Dim _CurrentPercentage As Integer = i * iteration
                        If args.ProgressCurrent < _CurrentPercentage + lastPercentage Then
                            args.ProgressCurrent = _CurrentPercentage + lastPercentage
                            RaiseEvent Progress(Me, args)
                        End If
                    Next

                    If _bCompleteLog Then
                        LogInfo("")
                        LogInfo("Duplikate als NEUE Datensätze:")
                    End If
                    'danach die Duplikate mit dem neuen RecID erfassen.
                    For Each _ddi In From itm In _listOfRecIDs.Values Where itm.lstDuplicateDS IsNot Nothing
                        iNewDS += writeDataToDB_NewRecords(Me._dataSource, _ddi)

                        i += 1
                        Dim _CurrentPercentage As Integer = i * iteration
                        If args.ProgressCurrent < _CurrentPercentage + lastPercentage Then
                            args.ProgressCurrent = _CurrentPercentage + lastPercentage
                            RaiseEvent Progress(Me, args)
                        End If
                    Next

                    If args.ProgressCurrent <> maxProgressCurrent Then
                        args.ProgressCurrent = maxProgressCurrent
                        RaiseEvent Progress(Me, args)
                    End If

                    DataSource.Commit()

                End Using

                bDataOK = True
                LogInfo("")
                LogInfo("{0} Datensätze wurden in der DB wiederhergestellt.", _iDSRepaired)
                LogInfo("Davon sind {0} mit der ursprunglichen Datensatznummer und {1} mit einer neuen DatansatzNummer.", iRepairedDS, iNewDS)
                LogInfo("{0} reine Duplikat/e wurden verworfen/gelöscht.", _iDSDeleted)

            Catch ex As Exception
                DataSource.Rollback()
                LogError(ex)
                _reason = ex.Message
            Finally
                If dbconn IsNot Nothing Then
                    _dataSource.CloseConnection(dbconn)
                End If
                dbconn = Nothing
                If args.Cancel Then
                    LogInfo("*** CANCELED - Korrigierte Datensätze in die Datenbank zurückschreiben!")
                Else
                    LogInfo("*** Ende - Korrigierte Datensätze in die Datenbank zurückschreiben ({0} Datensätze)", _iDSRepaired)
                End If
            End Try
            _tracer.funcOut("{0}", bDataOK)

            Return bDataOK
        End Function

        ''' <summary>
        ''' Saves every row of the group whose RecordID is 0 as a new record in the target and fixes
        ''' the references that pointed to the old number; returns how many were saved.
        ''' </summary>
        Private Function writeDataToDB_NewRecords(dsTarget As DMSDocumentSource_MDB, dupinfo As DuplicateInfo) As Integer
            Dim iSaveCount As Integer
            'danach die Duplikate mit dem neuen RecID erfassen.
            For Each doc2Write In dupinfo.lstDuplicateDS
                ' Only rows that repairDuplicate reset to 0 are handled here; positive rows go
                ' through writeDataToDB_WithRecordIdGT0 and negative rows are dropped.
                If doc2Write.RecordID = 0 Then

                    Dim docStatus As Long = doc2Write.DataSourceDependentProperty_Long("Status")
                    If Not _bSimulation Then
                        dsTarget.SaveDMSFieldValues(doc2Write)
                    End If
                    iSaveCount += 1
                    If _bCompleteLog Then
                        ' RecIDNeu shows doc2Write.RecordID after SaveDMSFieldValues, while
                        ' RecIDOld is the number of the duplicate group.
                        LogInfo("+{0}. RecIDOld: {1} RecIDNeu:{2} UO: {3}, Parent: {4}, Pool: {5} Akte: {6}, BM: {7}, Status: {8}, WebAkte: {9}, Org: {10}, File: {11}, Vorschau: {12}, DokStatus: {13}, DKS: {14}",
                                 iSaveCount, dupinfo.RecordID, doc2Write.RecordID, doc2Write.OrdnerID.RAToInteger, doc2Write.ParentDocRecordID, doc2Write.PoolPath, doc2Write.Aktennummer, doc2Write.Bemerkung, docStatus, doc2Write.WebAkte,
                                 doc2Write.DateinameOrg, doc2Write.Dateiname, doc2Write.DateinameDruck, doc2Write.BearbeitungStatus, doc2Write.DKSVonAn)
                    End If

                    ' Runs after the save because the reference updates use resavedDoc.RecordID as
                    ' the new target number.
                    checkDocReferences(dsTarget, doc2Write, dupinfo)
                End If

            Next

            Return iSaveCount
        End Function

        ''' <summary>
        ''' Inserts a bare row with the original number for each row with a positive RecordID, then
        ''' saves its fields to the target; returns how many qualified, also in simulation.
        ''' </summary>
        Private Function writeDataToDB_WithRecordIdGT0(dsTarget As DMSDocumentSource_MDB, documents As IEnumerable(Of DMSDocumentFields)) As Integer
            Dim iSaveCount As Integer
            Using dbCmd As DbCommand = dsTarget.Connection.CreateCommand()

                dbCmd.CommandType = CommandType.Text
                dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
                ' The command joins the target's open transaction so its insert is committed or
                ' rolled back with the rest of the group.
                dbCmd.Transaction = dsTarget.m_Transaction

                ' DB-Statement
                dbCmd.CommandText = SQL_INSERT_DOCUMENT

                ' Felder mit Parameterwerten bestücken
                CommandBuilder.AddParameter(dbCmd, "@RecordID", 0)

                ' One parameter is created before the loop and only its value changes, so the same
                ' command runs once per row.
                For Each doc2Write In documents
                    If doc2Write.RecordID > 0 Then
                        If Not _bSimulation Then
                            dbCmd.Parameters.Item("@RecordID").Value = doc2Write.RecordID
                            dbCmd.ExecuteNonQuery()
                            ' The fields are saved only after the row with that number exists in
                            ' the target table.
                            dsTarget.SaveDMSFieldValues(doc2Write)
                        End If

                        iSaveCount += 1
                    End If
                Next
            End Using
            Return iSaveCount
        End Function

        ''' <summary>
        ''' Accepts only data sources whose file name, compared in lower case, is "aarchiv.mdb"; any
        ''' other name or an exception gives False.
        ''' </summary>
        Private Function checkCanExecute() As Boolean
            Try
                'Zuerst prüfen, ob es sich um eine MDB-DB handelt!
                If _dataSource Is Nothing OrElse Not IO.Path.GetFileName(_dataSource.DatabaseName.ToLower).Equals("aarchiv.mdb") Then
                    _reason = "Die Bereinigung von Duplikaten kann nur für Microsoft Access Datenbank (MDB) durchgeführt werden."

                    LogError($"Ausführung nicht möglich! {_reason}")

                    Return False
                End If

                Return True

            Catch ex As Exception
                LogError(ex)
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Compares a later row of the group with an earlier one; if pool, file number, folder,
        ''' parent, file names, remark, processing status and DKS all match, the later row is marked
        ''' negative to be dropped.
        ''' </summary>
        Private Sub checkCase(iRecID As Integer, lastdoc As DMSDocumentFields, doc2check As DMSDocumentFields)
            If doc2check IsNot Nothing AndAlso lastdoc IsNot Nothing AndAlso doc2check.RecordID >= 0 Then
                If lastdoc.PoolPath.Equals(doc2check.PoolPath) AndAlso lastdoc.Aktennummer.Equals(doc2check.Aktennummer) AndAlso lastdoc.OrdnerID.Equals(doc2check.OrdnerID) Then
                    If lastdoc.ParentDocRecordID.Equals(doc2check.ParentDocRecordID) AndAlso lastdoc.Dateiname.Equals(doc2check.Dateiname) AndAlso lastdoc.DateinameDruck.Equals(doc2check.DateinameDruck) AndAlso lastdoc.Bemerkung.Equals(doc2check.Bemerkung) Then
                        If lastdoc.BearbeitungStatus.Equals(doc2check.BearbeitungStatus) AndAlso lastdoc.DKSVonAn.Equals(doc2check.DKSVonAn) Then
                            ' The mark is the negated group number, so a dropped row of group 42
                            ' gets -42.
                            doc2check.RecordID = -iRecID
                        End If
                    End If
                End If
                ' A row that did not match and still had a positive number is set to 0 so it will
                ' be saved under a new number; an earlier 0 or negative mark is left alone.
                If doc2check.RecordID > 0 Then
                    doc2check.RecordID = 0
                End If
            End If

        End Sub

        ''' <summary>
        ''' Loads a group's rows if needed, marks which to keep, renumber or drop, counts them and
        ''' logs one line per row when full logging is on.
        ''' </summary>
        Private Sub repairDuplicate(ByVal dupinfo As DuplicateInfo, ByVal iCount As Integer)
            '-------------- Anfang Tracing
            _tracer.funcIn("{0}. RecordID: {1}, Duplikate: {2}", iCount, dupinfo.RecordID, dupinfo.DSCount)
            Try

                If _bCompleteLog Then
                    LogInfo("{0}. RecordID: {1}, Duplikate: {2}", iCount, dupinfo.RecordID, dupinfo.DSCount)
                    LogInfo("-----------------------------------------------")
                End If

                ' A group is loaded only once, from the live DataSource, since the copy has no
                ' rows of that number left after removeDuplicates.
                If dupinfo.lstDuplicateDS Is Nothing Then
                    Using dmsDocList As New DMSDocumentList(DataSource)
                        dmsDocList.QueryDocuments({dupinfo.RecordID})
                        ' A count different from the search result is only logged; the group is
                        ' repaired with the rows that were loaded.
                        If dmsDocList.Count <> dupinfo.DSCount Then
                            LogError(String.Format("Es konnten nur {0} von {1} Duplikaten geladen werden!!!", dmsDocList.Count, dupinfo.DSCount))
                        End If
                        dupinfo.lstDuplicateDS = New List(Of DMSDocumentFields)
                        If dmsDocList.Count > 0 Then
                            dupinfo.lstDuplicateDS.AddRange(dmsDocList)
                        End If
                    End Using
                End If

                Dim idoc As DMSDocumentFields
                Dim jdoc As DMSDocumentFields
                Dim iCount2 As Integer
                Dim status As Long
                Dim sChanged As String = String.Empty
                ' Every later row is compared with every earlier one, so the first row always
                ' keeps its number; e.g. rows A, B, C of 42: B equals A gives -42, C differs from
                ' A gives 0, then C is compared with B and becomes -42 only if it equals B.
                For i = 0 To dupinfo.lstDuplicateDS.Count - 1
                    idoc = dupinfo.lstDuplicateDS.ElementAt(i)
                    For j = i + 1 To dupinfo.lstDuplicateDS.Count - 1
                        jdoc = dupinfo.lstDuplicateDS.ElementAt(j)
                        ' Rows already marked negative are not checked again, so a dropped row
                        ' keeps its mark.
                        If jdoc.RecordID >= 0 Then
                            checkCase(dupinfo.RecordID, idoc, jdoc)
                        End If
                    Next
                Next

                iCount2 = 1
                For Each _duplicatedDocumentFields In dupinfo.lstDuplicateDS

                    'bei der abfrage verlief zuerst aus irgendeinem grund der status negativ, dann aber positiv...
                    'von daher wird hier die negativ kennzeichnung ignoriert
                    status = _duplicatedDocumentFields.DataSourceDependentProperty_Long("Status")
                    ' Zero means new number (+), positive means original number (*), negative
                    ' means dropped (-); dropped rows are also counted as case 1.
                    If _duplicatedDocumentFields.RecordID = 0 Then
                        _iDSRepaired += 1
                        _iDSCase2 += 1
                        sChanged = "+"
                    ElseIf _duplicatedDocumentFields.RecordID > 0 Then
                        _iDSRepaired += 1
                        _iDSCase1 += 1
                        sChanged = "*"
                    Else
                        _iDSDeleted += 1
                        _iDSCase1 += 1
                        sChanged = "-"
                    End If

                    If _bCompleteLog Then
                        LogInfo("{0}{1}. UO: {2}, Parent: {3}, Pool: {4}, Akte: {5}, BM: {6}, Status: {7}, WebAkte: {8}, Org: {9}, File: {10}, Vorschau: {11}, DokStatus: {12}, DKS: {13}",
                                sChanged, iCount2, _duplicatedDocumentFields.OrdnerID.RAToInteger, _duplicatedDocumentFields.ParentDocRecordID, _duplicatedDocumentFields.PoolPath, _duplicatedDocumentFields.Aktennummer, _duplicatedDocumentFields.Bemerkung, status, _duplicatedDocumentFields.WebAkte,
                                _duplicatedDocumentFields.DateinameOrg, _duplicatedDocumentFields.Dateiname, _duplicatedDocumentFields.DateinameDruck, _duplicatedDocumentFields.BearbeitungStatus, _duplicatedDocumentFields.DKSVonAn)
                    End If

                    iCount2 += 1
                Next

            Catch ex As Exception
                LogError(ex)
            End Try
            _tracer.funcOut("RecordID: {0} ", dupinfo.RecordID)

        End Sub

        ''' <summary>
        ''' Repoints attachments, selected entries and WebAkte nodes from the old group number to
        ''' the number of a row saved as new; exceptions from the three checks are caught here and
        ''' end the method.
        ''' </summary>
        Private Function checkDocReferences(ByVal dsTarget As DMSDocumentSource_MDB, ByVal resavedDoc As DMSDocumentFields, ByVal dupinfo As DuplicateInfo) As Boolean
            Dim bRet As Boolean = False
            Try

                'hier refenerzen prüfen und korrigieren!
                '1. alle Kinddokumente sammeln und ParentDoc anpassen
                bRet = checkAttachmentReferences(dsTarget, resavedDoc, dupinfo)

                'prüfen, ob eine Verfügung dazugehört; gab es nicht mehr eine andere Verfügung; dann status ändern
                bRet = bRet And checkVerfReferences(dsTarget, resavedDoc, dupinfo)

                'eine eventuell vorhandene WebAkte anpassen
                bRet = checkWebAkteReferences(dsTarget, resavedDoc, dupinfo)

            Catch ex As Exception

            End Try
            Return bRet
        End Function

        ''' <summary>
        ''' Finds in the live database the child rows whose ParentDoc is the old number, within the
        ''' same file, pool and folder, and in the target sets their ParentDoc to the new number.
        ''' </summary>
        Private Function checkAttachmentReferences(ByVal dsTarget As DMSDocumentSource_MDB, ByVal resavedDoc As DMSDocumentFields, ByVal dupinfo As DuplicateInfo) As Boolean
            Dim bRet As Boolean = False
            Dim bDoCorrect As Boolean = False
            '-------------- Anfang Tracing
            _tracer.funcIn("Ursprung: {0}, Neu: {1}", dupinfo.RecordID, resavedDoc.RecordID)
            Try

                ' File number, year, sub-file, folder and old number are formatted into the text,
                ' and the pool goes in as the @Pool parameter.
                Dim Q = String.Format(
                    "SELECT Nr FROM tblElo_AktenArchiv " _
                    & "WHERE AktenNr={0} AND Jahrgang={1} AND UAkte={2} AND Pool=@Pool AND IDNode={3} AND ParentDoc={4}",
                    resavedDoc.Akte.Nummer, resavedDoc.Akte.Jahrgang2, resavedDoc.Akte.UnterAkte, resavedDoc.OrdnerID.RAToInteger, dupinfo.RecordID)
                Dim lKidListRecIDs As New List(Of Integer)

                Using cmdCreator As Global.galvolin.bu.dms.Data.DataSources.SQL.IConnectionCreator = _dataSource.CreatConnectionCreator
                    Using dbCmd As DbCommand = cmdCreator.CreateCommand
                        dbCmd.CommandType = CommandType.Text
                        dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
                        dbCmd.CommandText = Q
                        ' The pool is stored in its short form, so the full PoolPath is converted
                        ' before the lookup.
                        CommandBuilder.AddParameter(dbCmd, "@Pool", Main.GetShortPool(resavedDoc.PoolPath))

                        Using dbReader As DbDataReader = dbCmd.ExecuteReader

                            Do While dbReader.Read
                                lKidListRecIDs.Add(CType(dbReader("Nr"), Integer))
                            Loop

                        End Using
                    End Using

                    ' All children are moved in one update inside the target's transaction; with
                    ' no children nothing is written and the result is still True.
                    If lKidListRecIDs.Count > 0 Then
                        Dim _sKidList = String.Join(",", lKidListRecIDs)
                        Dim _sKidQuery = String.Format(
                            "UPDATE tblElo_AktenArchiv SET ParentDoc={0} " _
                            & "WHERE Nr in ({1})", resavedDoc.RecordID, _sKidList)

                        Using dbCmd As DbCommand = dsTarget.Connection.CreateCommand()

                            dbCmd.CommandType = CommandType.Text
                            dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
                            dbCmd.Transaction = dsTarget.m_Transaction

                            dbCmd.CommandText = _sKidQuery

                            If Not _bSimulation Then dbCmd.ExecuteNonQuery()
                            bDoCorrect = True
                            If _bCompleteLog Then LogInfo("   ° Anlagen: Referenzen von {0} Kinddokument/en von {1} auf {2} geändert", lKidListRecIDs.Count, dupinfo.RecordID, resavedDoc.RecordID)
                        End Using
                    Else
                        If _bCompleteLog Then LogInfo("   ° Keine Anlagen")
                    End If

                    bRet = True
                End Using
            Catch ex As Exception
                LogError(ex)
                ' The exception is logged and rethrown, so checkDocReferences catches it.
                Throw
            End Try
            _tracer.funcOut("Ursprung: {0}, Neu: {1} --> Korrigiert: {2}", dupinfo.RecordID, resavedDoc.RecordID, bDoCorrect)
            Return bRet
        End Function

        ''' <summary>
        ''' A negative status marks a selected document; the selected entries move to the new number
        ''' only if no other kept row of the group is also selected.
        ''' </summary>
        Private Function checkVerfReferences(ByVal dsTarget As DMSDocumentSource_MDB, ByVal resavedDoc As DMSDocumentFields, ByVal dupinfo As DuplicateInfo) As Boolean
            Dim bRet As Boolean = False
            Dim bDoCorrect As Boolean = False
            '-------------- Anfang Tracing
            _tracer.funcIn("Ursprung: {0}, Neu: {1}", dupinfo.RecordID, resavedDoc.RecordID)
            Try

                'zuerst prüfen, ob der übergebene DS für die Verfügung relevant ist.
                ' - wenn nicht verfügt, dann alles okay
                ' - wenn verfügt, dann prüfen, ob es nicht schon eine verfügte Version gibt
                ' ---- wenn bereits eine verfügte Version gibt, dann kein Update der VerfügungsTabellen nötig
                ' ---- wenn es keine verfügte Version gibt, dann resavedDoc als verfügte Version markieren und ID-Referenzen ändern
                Dim bIsSelected = False
                ' Only the sign is used; a status below zero counts as selected.
                Dim docStatus As Long = resavedDoc.DataSourceDependentProperty_Long("Status")
                bIsSelected = docStatus < 0

                Dim bAnotherSelected = False
                If bIsSelected Then
                    'direkt alle dupinfo.lstDuplicateDS per Reference durchgehen und prüfen,
                    For Each verfKandidaten In dupinfo.lstDuplicateDS
                        ' Rows without a positive number and the saved row itself are skipped, so
                        ' only other kept rows can count as already selected.
                        If Not (verfKandidaten.RecordID > 0) OrElse verfKandidaten.RecordID = resavedDoc.RecordID Then Continue For
                        docStatus = verfKandidaten.DataSourceDependentProperty_Long("Status")
                        If docStatus < 0 Then
                            'hier verfügt, also break 
                            bAnotherSelected = True
                            Exit For
                        End If
                    Next
                End If
                If bIsSelected Then
                    If Not bAnotherSelected Then
                        ' Only entries with Art below 1000 that point to the old number are moved
                        ' to the new one.
                        Dim query = String.Format(
                            "UPDATE tblElo_Verfuegt SET DokumentID={0} " _
                            & "WHERE Art<1000 AND DokumentID={1}",
                            resavedDoc.RecordID, dupinfo.RecordID)

                        Using dbCmd As DbCommand = dsTarget.Connection.CreateCommand()

                            dbCmd.CommandType = CommandType.Text
                            dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
                            dbCmd.Transaction = dsTarget.m_Transaction

                            dbCmd.CommandText = query

                            If Not _bSimulation Then dbCmd.ExecuteNonQuery()
                            bDoCorrect = True
                            If _bCompleteLog Then LogInfo("   ° Verfügungen: Referenzen der Verfügung/en von {0} auf {1} geändert", dupinfo.RecordID, resavedDoc.RecordID)
                        End Using
                    Else
                        ' docStatus here is the value read from the other selected row found in
                        ' the loop, made positive and stored on the saved row, which then no
                        ' longer counts as selected.
                        resavedDoc.DataSourceDependentProperty_Long("Status") = Math.Abs(docStatus)
                        If Not _bSimulation Then
                            dsTarget.SaveDMSFieldValues(resavedDoc)
                        End If
                        If _bCompleteLog Then LogInfo("   ° Aus dem Postkorb genommen und Status korrigiert!!!")
                    End If
                Else
                    If _bCompleteLog Then LogInfo("   ° Nicht im Postkorb")
                End If
                bRet = True
            Catch ex As Exception
                LogError(ex)
                Throw
            End Try
            _tracer.funcOut("Ursprung: {0}, Neu: {1} --> Korrigiert: {2}", dupinfo.RecordID, resavedDoc.RecordID, bDoCorrect)
            Return bRet
        End Function

        ''' <summary>
        ''' If the saved row claims a WebAkte, looks up the file's root node and a node entry for
        ''' the old number in the live database; with one, the node moves to the new number,
        ''' otherwise the row's WebAkte is reset.
        ''' </summary>
        Private Function checkWebAkteReferences(ByVal dsTarget As DMSDocumentSource_MDB, ByVal resavedDoc As DMSDocumentFields, ByVal dupinfo As DuplicateInfo) As Boolean
            Dim bRet As Boolean = False
            Dim bDoCorrect As Boolean = False

            '-------------- Anfang Tracing
            _tracer.funcIn("Ursprung: {0}, Neu: {1}", dupinfo.RecordID, resavedDoc.RecordID)
            Dim cmdReader As Global.galvolin.bu.dms.Data.DataSources.SQL.IConnectionCreator = Nothing
            Try
                Dim bHasWebAkte = False
                bHasWebAkte = resavedDoc.WebAkte <> DMSDocumentFields.StatusWebAkte.Keine

                Dim query As String
                Dim iRootNodeID As Integer = 0
                Dim bNoWebakte As Boolean = False

                ' Reads come from the live database through this creator, which the Finally
                ' disposes; writes go to dsTarget.
                cmdReader = _dataSource.CreatConnectionCreator

                'Zuerst zu prüfen: wenn resavedDoc eine WebAkte hatte, dann prüfen, ob der Duplikatssatz, aus dem resavedDoc erzeugt wurde, eine NodeID >= 0 hatte
                If bHasWebAkte Then
                    ' The flags start as "no WebAkte" and become "has WebAkte" only if a matching
                    ' node row turns up below.
                    bHasWebAkte = False
                    bNoWebakte = True
                    query = String.Format(
                        "SELECT NodeID FROM tblElo__WebOfficeAkten " _
                        & "WHERE AktenNr={0} AND Jahrgang={1} AND UAkte={2} AND Pool={3}",
                        resavedDoc.Akte.Nummer, resavedDoc.Akte.Jahrgang2, resavedDoc.Akte.UnterAkte, Main.GetShortPool(resavedDoc.PoolPath))

                    Using dbCmd As DbCommand = cmdReader.CreateCommand
                        dbCmd.CommandType = CommandType.Text
                        dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
                        dbCmd.CommandText = query

                        Using dbReader As DbDataReader = dbCmd.ExecuteReader

                            Do While dbReader.Read
                                ' With several rows the last one read decides the root node; no
                                ' row leaves 0.
                                iRootNodeID = CType(dbReader("NodeID"), Integer)
                            Loop

                        End Using
                    End Using

                    ' Without a positive root node the node table is not searched, and the saved
                    ' row is treated as having no WebAkte.
                    If iRootNodeID > 0 Then
                        'die Oberknoten weiss => WebAkte-Dok.Beziehung prüfen
                        query = String.Format(
                            "SELECT DokumentID FROM tblElo__Knoten " _
                            & "WHERE AktenNr={0} AND Jahrgang={1} AND UAkte={2} AND RootNodeID={3} AND DokumentID={4}",
                            resavedDoc.Akte.Nummer, resavedDoc.Akte.Jahrgang2, resavedDoc.Akte.UnterAkte, iRootNodeID, dupinfo.RecordID)

                        Using dbCmd As DbCommand = cmdReader.CreateCommand
                            dbCmd.CommandType = CommandType.Text
                            dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
                            dbCmd.CommandText = query

                            Using dbReader As DbDataReader = dbCmd.ExecuteReader

                                Do While dbReader.Read
                                    bHasWebAkte = True
                                    bNoWebakte = False
                                Loop

                            End Using

                        End Using
                    End If

                End If

                ' Moves the node entry from the old to the new number within the same file and
                ' root node, inside the target's transaction.
                If bHasWebAkte Then
                    query = String.Format(
                        "UPDATE tblElo__Knoten SET DokumentID={0} " _
                        & "WHERE AktenNr={1} AND Jahrgang={2} AND UAkte={3} AND RootNodeID={4} AND DokumentID={5}",
                        resavedDoc.RecordID, resavedDoc.Akte.Nummer, resavedDoc.Akte.Jahrgang2, resavedDoc.Akte.UnterAkte, iRootNodeID, dupinfo.RecordID)

                    Using dbCmd As DbCommand = dsTarget.Connection.CreateCommand()

                        dbCmd.CommandType = CommandType.Text
                        dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
                        dbCmd.Transaction = dsTarget.m_Transaction

                        dbCmd.CommandText = query

                        If Not _bSimulation Then dbCmd.ExecuteNonQuery()
                        bDoCorrect = True
                        If _bCompleteLog Then LogInfo("   ° WebAkte: Referenzen der WebAkte von {0} auf {1} geändert", dupinfo.RecordID, resavedDoc.RecordID)
                    End Using
                ElseIf bNoWebakte Then
                    'keine WebAkte: (dh iRootNodeID=0) Status des DS auf 0 zurücksetzen!
                    'somit wird u.a. verhindert, dass ein Dokument ohne WebAktenObjekt im Papierkorb liegt - wg. dem negativen Status!
                    resavedDoc.WebAkte = DMSDocumentFields.StatusWebAkte.Keine
                    ' Reached only when the row claimed a WebAkte but no root node or node entry
                    ' was found; WebAkte was set to Keine just above and is saved.
                    If Not _bSimulation Then
                        dsTarget.SaveDMSFieldValues(resavedDoc)
                    End If
                    If _bCompleteLog Then LogInfo("   ° Keine WebAkte und Status korrigiert!!!")
                Else
                    If _bCompleteLog Then LogInfo("   ° Keine WebAkte")
                End If

                bRet = True
            Catch ex As Exception
                LogError(ex)
                Throw
            Finally
                If cmdReader IsNot Nothing Then
                    cmdReader.Dispose()
                End If
            End Try
            _tracer.funcOut("Ursprung: {0}, Neu: {1} --> Korrigiert: {2}", dupinfo.RecordID, resavedDoc.RecordID, bDoCorrect)
            Return bRet
        End Function

        ''' <summary>
        ''' Lists groups in which at least two kept rows share a file name (case-insensitive) and
        ''' returns True if it wrote such a group to the given logger.
        ''' </summary>
        Private Function summaryAnalyzeSpecialCases_1(logger As log4net.ILog, dupinfo As DuplicateInfo, iCount As Integer) As Boolean
            Dim bRet As Boolean = False
            '-------------- Anfang Tracing
            _tracer.funcIn("{0}. RecordID: {1}, Duplikate: {2}", iCount, dupinfo.RecordID, dupinfo.DSCount)
            Try

                Dim newlist As New List(Of DMSDocumentFields)
                For Each docFields In dupinfo.lstDuplicateDS
                    ' Rows marked negative were dropped and do not take part.
                    If docFields.RecordID < 0 Then Continue For

                    ' The first kept row starts the list, and each further row is added only if
                    ' its file name matches a row already listed; with names a, b, A only the two
                    ' 'a' rows are listed.
                    If newlist.Count > 0 Then
                        Dim bFoundFName As Boolean = False
                        For Each existDSFields In newlist
                            If docFields.Dateiname.Equals(existDSFields.Dateiname, StringComparison.CurrentCultureIgnoreCase) Then
                                bFoundFName = True
                                Exit For
                            End If
                        Next
                        If bFoundFName Then
                            newlist.Add(docFields)
                        End If
                    Else
                        newlist.Add(docFields)
                    End If
                Next

                Dim sChanged As String = String.Empty

                If newlist.Count > 1 Then
                    bRet = True
                    ' The caller passes the number of groups reported so far, so numbering starts
                    ' at 1.
                    LogInfo(logger, "{0}. UrsprungRecID: {1}, Duplikate: {2}", iCount + 1, dupinfo.RecordID, dupinfo.DSCount)

                    Dim status As Long
                    Dim iCount2 As Integer = 1
                    For Each _duplicatedDocumentFields In newlist
                        sChanged = String.Empty
                        'bei der abfrage verlief zuerst aus irgendeinem grund der status negativ, dann aber positiv...
                        'von daher wird hier die negativ kennzeichnung ignoriert
                        status = _duplicatedDocumentFields.DataSourceDependentProperty_Long("Status")
                        ' A '*' marks the row that still carries the group number, '+' any row now
                        ' carrying a different number.
                        If _duplicatedDocumentFields.RecordID = dupinfo.RecordID Then
                            sChanged = "*"
                        Else
                            sChanged = "+"
                        End If

                        LogInfo(logger, "{0}{1}. RecID: {2}, UO: {3}, Parent: {4}, Pool: {5}, Akte: {6}, BM: {7}, Status: {8}, WebAkte: {9}, Org: {10}, File: {11}, Vorschau: {12}, DokStatus: {13}, DKS: {14}",
                                  sChanged, iCount2, _duplicatedDocumentFields.RecordID, _duplicatedDocumentFields.OrdnerID.RAToInteger, _duplicatedDocumentFields.ParentDocRecordID, _duplicatedDocumentFields.PoolPath, _duplicatedDocumentFields.Aktennummer, _duplicatedDocumentFields.Bemerkung, status, _duplicatedDocumentFields.WebAkte,
                                  _duplicatedDocumentFields.DateinameOrg, _duplicatedDocumentFields.Dateiname, _duplicatedDocumentFields.DateinameDruck, _duplicatedDocumentFields.BearbeitungStatus, _duplicatedDocumentFields.DKSVonAn)

                        iCount2 += 1
                    Next
                End If
            Catch ex As Exception
                LogError(ex)
            End Try
            _tracer.funcOut("RecordID: {0} ", dupinfo.RecordID)
            Return bRet
        End Function

        ''' <summary>
        ''' Each helper writes to the given log only when it exists and always writes to the tracer,
        ''' so messages survive a failed log creation.
        ''' </summary>
        Private Sub LogInfo(message As String)
            If _logger IsNot Nothing Then
                _logger.Info(message)
            End If
            _tracer.logInfo(message)
        End Sub
        ''' <summary>
        ''' Only this overload and the one with an explicit logger and format apply String.Format;
        ''' the single-string versions write braces as they are.
        ''' </summary>
        Private Sub LogInfo(format As String, ParamArray parameters() As Object)
            Dim message = String.Format(format, parameters)
            If _logger IsNot Nothing Then
                _logger.Info(message)
            End If
            _tracer.logInfo(message)
        End Sub

        ''' <summary>
        ''' Used with _specialCasesLogger; once summarySpecialCases_1 sets that field to Nothing,
        ''' these calls reach only the tracer.
        ''' </summary>
        Private Sub LogInfo(logger As log4net.ILog, message As String)
            If logger IsNot Nothing Then
                logger.Info(message)
            End If
            _tracer.logInfo(message)
        End Sub
        Private Sub LogInfo(logger As log4net.ILog, format As String, ParamArray parameters() As Object)
            Dim message = String.Format(format, parameters)
            If logger IsNot Nothing Then
                logger.Info(message)
            End If
            _tracer.logInfo(message)
        End Sub

        ''' <summary>
        ''' Mirrors LogInfo for errors, once with a text and once with the exception itself.
        ''' </summary>
        Private Sub LogError(ByVal message As String)
            If _logger IsNot Nothing Then
                _logger.Error(message)
            End If
            _tracer.logErr(message)
        End Sub
        Private Sub LogError(ByVal ex As Exception)
            If _logger IsNot Nothing Then
                _logger.Error(ex)
            End If
            _tracer.logErr(ex)
        End Sub

    End Class
End Namespace
