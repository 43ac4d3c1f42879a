' Resets an electronic in-tray ("Postkorb") in a document database as a maintenance job, or only
' simulates the reset when a runtime setting asks for it. Invoke takes a multi-instance lock on
' the data source and resets the counters. DoWork then runs the steps in a fixed order: count
' in-tray documents, collect disposition rows with their file names, ask the user to confirm, back
' up the database file, flip negative document status values to positive, delete the disposition
' rows, delete their files, and delete EPKInfo files. Every step shares one ProgressEventArgs,
' reports through the Progress event and stops when a listener sets Cancel. Each step writes to a
' per-run log file, the tracer and the EWF protocol.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Windows.Forms
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.bu.dms.Data.DMSDocument
Imports galvolin.central.global.definitions.IMaintainance
Imports log4net
Imports galvolin.central.trace.utility
Imports galvolin.common.ramain
Imports SELVOLIO.Central.EWF.Protocol

Namespace Data.Maintainance.General
    <JobName("PostkorbReset")>
    Public Class PostkorbReset
        Implements IMaintainanceJob, IProgress, ISupportsEWFProtocolLog

        ''' <summary>
        ''' Holds one disposition row from tblElo_Verfuegt: its Nr key and its Dateiname. Step 2
        ''' fills these so that step 6 can still find the files after step 5 has deleted the rows.
        ''' </summary>
        Private Class VerfInfo
            Public Property RecordID As Integer
            Public Property VerfFile As String
        End Class

#Region "Member"
        ''' <summary>
        ''' Reason text exposed by WhyCannotExecute. It is set by checkCanExecute, by a failed lock,
        ''' or from an exception in Invoke or DoWork.
        ''' </summary>
        Private _reason As String
        Private _ds As DataSources.DMSDocumentDataSourceBase
        Private _dataSource As DataSources.DMSDocumentSource_SQL
        Private _logger As ILog
        Private _tracer As clsTraceNet
        ''' <summary>
        ''' Backing store for the Cancel property. CancelEventHandler also writes it when a
        ''' WaitingForLock listener cancels.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)
        ''' <summary>
        ''' _sLogFile holds the full path of this run's log. It is the cached name from _Logfile
        ''' combined with Tools.LogfilePath.
        ''' </summary>
        Private _sLogFile As String = String.Empty
        ''' <summary>
        ''' Log file name cached on first access to _Logfile. The backup file name is derived from
        ''' it, so createDBBackup and rollback on the same instance get the same backup name.
        ''' </summary>
        Private _sCurrentLogFile As String = String.Empty
        Private C_PROGRESS_MAX As Integer = 100
        Friend Const _NAME As String = "PostkorbReset"
        ''' <summary>
        ''' When True, queries and counts still run, but no file copy, UPDATE, DELETE or file delete
        ''' is executed. The "found" counters fill while the "deleted" counters stay 0.
        ''' </summary>
        Private _bSimulation As Boolean = False

        ''' <summary>
        ''' Disposition rows keyed by Nr. The dictionary is recreated in Invoke, filled in
        ''' countVerfuegungen, and read by deleteVerfuegungFiles, deleteEPKInfoFiles and rollback.
        ''' </summary>
        Private _dicVerfInfo As Dictionary(Of Integer, VerfInfo)
        Private _iDSCount As Integer
        Private _iVerfCount As Integer
        Private _iVerfFileCount As Integer
        Private _iEPKInfoFileCount As Integer
        Private _iVerfDeleted As Integer
        Private _iDSReseted As Integer
        Private _iVerfFileDeleted As Integer
        Private _iEPKInfoFileDeleted As Integer

        ''' <summary>
        ''' Builds the log file name lazily, once per instance. The format is the job name, then
        ''' day-month-year, then hour-minute-second-millisecond, joined by '#' and ending in ".log".
        ''' Later calls return the cached value, so every step of a run sees the same name.
        ''' </summary>
        Private ReadOnly Property _Logfile As String
            Get
                If String.IsNullOrEmpty(_sCurrentLogFile) Then
                    Dim dtNow As Date = Now

                    _sCurrentLogFile = String.Format("{0}#{1:00}-{2:00}-{3}#{4:00}-{5:00}-{6:00}-{7:0000}.log",
                           _NAME, dtNow.Day, dtNow.Month, dtNow.Year, dtNow.Hour, dtNow.Minute, dtNow.Second, dtNow.Millisecond)
                End If
                Return _sCurrentLogFile
            End Get
        End Property

        ''' <summary>
        ''' Relayed from the data source's SystemLock while Invoke waits for the multi-instance
        ''' lock. A listener can set e.Cancel, which is copied into Cancel.
        ''' </summary>
        Public Event WaitingForLock As CancelEventHandler
        Public Event Progress(ByVal obj As Object, ByVal remove As ProgressEventArgs) Implements IProgress.Progress
        Public Property EWFProtocol As EWFProtocol Implements ISupportsEWFProtocolLog.EWFProtocol

        ''' <summary>
        ''' Protocol instance created per job with the fixed arguments shown. LogToEWFProtocol
        ''' writes to it every time, whether or not an external EWFProtocol was assigned.
        ''' </summary>
        Protected Property EWFProtocolBen0 As New EWFProtocol(0, "", "E-Akte Wartung")

