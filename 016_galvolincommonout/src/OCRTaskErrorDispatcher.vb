Imports System.Threading
Imports galvolin.common.ramain

''' <summary>
''' Service zur Wiederaufnahme der Bearbeitung von Fehleranzeigenden OCR-Tasks. (ocrprio.fehler)
''' </summary>
''' <remarks></remarks>
Public Class OCRTaskErrorDispatcher
    Inherits OCRTaskDispatcher

    ''' <summary>
    ''' Tracer für diese Klasse.
    ''' </summary>
    Private _tracer As clsTraceNet
    ''' <summary>
    ''' Das Default Dispatcher-Intervall in Sekunden, in welchem fehlerhaft abgeschlossene Aufträge wiederholt bearbeitet werden.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const C_DEF_OCRTaskDispatcherIntervallSec As Integer = 30

    ''' <summary>
    ''' The base constructor creates the queue. This class keeps its own tracer beside the base
    ''' tracer.
    ''' </summary>
    Public Sub New(sIdent As String)
        MyBase.New(sIdent, "OCRTaskErrorDispatcher")

        _tracer = New clsTraceNet("OCRTaskErrorDispatcher-" & sIdent)
    End Sub

    Protected Overrides ReadOnly Property TaskFileExtension() As String
        Get
            Return OCRTaskFileMan.C_TASK_ERROR_FILE_EXT
        End Get
    End Property

    Protected Overrides ReadOnly Property DispatchIntervallInSec() As Integer
        Get
            Return C_DEF_OCRTaskDispatcherIntervallSec
        End Get
    End Property

    ''' <summary>
    ''' Left empty so that only the new-task dispatcher reports the service status.
    ''' </summary>
    Protected Overrides Sub chanceToRegisterService(bRunning As Boolean)
        'Assumption: don't need to register on a status info for fertig, inderbenachrichtigung,
        ' Fehler in addition to OCRTaskDispatcher
    End Sub

    ''' <summary>
    ''' Only .ocrprio.fehler files are picked up, and only when the queue is empty, so no file
    ''' is queued twice.
    ''' </summary>
    Protected Overrides Sub grabFiles()
        Try
            SyncLock _lstTaskFilesLock
                If _lstTaskFiles IsNot Nothing AndAlso _lstTaskFiles.Count = 0 Then
                    Dim aFiles As String() = OCRTaskFileMan.findTaskOnError()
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
    ''' For failed tasks only the requester callback is retried; dispatchTask is not run again.
    ''' The file is renamed to .ocrprio.inbenachrichtigung first and then reloaded. A failed
    ''' callback returns it to .ocrprio.fehler, so it is retried in a later idle cycle, about
    ''' every 30 seconds.
    ''' </summary>
    Protected Overrides Sub dispatch(sTaskFile As String)
        Dim bRequesterCallbackResult As Boolean = False
        Dim sFileName As String = IO.Path.GetFileName(sTaskFile)
        _tracer.funcIn("Taskfile: {0}", sFileName)
        Try
            Dim task As OCRTask = OCRTaskFileMan.deserializeFrom(sTaskFile)
            ' The file stays .ocrprio.fehler untouched and is found again on a later grab.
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
                bRequesterCallbackResult = True
                task.taskCleanUP()
            Else
                'restore file mode:
                OCRTaskFileMan.changeFileStateToError(sCBTaskFile)
            End If
        Catch ex As Exception
            ' An exception is only logged. The file keeps whatever extension it had reached.
            _tracer.LogError(ex)
        Finally
            _tracer.funcOut("Taskfile: {0}, result: {1}", sFileName, bRequesterCallbackResult)
        End Try
    End Sub

End Class
