' Periodically revisits OCR task files left in the dispatch state (.ocrprio.inbearbeitung) or the
' callback state (.ocrprio.inbenachrichtigung). Depending on a task's age, it either discards the
' task or moves it back into a processable state. The constructor reads three time limits once,
' from section Output.exe of global.ini, and start runs the base dispatcher only when the active
' setting is 1. grabFiles refills the shared queue from OCRTaskFileMan, and dispatch routes each
' queued file by name to one of two methods, which deserialize the task, decide by age and write
' it back.
Imports galvolin.common.ramain

Partial Public Class OCRTaskReactivatorDispatcher
   Inherits OCRTaskDispatcher

   ''' <summary>
   ''' Each instance has its own tracer, whose name includes the identifier passed to the
   ''' constructor.
   ''' </summary>
   Private _tracer As clsTraceNet

   Public Sub New(sIdent As String)
       MyBase.New(sIdent, "OCRTaskReactivatorDispatcher")
       _tracer = New clsTraceNet("OCRTaskReactivatorDispatcher-" & sIdent)
       ' The interval and both age limits are read only here, so a change to the INI file affects
       ' only instances created afterwards.
       initCTor()
   End Sub

   Const C_TASK_ONDISPATCH As String = ".ocrprio.inbearbeitung"
   Const C_TASK_ONCALLBACK As String = ".ocrprio.inbenachrichtigung"

   Const C_INI_FILE As String = "global.ini"
   Const C_INI_SECTION As String = "Output.exe"
   Const C_INI_KEY_OCRTaskReactivatorActive As String = "OCRTaskReactivatorActive"
   Const C_INI_KEY_OCRTaskReactivatorIntervallSec As String = "OCRTaskReactivatorIntervallSec"
   Const C_INI_KEY_OCRTaskDeleteTimeDueSec As String = "OCRTaskDeleteTimeDueSec"
   Const C_INI_KEY_OCRTaskReativationTimeDueSec As String = "OCRTaskReativationTimeDueSec"

   Const C_DEF_OCRTaskReactivatorActive As Integer = 1
   ''' <summary>
   ''' Defaults: the interval is 3600 s, the deletion age is 3600 * 24 = 86400 s (one day), and the
   ''' reactivation age is 3600 s.
   ''' </summary>
   Const C_DEF_OCRTaskReactivatorIntervallSec As Integer = 60 * 60
   Const C_DEF_OCRTaskDeleteTimeDueSec As Integer = C_DEF_OCRTaskReactivatorIntervallSec * 24
   Const C_DEF_OCRTaskReativationTimeDueSec As Integer = C_DEF_OCRTaskReactivatorIntervallSec
   Dim _OCRTaskReactivatorIntervallSec As TimeSpan
   Dim _OCRTaskDeleteTimeDueSec As TimeSpan
   Dim _OCRTaskReativationTimeDueSec As TimeSpan
   Private Sub initCTor()
       Dim iVal As Integer
       iVal = RARuntime.Instance.RAGetProfileInteger(C_INI_SECTION, C_INI_KEY_OCRTaskReactivatorIntervallSec, CInt(C_DEF_OCRTaskReactivatorIntervallSec), C_INI_FILE)
       ' A zero or negative INI value falls back to the default, so every TimeSpan ends up
       ' positive.
       If iVal <= 0 Then
           iVal = C_DEF_OCRTaskReactivatorIntervallSec
       End If
       _OCRTaskReactivatorIntervallSec = TimeSpan.FromSeconds(iVal)

       iVal = RARuntime.Instance.RAGetProfileInteger(C_INI_SECTION, C_INI_KEY_OCRTaskDeleteTimeDueSec, CInt(C_DEF_OCRTaskDeleteTimeDueSec), C_INI_FILE)
       If iVal <= 0 Then
           iVal = C_DEF_OCRTaskDeleteTimeDueSec
       End If
       _OCRTaskDeleteTimeDueSec = TimeSpan.FromSeconds(iVal)

       iVal = RARuntime.Instance.RAGetProfileInteger(C_INI_SECTION, C_INI_KEY_OCRTaskReativationTimeDueSec, CInt(C_DEF_OCRTaskReativationTimeDueSec), C_INI_FILE)
       If iVal <= 0 Then
           iVal = C_DEF_OCRTaskReativationTimeDueSec
       End If
       _OCRTaskReativationTimeDueSec = TimeSpan.FromSeconds(iVal)
   End Sub

   Protected Overrides ReadOnly Property TaskFileExtension As String
       Get
           Return ".ocrprio.fertig"
       End Get
   End Property

   Protected Overrides ReadOnly Property DispatchIntervallInSec As Integer
       Get
           ' Hands the configured interval to the base dispatcher in whole seconds.
           Return CInt(_OCRTaskReactivatorIntervallSec.TotalSeconds)
       End Get
   End Property

   Public Overrides Sub start()
       ' Only the exact value 1 starts the dispatcher; 0 or any other value leaves it stopped.
       If RARuntime.Instance.RAGetProfileInteger(C_INI_SECTION, C_INI_KEY_OCRTaskReactivatorActive, C_DEF_OCRTaskReactivatorActive, C_INI_FILE) = 1 Then
           _tracer.LogInfo("OCRTaskActivatorDispatcher wird gestartet...")
           MyBase.start()
       Else
           _tracer.LogInfo("OCRTaskActivatorDispatcher soll nicht gestartet werden!")
       End If
   End Sub

   ''' <summary>
   ''' Does nothing in this class, whatever the value of bRunning.
   ''' </summary>
   Protected Overrides Sub chanceToRegisterService(bRunning As Boolean)

       'vorerst nicht

   End Sub

   Protected Overrides Sub grabFiles()
       Try
           'wenn liste leer ist, füllen
           SyncLock _lstTaskFilesLock
               ' Refills only when the queue is empty, so files still waiting from an earlier scan
               ' are not queued twice. Dispatch-state files are queued ahead of callback-state
               ' files.
               If _lstTaskFiles IsNot Nothing AndAlso _lstTaskFiles.Count = 0 Then
                   For Each sTaskFile In OCRTaskFileMan.findTaskOnDispatch()
                       _lstTaskFiles.Enqueue(sTaskFile)
                   Next
                   For Each sTaskFile In OCRTaskFileMan.findTaskOnCallback()
                       _lstTaskFiles.Enqueue(sTaskFile)
                   Next
               End If
           End SyncLock
       Catch ex As Exception
           _tracer.LogError(ex)
       End Try
   End Sub

   Protected Overrides Sub dispatch(sTaskFile As String)
       Try
           ' Routing is by substring of the full path, so a file matching neither marker is passed
           ' over without any action.
           If sTaskFile.Contains(C_TASK_ONDISPATCH) Then
               reactivateTaskOnDispatch(sTaskFile)
           ElseIf sTaskFile.Contains(C_TASK_ONCALLBACK) Then
               reactivateTaskOnCallback(sTaskFile)
           End If
       Catch ex As Exception
           ' The path is logged before the exception so the failing task file can be identified.
           _tracer.LogInfo(sTaskFile)
           _tracer.LogError(ex)
       End Try
   End Sub

   Private Sub reactivateTaskOnDispatch(sTaskFile As String)
       Dim sTaskFileName As String = IO.Path.GetFileName(sTaskFile)

       _tracer.funcIn(sTaskFileName)
       Try
           Dim oOCRTask As OCRTask = OCRTaskFileMan.deserializeFrom(sTaskFile)

           Dim dtNow As DateTime = DateTime.Now
           ' The checks run in this order: the deletion age first, then an engine error, then the
           ' reactivation age. With the defaults, a task created 30 minutes ago is left alone, one
           ' 2 hours old is reactivated, and one 25 hours old is cleaned up.
           If (dtNow - oOCRTask.OUT_CreationDate) > _OCRTaskDeleteTimeDueSec Then
               _tracer.LogInfo("dtNow: {0}, CreationDate: {1}, Diff: {2}", dtNow, oOCRTask.OUT_CreationDate, dtNow - oOCRTask.OUT_CreationDate)
               _tracer.LogInfo("Task {0} wird verworfen! {1} Sec", sTaskFileName,
                               _OCRTaskDeleteTimeDueSec)
               oOCRTask.taskCleanUP()
           ElseIf (oOCRTask.OUT_Result = OCRTask.TOCRTaskResult.OCREngineError) Then
               _tracer.LogInfo("Task {0} wird wegen OCREngineError verworfen!")
               oOCRTask.taskCleanUP()
           ElseIf (dtNow - oOCRTask.OUT_CreationDate) > _OCRTaskReativationTimeDueSec Then
               'reaktivieren
               _tracer.LogInfo("Task {0} wird reaktiviert!", sTaskFileName)
               ' The note is appended and the task written back to the same path before its state
               ' changes, so the file carries the reactivation marker.
               oOCRTask.OUT_ErrorInfoText &= "| reaktiviert " & dtNow.ToString
               OCRTaskFileMan.serializeTo(oOCRTask, sTaskFile)
               OCRTaskFileMan.changeFileStateToNormal(sTaskFile)
           End If

       Catch ex As Exception
           _tracer.LogError(ex)
       Finally
           _tracer.funcOut("{0}: ", sTaskFileName)
       End Try
   End Sub


   Private Sub reactivateTaskOnCallback(sTaskFile As String)
       Dim sTaskFileName As String = IO.Path.GetFileName(sTaskFile)

       _tracer.funcIn(sTaskFileName)

       Try
           Dim oOCRTask As OCRTask = OCRTaskFileMan.deserializeFrom(sTaskFile)
           Dim dtNow As DateTime = DateTime.Now
           ' Here age is counted from OUT_ComplitionDate rather than the creation date, and there
           ' is no engine-error check.
           If (dtNow - oOCRTask.OUT_ComplitionDate > _OCRTaskDeleteTimeDueSec) Then
               _tracer.LogInfo("Task {0} wird verworfen!", sTaskFileName)
               oOCRTask.taskCleanUP()
           ElseIf (dtNow - oOCRTask.OUT_ComplitionDate > _OCRTaskReativationTimeDueSec) Then
               'reaktivieren
               _tracer.LogInfo("Task {0} wird reaktiviert!", sTaskFileName)
               oOCRTask.OUT_ErrorInfoText &= "| reaktiviert " & dtNow.ToString
               OCRTaskFileMan.serializeTo(oOCRTask, sTaskFile)
               ' A reactivated callback task goes to the finish state only when its result is
               ' Complete; any other result sends it to the error state.
               If (oOCRTask.OUT_Result = OCRTask.TOCRTaskResult.Complete) Then
                   OCRTaskFileMan.changeFileStateToFinish(sTaskFile)
               Else
                   OCRTaskFileMan.changeFileStateToError(sTaskFile)
               End If
           End If

       Catch ex As Exception
           _tracer.LogError(ex)
       Finally
           _tracer.funcOut("{0}: ", sTaskFileName)
       End Try
   End Sub

End Class