#End Region


        ''' <summary>
        ''' The constructor only stores the data source and decides simulation mode. _dataSource is
        ''' not assigned here; checkCanExecute assigns it from _ds.
        ''' </summary>
        Public Sub New(ByVal ds As DataSources.DMSDocumentDataSourceBase)
            ' Simulation is switched on when the runtime value RADat(684) contains either token
            ' "PKResetSimu" or "SupportEXSimu". The check is a plain substring test, so the token
            ' may appear anywhere in that value.
            If RARuntime.Instance.RADat(684).Contains("PKResetSimu") OrElse RARuntime.Instance.RADat(684).Contains("SupportEXSimu") Then
                _bSimulation = True
            End If

            _ds = ds
        End Sub

        ''' <summary>
        ''' Writes one protocol entry to EWFProtocolBen0 and, through the null-conditional call, to
        ''' EWFProtocol only when a caller has set it.
        ''' </summary>
        Protected Sub LogToEWFProtocol(infoText As String, Optional state As String = "", Optional source As String = "")
            EWFProtocolBen0.Write(DisplayName, source, String.Empty, infoText, state)
            EWFProtocol?.Write(DisplayName, source, String.Empty, infoText, state)
        End Sub

        ''' <summary>
        ''' Evaluating this property runs checkCanExecute, which also assigns _dataSource as a side
        ''' effect. Invoke relies on that assignment.
        ''' </summary>
        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return checkCanExecute()
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Postkorb zurücksetzen"
            End Get
        End Property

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
        ''' The job has no configurable properties. GetProperty returns Nothing for any name, and
        ''' SetProperty below ignores every value.
        ''' </summary>
        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        ''' <summary>
        ''' Cancellation flag stored in _Cancel. The steps check args.Cancel, which Progress
        ''' listeners set, rather than this property.
        ''' </summary>
        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set
                _Cancel.Value = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns _dataSource, which stays Nothing until checkCanExecute has copied _ds into it.
        ''' </summary>
        Public ReadOnly Property DataSource As DataSources.DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property
        ''' <summary>
        ''' Entry point behind Execute. It sets up tracing and the log file, then takes the
        ''' multi-instance lock and runs DoWork while the lock is held. _dataSource is only assigned
        ''' in checkCanExecute, so CanExecute must have been evaluated before Execute reaches the
        ''' AddHandler on _dataSource.SystemLock.
        ''' </summary>
        Private Function Invoke() As Boolean

            ' The tracer is created first because LogInfo and LogError call it without a null
            ' check, and every later step logs through them.
            _tracer = New clsTraceNet(_NAME)
            _sLogFile = Tools.LogfilePath.CombinePath(_Logfile)
            ' A failure to create the file logger is only traced. The run continues, and
            ' LogInfo/LogError then skip the file logger because _logger is Nothing.
            Try
                _logger = Logger.CreateLogger(_sLogFile)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try
            ' Lock database
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            ' Only when the lock is obtained do the Try block and its Finally run. Any Return
            ' inside the Try leaves through Finally, so the code after End If runs only when the
            ' lock was not obtained.
            If DataSource.SystemLock.SetMultiInstanceLock(60000) Then
                Try
                    If Not checkCanExecute() Then
                        Return False
                    End If

                    ' Counters and the disposition dictionary are reset for each run, so a second
                    ' Execute on the same instance does not add to the previous totals.
                    _iDSCount = 0
                    _iVerfCount = 0
                    _iVerfFileCount = 0
                    _iEPKInfoFileCount = 0
                    _iVerfDeleted = 0
                    _iDSReseted = 0
                    _iVerfFileDeleted = 0
                    _iEPKInfoFileDeleted = 0
                    _dicVerfInfo = New Dictionary(Of Integer, VerfInfo)
                    Return DoWork()

                Catch ex As Exception
                    ' An earlier, more specific reason is kept. The exception text is used only
                    ' when _reason is still empty.
                    LogError(ex)

                    If String.IsNullOrEmpty(_reason) Then
                        _reason = Tools.GetMessegesFromException(ex)
                    End If
                    Return False
                Finally
                    ' Runs on every exit from the Try, including the early False from
                    ' checkCanExecute. The lock is released and the relay handler detached so that
                    ' repeated runs do not attach it twice.
                    DataSource.SystemLock.ReleaseMultiInstanceLock()
                    RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
                End Try

            End If
            ' Reached only when SetMultiInstanceLock returned False, that is, when another
            ' maintenance run holds the database.
            _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt."
            Return False
        End Function

        ''' <summary>
        ''' Forwards the lock-wait notification to this job's own WaitingForLock listeners, then
        ''' copies their decision into Cancel.
        ''' </summary>
        Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Cancel = e.Cancel
        End Sub

        ''' <summary>
        ''' Runs the steps in order and stops at the first one that returns False, or when the user
        ''' declines. Every step receives the same args object, so ProgressCurrent carries over from
        ''' one step to the next. The Finally block always logs the result, raises a final progress
        ''' event, writes the summary and shows a closing message box, even after a failure or
        ''' cancellation.
        ''' </summary>
        Private Function DoWork() As Boolean
            Dim bSuc As Boolean = False
            Dim args As New ProgressEventArgs


            ' Initial range for the opening progress event. It is replaced before each phase; the
            ' value it holds at the end is what the final event reports as complete.
            Dim iProgressMax As Integer = 30

            _tracer.funcIn()

            Try

                If (_bSimulation = True) Then
                    LogInfo("***{0} start SIMULATION...", DisplayName)
                    LogToEWFProtocol($"Postkorbreset E-Akte-DB SIMULATION gestartet von {RARuntime.Instance.RABenutzer.lNummer}",, )

                Else
                    LogInfo("***{0} start...", DisplayName)
                    LogToEWFProtocol($"Postkorbreset E-Akte-DB gestartet von {RARuntime.Instance.RABenutzer.lNummer}",, )
                End If

                args.Cancel = False
                args.DMSDocumentFields = Nothing

                args.ProgressMax = iProgressMax
                args.ProgressCurrent = 0
                args.ProgressMin = 0
                args.InfoText = DisplayName
                RaiseEvent Progress(Me, args)

                '--------------------------------------------------------------
                '1. Start Anzahl des Postkorbes ermitteln
                '--------------------------------------------------------------
                Dim iMaxProgressSteps As Integer = 2
                ' With 2 steps the range is 2000. countPostkorbStatusOnDoc advances 4 × 250 = 1000
                ' and countVerfuegungen advances another 1000, ending at 2000.
                iProgressMax = 1000 * iMaxProgressSteps
                args.ProgressMax = iProgressMax
                args.ProgressCurrent = 0

                LogInfo("")
                LogInfo("##############################################################################################")
                ' Counts documents with Status < 0. The count is informational and also feeds the
                ' confirmation text and the progress range of the later steps.
                bSuc = countPostkorbStatusOnDoc(iMaxProgressSteps, args)
                If Not bSuc Then GoTo lExit

                '--------------------------------------------------------------
                '2. Start - Verfügungen zählen
                '--------------------------------------------------------------

                LogInfo("")
                LogInfo("##############################################################################################")
                ' Fills _dicVerfInfo before any row is deleted. Step 6 depends on these file names
                ' because the rows are gone after step 5.
                bSuc = countVerfuegungen(iMaxProgressSteps, args)
                If Not bSuc Then GoTo lExit

                If (bSuc) Then
                    ' The user is asked only when something was found. Answering No jumps to lExit
                    ' with bSuc still True, so the job reports success without changing anything.
                    ' When both counts are 0 no question is asked and the run continues.
                    If (_iDSCount > 0 OrElse _iVerfCount > 0) Then
                        If (RARuntime.Instance.RAMsgBoxEx($"Es wurden {_iDSCount} Postkorbdokumente mit {_iVerfCount} Verfügungen in der Datenbank gefunden. Soll der Postkorb zurückgesetzt werden?", MsgBoxStyle.YesNo, DisplayName) = MsgBoxResult.No) Then
                            GoTo lExit
                        End If
                    End If
                End If
                '--------------------------------------------------------------
                '3. Sichern der Datenbank
                '--------------------------------------------------------------
                iMaxProgressSteps = 5
                ' The range for the remaining five steps scales with the number of records found.
                ' Example: 10 documents and 15 dispositions give 25 × 5 × 1.6 = 200, so each step
                ' works with a share of 200 / 5 = 40. With both counts 0 the range is 0.
                iProgressMax = (_iDSCount + _iVerfCount) * iMaxProgressSteps * 1.6
                args.ProgressMax = iProgressMax
                args.ProgressCurrent = 0

                LogInfo("")
                LogInfo("##############################################################################################")
                ' The backup is taken before the first destructive step. A failed backup stops the
                ' run before any status value or row is changed.
                bSuc = createDBBackup(iMaxProgressSteps, args)
                If Not bSuc Then GoTo lExit

                '--------------------------------------------------------------
                '4. Start - Postkorbstatus an Dokumenten zurücksetzen
                '-------------------------------------------------------------
                LogInfo("")
                LogInfo("##############################################################################################")
                ' Documents are reset before the disposition rows are deleted. A failure here
                ' leaves the dispositions and their files untouched.
                bSuc = resetPostkorbStatusOnDoc(iMaxProgressSteps, args)
                If Not bSuc Then GoTo lExit

                '--------------------------------------------------------------
                '5. Start - Verfügungen löschen
                ' --------------------------------------------------------------
                LogInfo("")
                LogInfo("##############################################################################################")
                ' Deletes the rows whose names were collected in step 2. The files are removed
                ' only afterwards, in step 6.
                bSuc = resetVerfuegungen(iMaxProgressSteps, args)
                If Not bSuc Then GoTo lExit

                '--------------------------------------------------------------
                '6. Start - Verfügungensdateien löschen
                ' --------------------------------------------------------------
                LogInfo("")
                LogInfo("##############################################################################################")
                ' Works from _dicVerfInfo, not the database, because the rows were deleted in step
                ' 5.
                bSuc = deleteVerfuegungFiles(iMaxProgressSteps, args)
                If Not bSuc Then GoTo lExit

                '--------------------------------------------------------------
                '7. Start - EPKInfo-Dateien löschen
                ' --------------------------------------------------------------
                LogInfo("")
                LogInfo("##############################################################################################")
                ' This is the last step, so its result is the job's result. No GoTo is needed
                ' because lExit follows directly.
                bSuc = deleteEPKInfoFiles(iMaxProgressSteps, args)

' Target of every early exit inside the Try. Jumping here still runs the Finally block.
lExit:
            Catch ex As Exception
                LogError(ex)
                ' An unexpected exception sets _reason to its message and leaves bSuc as it was,
                ' normally False.
                _reason = ex.Message
            Finally

                ' The closing log and protocol entries report the counts found, not the counts
                ' changed. Those appear in summary.
                LogInfo("")
                If (_bSimulation = True) Then
                    LogInfo("***{0} SIMULATION ist abgeschlossen, Ergebnis: {1}", DisplayName, bSuc)
                    ' The state column receives the text "True" or "False" from bSuc.
                    LogToEWFProtocol($"Postkorbreset E-Akte-DB SIMULATION abgeschlossen: {_iDSCount} Dokumente mit {_iVerfCount} Verfügungen gefunden.", If(bSuc, True, False).ToString)
                Else
                    LogInfo("***{0} abgeschlossen, Ergebnis: {1}", DisplayName, bSuc)
                    LogToEWFProtocol($"Postkorbreset E-Akte-DB abgeschlossen: {_iDSCount} Dokumente mit {_iVerfCount} Verfügungen gefunden.", If(bSuc, True, False).ToString)
                End If

                args.InfoText = DisplayName & " abgeschlossen"
                ' Sets ProgressCurrent to the range currently in iProgressMax. After an early exit
                ' in steps 1–2 that is 2000; otherwise it is the scaled range computed for steps
                ' 3–7.
                args.ProgressCurrent = iProgressMax
                RaiseEvent Progress(Me, args)

                LogInfo("")
                LogInfo("##############################################################################################")
                ' Writes found and deleted totals from the shared counters. After an early exit,
                ' counters of steps that never ran stay 0.
                summary()

                ' Shown on every exit, including cancellation and a No answer, and points the user
                ' to _sLogFile.
                RARuntime.Instance.RAMsgBoxEx($"{DisplayName} ist abgeschlossen. Die Protokolldatei findet man unter: {_sLogFile}", DisplayName, MessageBoxButtons.OK)
            End Try

            _tracer.funcOut("{0}", bSuc)

            Return bSuc

        End Function

        ''' <summary>
        ''' Logs all counters in one block. Any exception is swallowed, so the rest of DoWork's
        ''' Finally still runs.
        ''' </summary>
        Private Sub summary()
            Try
                LogInfo("SUMMARY:")
                LogInfo("Insgesamt {0} Postkorbdokumente mit {1} Verfügungen gefunden", _iDSCount, _iVerfCount)
                LogInfo("{0} Postkorbdokumente zurückgesetzt", _iDSReseted)
                LogInfo("{0} Verfügungendatensätze gelöscht", _iVerfDeleted)
                LogInfo("{0} Zugehörige Verfügungsdateien gefunden und {1} gelöscht", _iVerfFileCount, _iVerfFileDeleted)
                LogInfo("{0} Postkorbinfo-Dateien gefunden und {1} gelöscht", _iEPKInfoFileCount, _iEPKInfoFileDeleted)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Copies the database file next to itself under a name derived from the log file. The copy
        ''' happens only for the file-based data source type and only outside simulation. Progress
        ''' advances by three thirds of this step's share: one before the copy and two after.
        ''' </summary>
        Private Function createDBBackup(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bSuc As Boolean = False


            _tracer.funcIn()

            Try
                LogInfo("*** Start - Datenbanksicherung...")

                Dim iStepCount As Integer = 3
                ' Stored as Integer, so the third is rounded. With ProgressMax 200 and 5 steps:
                ' (200 / 5) / 3 = 13.33 → 13, giving 13 + 26 = 39 instead of 40.
                Dim iProgressStep As Integer = (args.ProgressMax / maxProgressSteps) / iStepCount

                Dim sPhysicalDatabaseFile = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(DataSource.DatabaseName)

                ' The backup name replaces ".log" in the cached log name with "#" plus the
                ' database file name. It lands in the same archive directory as the database and
                ' overwrites an existing file of that name.
                Dim sDBBackupFileName = _Logfile.Replace(".log", "#" & DataSource.DatabaseName)
                Dim sPhysicalDBBackupFile = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(sDBBackupFileName)

                args.InfoText = "Datenbanksicherung"
                args.ProgressCurrent += iProgressStep
                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If

                ' Any other data source type, or a missing file, is logged as an SQL Server
                ' database and gets no file copy, yet the step still returns True.
                If TypeOf (DataSource) Is DataSources.DMSDocumentSource_MDB AndAlso IO.File.Exists(sPhysicalDatabaseFile) Then

                    ' In simulation the copy is skipped, but the same "copied" message is logged.
                    If Not _bSimulation Then
                        IO.File.Copy(sPhysicalDatabaseFile, sPhysicalDBBackupFile, True)
                    End If
                    LogInfo("Datenbank wurde nach {0} kopiert.", sPhysicalDBBackupFile)
                Else
                    LogInfo("SQL-Server Datenbank: keine Sicherung erstellt")
                End If

                args.ProgressCurrent += 2 * iProgressStep
                RaiseEvent Progress(Me, args)

                bSuc = True

            Catch ex As Exception
                LogError(ex)
            Finally
                LogInfo("*** Ende - Datenbanksicherung")
                _tracer.funcOut()
            End Try

            Return bSuc

        End Function
        ''' <summary>
        ''' Restores the database file from the backup created by createDBBackup, using its own
        ''' 0–100 progress range. If no disposition rows were collected, it only deletes the backup.
        ''' Otherwise it deletes the database file and copies the backup back over it.
        ''' </summary>
        Private Function rollback() As Boolean
            Dim bSuc As Boolean = False

            _tracer.funcIn()

            Try
                LogInfo("*** Start - Datenbank Wiederherstellung wegen Fehler...")
                Dim args As New ProgressEventArgs
                args.Cancel = False
                args.DMSDocumentFields = Nothing

                args.ProgressMax = 100
                args.ProgressCurrent = 0
                args.ProgressMin = 0
                args.InfoText = DisplayName
                RaiseEvent Progress(Me, args)

                Dim iStepCount As Integer = 3
                ' 100 / 3 rounds to 33, so the two advances reach 33 and then 99.
                Dim iProgressStep As Integer = args.ProgressMax / iStepCount

                Dim sPhysicalDatabaseFile = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(DataSource.DatabaseName)

                ' Same name derivation as in createDBBackup. Because _sCurrentLogFile is cached
                ' per instance, this finds the backup made earlier in the same run.
                Dim sDBBackupFileName = _Logfile.Replace(".log", $"#{DataSource.DatabaseName}")
                Dim sPhysicalDBBackupFile = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath(sDBBackupFileName)

                args.InfoText = "Datenbank wiederherstellen"
                args.ProgressCurrent += iProgressStep
                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If

                If Not _bSimulation Then
                    If IO.File.Exists(sPhysicalDBBackupFile) Then
                        Try
                            ' An empty or missing _dicVerfInfo is taken to mean no changes were
                            ' made, so the backup is removed instead of restored.
                            If (_dicVerfInfo Is Nothing OrElse _dicVerfInfo.Count = 0) Then

                                IO.File.Delete(sPhysicalDBBackupFile)
                                LogInfo("Keine Änderungen vorgenommen: Sicherung der Datenbank {0} wurde wieder gelöscht.", sPhysicalDBBackupFile)
                            Else
                                ' The live file is deleted before the copy. If the copy then
                                ' fails, the catch logs a request to restore the database manually
                                ' from the backup path.
                                IO.File.Delete(sPhysicalDatabaseFile)
                                IO.File.Copy(sPhysicalDBBackupFile, sPhysicalDatabaseFile, True)
                                LogInfo("Sicherung der Datenbank {0} wurde nach {1} zurück kopiert.", sPhysicalDBBackupFile, sPhysicalDatabaseFile)
                            End If

                            bSuc = True
                        Catch ex As Exception
                            LogError(ex)
                            LogInfo("{0} konnte nicht gelöscht werden. Bitte stellen die Datenbank aus {1} manuell wiederher!", sPhysicalDatabaseFile, sPhysicalDBBackupFile)
                        End Try
                    End If
                Else
                    LogInfo("SIMULATION: Sicherung der Datenbank {0} wurde nach {1} zurück kopiert.", sPhysicalDBBackupFile, sPhysicalDatabaseFile)
                End If
                args.ProgressCurrent += 2 * iProgressStep
                RaiseEvent Progress(Me, args)
            Catch ex As Exception
                LogError(ex)
            Finally
                LogInfo("*** Ende - Datenbank Wiederherstellung wegen Fehler")
            End Try
            _tracer.funcOut()
            Return bSuc
        End Function

        ''' <summary>
        ''' Counts documents whose Status is negative, which marks them as being in the in-tray. The
        ''' count goes into _iDSCount. Progress advances four equal sub-steps, and cancellation is
        ''' checked after each.
        ''' </summary>
        Private Function countPostkorbStatusOnDoc(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bSuc As Boolean = False

            _tracer.funcIn()

            Try
                LogInfo("*** Start - Anzahl der Postkorbdokumente ermitteln...")

                Dim iStepCount As Integer = 4
                ' First call in DoWork: (2000 / 2) / 4 = 250, so the sub-steps report 250, 500,
                ' 750 and 1000.
                Dim iProgressStep As Double = (args.ProgressMax / maxProgressSteps) / iStepCount
                Dim iProgress As Double = args.ProgressCurrent

                args.InfoText = "Anzahl der Postkorbdokumente ermitteln"
                iProgress += iProgressStep
                args.ProgressCurrent = iProgress
                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If
                _iDSCount = 0

                ' COUNT returns a single row. The loop below adds it to _iDSCount, which was set
                ' to 0 just above.
                Dim sSelect As String = "SELECT COUNT(Nr) as DSCount FROM tblElo_AktenArchiv WHERE Status < 0"

                Using conn As IConnectionCreator = _dataSource.CreatConnectionCreator()
                    Using cmd As DbCommand = conn.CreateCommand()
                        cmd.CommandText = sSelect
                        cmd.CommandType = CommandType.Text
                        cmd.CommandTimeout = Main.Settings.iCommandTimeout

                        iProgress += iProgressStep
                        args.ProgressCurrent = iProgress
                        RaiseEvent Progress(Me, args)

                        If args.Cancel Then
                            Return bSuc
                        End If

                        Using reader As DbDataReader = cmd.ExecuteReader()

                            iProgress += iProgressStep
                            args.ProgressCurrent = iProgress
                            RaiseEvent Progress(Me, args)
                            If args.Cancel Then
                                Return bSuc
                            End If

                            ' Rows from the data reader are summed into the shared counter. With
                            ' one COUNT row this simply copies the value.
                            While reader.Read()
                                _iDSCount += CInt(reader("DSCount"))
                            End While
                        End Using

                        iProgress += iProgressStep
                        args.ProgressCurrent = iProgress
                        RaiseEvent Progress(Me, args)
                        If args.Cancel Then
                            Return bSuc
                        End If
                    End Using
                End Using

                bSuc = True

                ' Reached only when no sub-step was cancelled; a cancelled sub-step returns False
                ' before this point.
                LogInfo("Es wurden insgesamt {0} Datensätze, die im Postkorb liegen, gefunden. (Nur zur Info)", _iDSCount)
            Catch ex As Exception
                LogError(ex)
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - Anzahl der Postkorbdokumente ermitteln!")
                Else
                    LogInfo("*** Ende - Anzahl der Postkorbdokumente ermitteln")
                End If
            End Try

            _tracer.funcOut()

            Return bSuc

        End Function

        ''' <summary>
        ''' Reads Nr and Dateiname of every disposition row in the Art range −499 to 999 into
        ''' _dicVerfInfo. It uses the same four-sub-step progress scheme, continuing from where step
        ''' 1 left off (1000 → 2000).
        ''' </summary>
        Private Function countVerfuegungen(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bSuc As Boolean = False

            _tracer.funcIn()

            Try
                LogInfo("*** Start - Anzahl der Verfügungen ermitteln...")

                Dim iStepCount As Integer = 4
                Dim iProgressStep As Double = (args.ProgressMax / maxProgressSteps) / iStepCount
                Dim iProgress As Double = args.ProgressCurrent

                args.InfoText = "Anzahl der Verfügungen ermitteln"
                iProgress += iProgressStep
                args.ProgressCurrent = iProgress
                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If
                _iVerfCount = 0

                ' The Art range must match the DELETE in resetVerfuegungen exactly, so that the
                ' rows collected here are the rows deleted there.
                Dim sSelect As String = "SELECT Nr, Dateiname FROM tblElo_Verfuegt WHERE Art>=-499 AND Art<1000"

                Using conn As IConnectionCreator = _dataSource.CreatConnectionCreator()
                    Using cmd As DbCommand = conn.CreateCommand()
                        cmd.CommandText = sSelect
                        cmd.CommandType = CommandType.Text
                        cmd.CommandTimeout = Main.Settings.iCommandTimeout

                        iProgress += iProgressStep
                        args.ProgressCurrent = iProgress
                        RaiseEvent Progress(Me, args)

                        If args.Cancel Then
                            Return bSuc
                        End If

                        Using reader As DbDataReader = cmd.ExecuteReader()

                            iProgress += iProgressStep
                            args.ProgressCurrent = iProgress
                            RaiseEvent Progress(Me, args)
                            If args.Cancel Then
                                Return bSuc
                            End If

                            While reader.Read()
                                Dim oVerf As New VerfInfo() With {
                                    .RecordID = CInt(reader("Nr")),
                                    .VerfFile = reader("Dateiname").ToString()
                                }

                                ' A repeated Nr is kept only once. _iVerfCount therefore counts
                                ' distinct keys; example: rows 5, 7, 5 give a count of 2.
                                If Not _dicVerfInfo.ContainsKey(oVerf.RecordID) Then
                                    _dicVerfInfo.Add(oVerf.RecordID, oVerf)
                                    _iVerfCount += 1
                                End If
                                oVerf = Nothing
                            End While
                        End Using

                        iProgress += iProgressStep
                        args.ProgressCurrent = iProgress
                        RaiseEvent Progress(Me, args)
                        If args.Cancel Then
                            Return bSuc
                        End If
                    End Using
                End Using

                bSuc = True

                LogInfo("Es wurden insgesamt {0} Verfügungen gefunden. (Nur zur Info)", _iVerfCount)
            Catch ex As Exception
                LogError(ex)
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - Anzahl der Verfügungen ermitteln!")
                Else
                    LogInfo("*** Ende - Anzahl der Verfügungen ermitteln")
                End If
            End Try

            Return bSuc

        End Function

        ''' <summary>
        ''' Turns every negative Status into its positive value, in batches of up to 100 rows, each
        ''' batch in its own transaction. Progress uses four sub-steps; the last two are added
        ''' together after the loop.
        ''' </summary>
        Private Function resetPostkorbStatusOnDoc(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bSuc As Boolean = False

            _tracer.funcIn()

            Try
                LogInfo("*** Start - Postkorbstatus an Dokumenten zurücksetzen...")

                Dim iStepCount As Integer = 4
                Dim iProgressStep As Double = (args.ProgressMax / maxProgressSteps) / iStepCount
                Dim iProgress As Double = args.ProgressCurrent

                args.InfoText = "Postkorbstatus an Dokumenten zurücksetzen"
                iProgress += iProgressStep
                args.ProgressCurrent = iProgress
                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If

                Using con = New WriteConnection(DataSource)
                    iProgress += iProgressStep
                    args.ProgressCurrent = iProgress
                    RaiseEvent Progress(Me, args)
                    If args.Cancel Then
                        Return bSuc
                    End If

                    Dim iAffectedRows As Integer
                    ' ABS makes the updated rows drop out of the "Status<0" subquery. That is why
                    ' repeating the same statement reaches the end: example: 250 rows give batches
                    ' of 100, 100, 50, then 0.
                    Dim sDelete As String = "UPDATE tblElo_AktenArchiv SET Status=ABS(Status) WHERE Nr in (SELECT TOP 100 Nr FROM tblElo_AktenArchiv WHERE Status<0)"

                    ' The loop ends when a batch affects no rows. In simulation iAffectedRows
                    ' stays 0, so the loop runs exactly once without executing anything.
                    Do
                        Try
                            iAffectedRows = 0

                            DataSource.BeginTransaction()

                            Using cmd = _dataSource.Connection.CreateCommand()
                                ' Raised once per batch without changing ProgressCurrent, so that
                                ' listeners get a cancel point between batches.
                                RaiseEvent Progress(Me, args)
                                If args.Cancel Then
                                    Return bSuc
                                End If

                                cmd.CommandType = CommandType.Text
                                cmd.CommandTimeout = Main.Settings.iCommandTimeout
                                ' The command is bound to the transaction that BeginTransaction
                                ' opened on the data source, so each batch commits on its own.
                                cmd.Transaction = _dataSource.m_Transaction

                                cmd.CommandText = sDelete

                                If Not _bSimulation Then
                                    iAffectedRows = cmd.ExecuteNonQuery()
                                End If
                            End Using
                        Finally
                            ' Commit runs in Finally, so a batch is committed even when the loop
                            ' is left by cancellation or an exception. Batches finished before a
                            ' failure stay applied.
                            DataSource.Commit()
                        End Try
                    Loop While iAffectedRows <> 0

                    iProgress += iProgressStep
                    iProgress += iProgressStep
                    args.ProgressCurrent = iProgress
                    RaiseEvent Progress(Me, args)
                    If args.Cancel Then
                        Return bSuc
                    End If
                End Using
                bSuc = True

                ' Reports _iDSCount from step 1, not the sum of affected rows. In simulation the
                ' same number is logged even though nothing changed.
                LogInfo("Postkorbstatus an {0} Datensätzen wurde entfernt.", _iDSCount)

            Catch ex As Exception
                LogError(ex)
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - Postkorbstatus an Dokumenten zurücksetzen!")
                Else
                    LogInfo("*** Ende - Postkorbstatus an Dokumenten zurücksetzen")

                End If
            End Try

            _tracer.funcOut()

            Return bSuc

        End Function
        ''' <summary>
        ''' Deletes the disposition rows in the Art range collected in step 2, using the same
        ''' batching, transaction and cancellation pattern as resetPostkorbStatusOnDoc.
        ''' </summary>
        Private Function resetVerfuegungen(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bSuc As Boolean = False

            _tracer.funcIn()

            Try
                LogInfo("*** Start - Verfügungen löschen...")

                Dim iStepCount As Integer = 4
                Dim iProgressStep As Double = (args.ProgressMax / maxProgressSteps) / iStepCount
                Dim iProgress As Double = args.ProgressCurrent

                args.InfoText = "Verfügungen löschen"
                iProgress += iProgressStep
                args.ProgressCurrent = iProgress
                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If

                Using con = New WriteConnection(DataSource)
                    iProgress += iProgressStep
                    args.ProgressCurrent = iProgress
                    RaiseEvent Progress(Me, args)
                    If args.Cancel Then
                        Return bSuc
                    End If

                    Dim iAffectedRows As Integer
                    ' Deleted rows leave the subquery, so each pass takes the next up to 100 rows
                    ' until a pass deletes nothing.
                    Dim sDelete As String = "DELETE FROM tblElo_Verfuegt WHERE Nr in (SELECT TOP 100 Nr FROM tblElo_Verfuegt WHERE Art>=-499 AND Art<1000)"

                    Do
                        Try
                            iAffectedRows = 0

                            DataSource.BeginTransaction()

                            Using cmd = _dataSource.Connection.CreateCommand()
                                RaiseEvent Progress(Me, args)
                                If args.Cancel Then
                                    Return bSuc
                                End If

                                cmd.CommandType = CommandType.Text
                                cmd.CommandTimeout = Main.Settings.iCommandTimeout
                                cmd.Transaction = _dataSource.m_Transaction

                                cmd.CommandText = sDelete

                                ' Skipped in simulation; iAffectedRows then stays 0 and the loop
                                ' ends after one pass.
                                If Not _bSimulation Then
                                    iAffectedRows = cmd.ExecuteNonQuery()
                                End If
                            End Using
                        Finally
                            DataSource.Commit()
                        End Try
                    Loop While iAffectedRows <> 0

                    iProgress += iProgressStep
                    iProgress += iProgressStep
                    args.ProgressCurrent = iProgress
                    RaiseEvent Progress(Me, args)
                    If args.Cancel Then
                        Return bSuc
                    End If
                End Using
                bSuc = True

                ' Reports the distinct count from step 2 rather than the rows returned by
                ' ExecuteNonQuery.
                LogInfo("Es wurden {0} Verfügungsdatensätze gelöscht.", _iVerfCount)

            Catch ex As Exception
                LogError(ex)
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - Verfügungen löschen!")
                Else
                    LogInfo("*** Ende - Verfügungen löschen")

                End If
            End Try

            _tracer.funcOut()

            Return bSuc

        End Function

        ''' <summary>
        ''' Deletes the file of each collected disposition from the "verf" subdirectory of the
        ''' archive. One progress increment is made per entry, plus an initial one. A failure on one
        ''' file is logged and the loop moves on, so the step still returns True.
        ''' </summary>
        Private Function deleteVerfuegungFiles(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bSuc As Boolean = False

            _tracer.funcIn()

            Try
                LogInfo("*** Start - Verfügungensdateien löschen...")

                Dim iVerfCount As Integer = _dicVerfInfo.Count()
                ' The step's share is divided by the number of entries. Example: share 40 with 20
                ' entries gives 2 per file.
                Dim iProgressStep As Double = (args.ProgressMax / maxProgressSteps) / iVerfCount
                Dim iProgress As Double = args.ProgressCurrent

                args.InfoText = "Verfügungensdateien löschen"
                iProgress += iProgressStep
                args.ProgressCurrent = iProgress
                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If

                _iVerfFileCount = 0
                _iVerfFileDeleted = 0

                ' All disposition files are resolved relative to this one directory; only the bare
                ' Dateiname from the row is appended.
                Dim dirVerf As String = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath("verf")

                For Each oVerf As VerfInfo In _dicVerfInfo.Values
                    Try
                        iProgress += iProgressStep
                        args.ProgressCurrent = iProgress
                        RaiseEvent Progress(Me, args)
                        If args.Cancel Then
                            Return bSuc
                        End If

                        Dim sPhysicalVerfFile As String

                        ' Names that are empty or contain '?' are skipped. Files that do not exist
                        ' are skipped without counting, so _iVerfFileCount counts existing files
                        ' only.
                        If Not String.IsNullOrEmpty(oVerf.VerfFile) AndAlso Not oVerf.VerfFile.Contains("?") Then
                            sPhysicalVerfFile = dirVerf.CombinePath(oVerf.VerfFile)

                            If IO.File.Exists(sPhysicalVerfFile) Then
                                _iVerfFileCount += 1
                                If Not _bSimulation Then
                                    ' Original löschen
                                    IO.File.Delete(sPhysicalVerfFile)
                                    _iVerfFileDeleted += 1
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' The error is logged per file and the loop continues with the next entry.
                        LogError(ex)
                    End Try
                Next


                ' Set even if individual deletions failed. Their number shows as the gap between
                ' the found and deleted counts.
                bSuc = True

                LogInfo("Es wurden {0} von {1} Verfügungsdateien gelöscht.", _iVerfFileDeleted, _iVerfFileCount)

            Catch ex As Exception
                LogError(ex)
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - Verfügungensdateien löschen!")
                Else
                    LogInfo("*** Ende - Verfügungensdateien löschen")

                End If
            End Try

            _tracer.funcOut()

            Return bSuc

        End Function

        ''' <summary>
        ''' Deletes every file in the "EPostkorb" subdirectory of the archive that matches the
        ''' EPKInfo wildcard pattern. Unlike step 6 it does not depend on the database; the file
        ''' list comes straight from the directory.
        ''' </summary>
        Private Function deleteEPKInfoFiles(ByVal maxProgressSteps As Integer, ByVal args As ProgressEventArgs) As Boolean
            Dim bSuc As Boolean = False

            _tracer.funcIn()

            Try
                LogInfo("*** Start - EPKInfo-Dateien löschen...")


                Dim iVerfCount As Integer = _dicVerfInfo.Count()
                Dim iProgressStep As Double = args.ProgressMax / maxProgressSteps
                Dim iProgressMiniStep As Double = iProgressStep / iVerfCount
                Dim iProgress As Double = args.ProgressCurrent

                _iEPKInfoFileCount = 0
                _iEPKInfoFileDeleted = 0
                Dim aFiles() As String = Nothing

                Dim dirEpkInfo As String = DataSource.DMSArchivPath.CombinePath(DataSource.DataArchivRelativeSubDir).CombinePath("EPostkorb")
                If IO.Directory.Exists(dirEpkInfo) Then
                    ' The '?' wildcards in Directory.GetFiles allow up to three more characters
                    ' after "EPKInfo". The number of files returned is the found count.
                    aFiles = IO.Directory.GetFiles(dirEpkInfo, "EPKInfo???")
                    _iEPKInfoFileCount = aFiles.Count
                End If

                ' A missing directory or no matching files counts as success. Progress advances by
                ' the whole step share in one go.
                If aFiles Is Nothing OrElse aFiles.Length = 0 Then
                    LogInfo("Es wurden keine EPKInfo-Dateien gefunden.")
                    args.InfoText = "EPKInfo-Dateien löschen"
                    args.ProgressCurrent += CInt(iProgressStep)
                    RaiseEvent Progress(Me, args)
                    Return True
                End If


                ' The first estimate, based on the disposition count, is replaced by one based on
                ' the file count. Example: share 40 and 8 files give 5 per file.
                iVerfCount = _iEPKInfoFileCount
                iProgressStep = args.ProgressMax / maxProgressSteps
                iProgressMiniStep = iProgressStep / iVerfCount

                args.InfoText = "EPKInfo-Dateien löschen"
                iProgress += iProgressMiniStep
                args.ProgressCurrent = iProgress

                RaiseEvent Progress(Me, args)
                If args.Cancel Then
                    Return bSuc
                End If

                For Each sEPKInfoFile As String In aFiles
                    Try
                        iProgress += iProgressMiniStep
                        args.ProgressCurrent = iProgress
                        RaiseEvent Progress(Me, args)
                        If args.Cancel Then
                            Return bSuc
                        End If

                        Dim sPhysicalEpkInfoFile As String = sEPKInfoFile

                        ' In simulation nothing is deleted and _iEPKInfoFileDeleted stays 0, while
                        ' _iEPKInfoFileCount still shows how many files matched.
                        If Not _bSimulation Then
                            ' Original löschen
                            IO.File.Delete(sPhysicalEpkInfoFile)
                            _iEPKInfoFileDeleted += 1
                        End If

                    Catch ex As Exception
                        LogError(ex)
                    End Try
                Next

                bSuc = True

                LogInfo("Es wurden {0} von {1} EPKInfo-Dateien gelöscht.", _iEPKInfoFileDeleted, _iEPKInfoFileCount)

            Catch ex As Exception
                LogError(ex)
            Finally
                If args.Cancel Then
                    LogInfo("*** CANCELED - EPKInfo-Dateien löschen!")
                Else
                    LogInfo("*** Ende - EPKInfo-Dateien löschen")

                End If
            End Try

            _tracer.funcOut()

            Return bSuc

        End Function

        ''' <summary>
        ''' Copies _ds into _dataSource the first time it runs, then reports whether a data source
        ''' is available. A failure sets _reason; any exception is logged and the result is False.
        ''' </summary>
        Private Function checkCanExecute() As Boolean
            Dim bSucc As Boolean = False
            Try

                ' The assignment happens only once. Later calls keep the first value even if
                ' checkCanExecute is evaluated again through CanExecute.
                If _dataSource Is Nothing Then
                    _dataSource = _ds
                End If

                If _dataSource Is Nothing Then
                    bSucc = False
                    _reason = "Der Datasource ist nicht unterstützt: " & _ds.GetType().FullName
                Else
                    bSucc = True
                End If

            Catch ex As Exception
                LogError(ex)
            End Try
            Return bSucc
        End Function

        ''' <summary>
        ''' Writes a literal message without formatting, so braces in it are kept as text. The file
        ''' logger is optional, but the tracer is required.
        ''' </summary>
        Private Sub LogInfo(ByVal message As String)
            If _logger IsNot Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub
        ''' <summary>
        ''' Formats with String.Format before logging. The placeholders must match the number of
        ''' arguments, or String.Format throws.
        ''' </summary>
        Private Sub LogInfo(ByVal format As String, ByVal ParamArray parameters() As Object)
            Dim message As String = String.Format(format, parameters)
            If _logger IsNot Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub
        ''' <summary>
        ''' Error counterpart of LogInfo: writes to the file logger when present, then always to the
        ''' tracer.
        ''' </summary>
        Private Sub LogError(ByVal message As String)
            If _logger IsNot Nothing Then _logger.Error(message)
            _tracer.logErr(message)
        End Sub
        ''' <summary>
        ''' Passes the exception object itself to both sinks, so they receive it directly rather
        ''' than as preformatted message text.
        ''' </summary>
        Private Sub LogError(ByVal ex As Exception)
            If _logger IsNot Nothing Then _logger.Error(ex)
            _tracer.logErr(ex)
        End Sub

    End Class

End Namespace
