' Runs one background thread that polls the task directory, queues task files of one state and
' processes them one at a time, while subclasses supply the extension, idle interval, scan and
' per-file handling through the overridable members. start creates the thread running mainLoop.
' Each pass of mainLoop takes the next file from nextTaskFile and hands it to dispatch; when the
' queue is empty it sleeps and refills the queue through grabFiles. shutdown sets a flag under
' _bShutdownLock, and both the loop and cancelationProc read that flag. The queue is shared
' between calls and always accessed under _lstTaskFilesLock.
Imports System.Threading
Imports galvolin.common.ramain

''' <summary>
''' Dateibasierte Dispatcher-Loop des OCR-Dispatchers bestehend aus einem Loop-Thread und für die Bearbeitung
''' neuer Dispatcher-Aufträge (OCRTask mit Dispatcher-Job) und alter Aufträge, welche noch nicht fertiggestellt
''' worden sind.
''' </summary>
Public Class OCRTaskDispatcher

    ''' <summary>
    ''' Tracer für diese Klasse.
    ''' </summary>
    Private _tracer As clsTraceNet

    ''' <summary>
    ''' Das Default Dispatcher-Intervall in Sekunden, in welchem neue Aufträge bearbeitet werden.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const C_DEF_OCRTaskDispatcherIntervallSec As Integer = 5

    ''' <summary>
    ''' Stays Nothing until start runs, and start does nothing while it is set; only the forced path
    ''' in shutdown clears it again.
    ''' </summary>
    Protected _thMainLoop As Thread = Nothing
    ''' <summary>
    ''' Written by start and shutdown and read by the loop thread, so every access goes through
    ''' _bShutdownLock.
    ''' </summary>
    Protected _bShutdown As Boolean = False
    Protected _bShutdownLock As New Object
    ''' <summary>
    ''' Filled only when empty, so each directory snapshot is worked off completely before the
    ''' directory is scanned again.
    ''' </summary>
    Protected _lstTaskFiles As Queue(Of String)
    Protected _lstTaskFilesLock As New Object

    Public Sub New(sIdent As String)
        _tracer = New clsTraceNet("OCRTaskDispatcher-" & sIdent)
        _thMainLoop = Nothing
        _bShutdown = False
        _lstTaskFiles = New Queue(Of String)
    End Sub

    ''' <summary>
    ''' Lets a subclass put its own class name into the tracer name instead of the fixed base name.
    ''' </summary>
    Public Sub New(sIdent As String, sDerivedClassName As String)
        _tracer = New clsTraceNet(sDerivedClassName & "-" & sIdent)
        _thMainLoop = Nothing
        _bShutdown = False
        _lstTaskFiles = New Queue(Of String)
    End Sub

    ''' <summary>
    ''' False before the first start, and also once the loop thread has ended, even though the
    ''' reference remains set.
    ''' </summary>
    Public Overridable ReadOnly Property IsRunning() As Boolean
        Get
            If _thMainLoop Is Nothing Then
                Return False
            End If
            Return _thMainLoop.IsAlive
        End Get
    End Property

    Public Overridable Sub start()
        If _thMainLoop Is Nothing Then
            ' Stays as the traced result when creating or starting the thread throws, because the
            ' assignment to "started" is then skipped.
            Dim sRes As String = "Fehler beim Start!!!"
            _tracer.funcIn("starting...")
            Try
                SyncLock _bShutdownLock
                    ' Clears a flag left over from an earlier shutdown, so the new loop does not
                    ' stop on its first check.
                    _bShutdown = False
                End SyncLock
                If _thMainLoop Is Nothing Then
                    _thMainLoop = New Thread(AddressOf mainLoop)
                    _thMainLoop.Priority = ThreadPriority.BelowNormal
                    ' A background thread does not keep the process alive when the application
                    ' exits.
                    _thMainLoop.IsBackground = True
                    _thMainLoop.Start()
                End If
                sRes = "started"
            Catch ex As Exception
                _tracer.LogError(ex)
            End Try
            _tracer.funcOut("{0}", sRes)
        End If
    End Sub

    Public Overridable Sub shutdown(iTimeOutSec As Integer)
        ' Polls the thread every 500 ms until it has ended or the timeout has elapsed. dtEndTime
        ' holds the moment the wait began. With iTimeOutSec = 10 there are about 20 checks; with 0
        ' the While loop never runs, the flag stays True, and the thread is aborted at once.
        Dim timeOutSpan As TimeSpan = TimeSpan.FromSeconds(iTimeOutSec)
        Dim dtEndTime As Date = Date.Now
        Dim bTimedOutToTerminate As Boolean = False
        _tracer.funcIn("Wait Timeout: {0} seconds.", iTimeOutSec)
        Try
            If _thMainLoop Is Nothing Then
                _tracer.LogInfo("already down!")
                Exit Sub
            End If

            SyncLock _bShutdownLock
                _bShutdown = True
            End SyncLock
            ' Set before waiting and cleared only when the thread is seen as finished, so running
            ' out of time leaves it True for the Finally block.
            bTimedOutToTerminate = True
            While Date.Now - dtEndTime < timeOutSpan
                If _thMainLoop IsNot Nothing Then
                    If _thMainLoop.IsAlive Then
                        Thread.Sleep(500)
                    Else
                        bTimedOutToTerminate = False
                        Exit While
                    End If
                Else
                    bTimedOutToTerminate = False
                    Exit While
                End If
            End While
        Catch ex As Exception
            _tracer.LogError(ex)
        Finally
            If _thMainLoop IsNot Nothing AndAlso bTimedOutToTerminate <> False Then
                _tracer.LogInfo("Shutdown timeout, Dispatcher will be forced to terminate...")
                ' Aborting raises ThreadAbortException in the loop thread. Clearing the reference
                ' lets a later start create a fresh thread.
                _thMainLoop.Abort()
                _thMainLoop = Nothing
            Else
                _tracer.LogInfo("The dispatcher is down!")
            End If
            _tracer.funcOut("Result due to timeout: {0}", bTimedOutToTerminate)
        End Try
    End Sub

    Protected Overridable ReadOnly Property TaskFileExtension() As String
        Get
            Return OCRTaskFileMan.C_TASK_FILE_EXT
        End Get
    End Property

    Protected Overridable ReadOnly Property DispatchIntervallInSec() As Integer
        Get
            Return C_DEF_OCRTaskDispatcherIntervallSec
        End Get
    End Property

    Protected Overridable ReadOnly Property ShouldShutdown() As Boolean
        Get
            SyncLock _bShutdownLock
                Return _bShutdown
            End SyncLock
        End Get
    End Property

    Protected Sub mainLoop()
        _tracer.funcIn("start running...")
        Try
            ' The service registration is renewed every 30 minutes while the loop runs, and it is
            ' reported as stopped once a shutdown is seen.
            Dim dtlastHeartBeatSpan As TimeSpan = TimeSpan.FromHours(0.5)
            Dim dtlastHeartBeat As Date = Now
            chanceToRegisterService(True)

            While True
                'Immediately shutdown requested?
                If ShouldShutdown Then
                    _tracer.LogInfo("Shutdown requested, stop running...")
                    chanceToRegisterService(False)
                    Exit While
                End If

                'Nextaskfile?
                Dim sNextTaskFile As String = nextTaskFile()
                ' A non-empty result is dispatched without sleeping, so a filled queue is
                ' processed back to back. An exception escaping any step ends the loop and the
                ' thread.
                If Not String.IsNullOrEmpty(sNextTaskFile) Then
                    'Yes:
                    dispatch(sNextTaskFile)
                Else
                    'Nein:
                    _tracer.LogInfo("Idle...")
                    ' Base interval 5 s gives 5000 ms. The shutdown flag is not checked during
                    ' this sleep, so a shutdown timeout shorter than the interval can end in the
                    ' forced abort.
                    Thread.Sleep(Me.DispatchIntervallInSec * 1000)

                    'grabFiles:
                    grabFiles()
                End If

                'Chance to read Register or Set in OCI/DB the service status = RUNNING:
                If (Now - dtlastHeartBeat >= dtlastHeartBeatSpan) Then
                    chanceToRegisterService(True)
                    dtlastHeartBeat = Now
                End If
            End While
        Catch ex As Exception
            _tracer.LogError(ex)
        Finally
            _tracer.funcOut("stop running!")
        End Try
    End Sub

    ''' <summary>
    ''' The base dispatcher reports its running state to OCRInfoBase; subclasses can override this
    ''' with an empty body.
    ''' </summary>
    Protected Overridable Sub chanceToRegisterService(bRunning As Boolean)
        OCRInfoBase.registerOCRService(bRunning)
    End Sub

    ''' <summary>
    ''' Refills only an empty queue, in the order returned by the directory listing. If the scan
    ''' throws, the error is logged and the queue stays empty until the next idle pass.
    ''' </summary>
    Protected Overridable Sub grabFiles()
        Try
            SyncLock _lstTaskFilesLock
                If _lstTaskFiles IsNot Nothing AndAlso _lstTaskFiles.Count = 0 Then

                    Dim aFiles As String() = OCRTaskFileMan.findTaskFiles()
                    'Enqueue in a sequence to meet real order:
                    For Each sProcFile In aFiles
                        _lstTaskFiles.Enqueue(sProcFile)
                    Next
                End If
            End SyncLock
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Returns String.Empty when the queue is empty, and mainLoop treats that as the signal to
    ''' sleep and rescan.
    ''' </summary>
    Protected Overridable Function nextTaskFile() As String
        Dim sNextFile As String = String.Empty
        Try
            SyncLock _lstTaskFilesLock
                If _lstTaskFiles IsNot Nothing AndAlso _lstTaskFiles.Count > 0 Then
                    sNextFile = _lstTaskFiles.Dequeue()
                End If
            End SyncLock
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        Return sNextFile
    End Function

    ''' <summary>
    ''' The file is renamed to the on-dispatch state before loading, so the normal-state scan no
    ''' longer finds it. The task is then loaded from the new path, because the old path no longer
    ''' exists after the rename. If an exception occurs, the file stays in whatever state it had
    ''' reached.
    ''' </summary>
    Protected Overridable Sub dispatch(sTaskFile As String)
        Dim bDispatchingResult As Boolean = False
        Dim sFileName As String = IO.Path.GetFileName(sTaskFile)
        _tracer.funcIn("Taskfile: {0}", sFileName)
        Try
            'change file mode:
            Dim sDPTaskFile As String = OCRTaskFileMan.changeFileStateToOnDispatch(sTaskFile)

            'reload task from new state file:
            Dim task As OCRTask = OCRTaskFileMan.deserializeFrom(sDPTaskFile)

            'dispatching:
            task.dispatchTask(AddressOf cancelationProc)

            'testing on result status:
            If task.OUT_Status = OCRTask.TOCRTaskStatus.DispatchCanceled Then
                ' A cancelled dispatch goes back to the normal state, so a later scan picks it up
                ' again.
                OCRTaskFileMan.changeFileStateToNormal(sDPTaskFile)
            ElseIf task.OUT_Result <> OCRTask.TOCRTaskResult.Complete Then
                OCRTaskFileMan.changeFileStateToError(sDPTaskFile)
            Else
                ' Only a Complete result reaches the finish state, which OCRTaskCompleteDispatcher
                ' scans for its callbacks.
                OCRTaskFileMan.changeFileStateToFinish(sDPTaskFile)
                bDispatchingResult = True
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
        Finally
            _tracer.funcOut("Taskfile: {0}, result: {1}", sFileName, bDispatchingResult)
        End Try
    End Sub

    ''' <summary>
    ''' Handed to dispatchTask as a callback. It throws OperationCanceledException only when
    ''' shutdown has been requested.
    ''' </summary>
    Private Sub cancelationProc()
        If ShouldShutdown Then
            Throw New OperationCanceledException("OperationCanceledException")
        End If
    End Sub

End Class
