Imports galvolin.common.ramain

''' <summary>
''' Service zur Benachrichtigung noch nicht benachrichtigten Start-Anforderungen: <br/>
''' Dateien, die sich im O C R -Taskverzeichnis  jedoch im Zustand C_TASK_FINISH_FILE_EXT befinden.
''' </summary>
Public Class OCRTaskCompleteDispatcher
    Inherits OCRTaskDispatcher

    ''' <summary>
    ''' Tracer für diese Klasse.
    ''' </summary>
    Private _tracer As clsTraceNet
    ''' <summary>
    ''' Das Default Dispatcher-Intervall in Sekunden, in welchem neue Aufträge bearbeitet werden.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const C_DEF_OCRTaskDispatcherIntervallSec As Integer = 10

    ''' <summary>
    ''' The base constructor creates the queue. This class keeps its own tracer, named after
    ''' itself, beside the base tracer.
    ''' </summary>
    Public Sub New(sIdent As String)
        MyBase.New(sIdent, "OCRTaskCompleteDispatcher")

        _tracer = New clsTraceNet("OCRTaskCompleteDispatcher-" & sIdent)
    End Sub

    Protected Overrides ReadOnly Property TaskFileExtension() As String
        Get
            Return OCRTaskFileMan.C_TASK_FINISH_FILE_EXT
        End Get
    End Property

    Protected Overrides ReadOnly Property DispatchIntervallInSec() As Integer
        Get
            Return C_DEF_OCRTaskDispatcherIntervallSec
        End Get
    End Property

    ''' <summary>
    ''' Left empty so that only the new-task dispatcher reports the service status. This
    ''' dispatcher never calls OCRInfoBase.
    ''' </summary>
    Protected Overrides Sub chanceToRegisterService(bRunning As Boolean)
        'Assumption: don't need to register on a status info for fertig, inderbenachrichtigung,
        ' Fehler in addition to OCRTaskDispatcher
    End Sub

    ''' <summary>
    ''' Refills only when the queue is empty, so a file that is still queued is not added twice.
    ''' Only .ocrprio.fertig files are picked up.
    ''' </summary>
    Protected Overrides Sub grabFiles()
        Try
            SyncLock _lstTaskFilesLock
                If _lstTaskFiles IsNot Nothing AndAlso _lstTaskFiles.Count = 0 Then
                    Dim aFiles As String() = OCRTaskFileMan.findTaskFinish()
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


    Protected Overrides Sub dispatch(sTaskFile As String)
        Dim bRequesterCallbackResult As Boolean = False
        Dim sFileName As String = IO.Path.GetFileName(sTaskFile)
        _tracer.funcIn("Taskfile: {0}", sFileName)
        Try
            Dim task As OCRTask = OCRTaskFileMan.deserializeFrom(sTaskFile)
            ' The file stays .ocrprio.fertig untouched, so it is found again on the next grab
            ' after the queue empties.
            If Not task.mayRunCallback() Then
                _tracer.LogInfo("TaskCallback {0} soll nur auf {1} ausgeführt werden.", task.OUT_TaskID, task.OUT_RequesterMachine)
                Exit Sub
            End If

            'change file mode:
            Dim sCBTaskFile As String = OCRTaskFileMan.changeFileStateToCallback(sTaskFile)

            'reload task from new state file:
            task = OCRTaskFileMan.deserializeFrom(sCBTaskFile)

            'do callback procesing:
            If task.runRequesterCallback() Then
                ' The file was renamed to .ocrprio.inbenachrichtigung before the callback, so
                ' no grab pattern matched it meanwhile. On failure it goes back to
                ' .ocrprio.fertig and is retried in a later idle cycle, about every 10
                ' seconds.
                bRequesterCallbackResult = True
                task.taskCleanUP()
            Else
                'restore file mode:
                OCRTaskFileMan.changeFileStateToFinish(sCBTaskFile)
            End If
        Catch ex As Exception
            ' An exception is only logged. The file keeps whatever extension it had reached.
            _tracer.LogError(ex)
        Finally
            _tracer.funcOut("Taskfile: {0}, result: {1}", sFileName, bRequesterCallbackResult)
        End Try
    End Sub


End Class
