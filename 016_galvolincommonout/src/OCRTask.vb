' Describes one OCR job as an XML-serializable record that moves between a requesting machine and
' a dispatcher through task files handled by OCRTaskFileMan. The requester fills the IN_ callback
' settings and input files, then runAsync copies the inputs into the task's input directory,
' writes a .ocrprio task file and starts the remote client server. The dispatcher later calls
' dispatchTask, which converts each copied file into the output directory, and then
' runRequesterCallback, which loads the configured callback and passes it the task. Status,
' result, error text and dates are written back to the same task file after each stage, so other
' processes can follow progress.
Imports System.Xml.Serialization
Imports selvolio.talrevik.common.crypt
Imports System.IO
Imports System.Threading
Imports galvolin.common.ramain

''' <summary>
''' Only public properties reach the XML task file. Protected fields such as _bCreated are not
''' written, so a task read back from a file starts with them at their defaults.
''' </summary>
<Serializable()>
<XmlRoot("OCRTask")>
Public Class OCRTask

    ''' <summary>
    ''' Statuses are set in this order: OnCreating and Created in runAsync, then OnDispatch or
    ''' DispatchCanceled in dispatchTask, then OnCallback in runRequesterCallback.
    ''' </summary>
    Public Enum TOCRTaskStatus
        ''' <summary>
        ''' Starting status of a new task. Unknown below also has the value 0, and Pending has the
        ''' same value 50 as Created.
        ''' </summary>
        None = 0
        OnCreating = 25
        Created = 50
        Pending = 50
        OnDispatch = 100
        DispatchCanceled = 101
        OnCallback = 200
        Unknown = 0
    End Enum

    ''' <summary>
    ''' runAsync sets TaskCreationError or TaskFileCreationError, copyInputFiles sets
    ''' InputFileAccessError, dispatchFile sets OutputFileCreationError and runRequesterCallback
    ''' sets CallbackError.
    ''' </summary>
    Public Enum TOCRTaskResult
        Unknown = 1000             ' wenn Unknown -> erfolgreich durchgelaufen
        TaskCreationError = 1010   ' achte Nummerierung ! (clsOCR.createOCRFile)
        TaskFileCreationError = 1011
        InputFileAccessError = 1012
        OutputFileCreationError = 1013
        OCREngineError = 1020   ' #23148 Antrag von Outlook konnte nicht geöffnet werden, angefangen weil OCR nicht vorhanden war
        DispatchError = 1022
        ''' <summary>
        ''' dispatchTask picks Complete, CompleteWithError or DispatchError from the number of files
        ''' that failed.
        ''' </summary>
        Complete = 1023
        CompleteWithError = 1024
        CallbackError = 1030
    End Enum

    ''' <summary>
    ''' When True, dispatchFile checks each file with CbeAConformance and repairs only the first
    ''' missing property; when False it always makes a searchable PDF through OCRInfoBase.
    ''' </summary>
    <XmlElement("CheckBEAConformance")> Public Property IN_CheckBEAConformance As Boolean = True
    ''' <summary>
    ''' Path of the task file written by runAsync. It is not stored in the XML; while it is empty,
    ''' dispatchTask, dispatchFile and runRequesterCallback skip all their saves.
    ''' </summary>
    <XmlIgnore> Public Property TheSerializedFile As String = String.Empty
    ''' <summary>
    ''' Collects "|"-separated messages from copying, dispatch and callback; this class only ever
    ''' appends to it.
    ''' </summary>
    <XmlElement("ErrorInfoText")> Public Property OUT_ErrorInfoText As String = String.Empty

    Private Shared _tracer As clsTraceNet = New clsTraceNet("OCRTask")

    ''' <summary>
    ''' XmlSerializer also calls this constructor on deserialization, so a fresh ID is built first
    ''' and then replaced by the stored TaskID element.
    ''' </summary>
    Sub New()
        initTask()
    End Sub
    ''' <summary>
    ''' Returns the first file found for the ID that deserializes to a non-null task; returns
    ''' Nothing when no file matches or none can be read.
    ''' </summary>
    Public Shared Function createFrom(ByVal sTaskID As String) As OCRTask
        Dim oTask As OCRTask = Nothing
        Dim files = OCRTaskFileMan.findAnyTaskFiles(sTaskID)
        If files IsNot Nothing AndAlso files.Count > 0 Then
            For Each file As String In files
                oTask = OCRTaskFileMan.deserializeFrom(file)
                If oTask IsNot Nothing Then
                    Exit For
                End If
            Next
        End If
        Return oTask
    End Function

#Region "Requester Input"
    ''' <summary>
    ''' Becomes True only after runAsync has written the task file. From then on addInputFile and
    ''' runAsync throw, and clearInputFiles does nothing.
    ''' </summary>
    Protected _bCreated As Boolean = False
    ''' <summary>
    ''' The getter returns a new array, so editing it does not change the task. The setter replaces
    ''' the whole set, and Nothing leaves it empty.
    ''' </summary>
    <XmlElement("InputFileList")>
    Public Property IN_InputFiles() As String()
        Get
            Return _fileLstIN.ToArray
        End Get
        Set(Value As String())
            _fileLstIN.Clear()
            If Value IsNot Nothing Then
                _fileLstIN.UnionWith(Value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A HashSet keeps a path only once, using the default case-sensitive string comparison:
    ''' "c:\a.pdf" twice gives one entry, but "C:\a.pdf" and "c:\a.pdf" give two.
    ''' </summary>
    Protected _fileLstIN As New HashSet(Of String)
    Protected _bRunCallbackOnRequesterMachineIN As Boolean = False
    Protected _sCallbackDLLPathIN As String = String.Empty
    Protected _sCallbackClassName As String = String.Empty
    Protected _sCallbackProcNameIN As String = String.Empty
    Protected _bCallbackParamAsObjectIN As Boolean = True
    Protected _sUserStringTagIN As String = String.Empty
    ''' <summary>
    ''' The getter tries another folder when the stored file is missing. Example: a missing
    ''' "c:\x\cb.dll" becomes sNETProgramDir\cb.dll, or sExePath\cb.dll if that is missing too; the
    ''' last candidate is returned even if it does not exist either. Serialization reads this
    ''' getter, so the task file receives the redirected path.
    ''' </summary>
    <XmlElement("CallbackDLLPath")>
    Public Property IN_CallbackDLLPath() As String
        Get
            Dim ret As String = _sCallbackDLLPathIN

            If Not File.Exists(ret) Then
                _tracer.LogErr("{0} existiert nicht!", ret)
                Dim dllFileName As String = Path.GetFileName(_sCallbackDLLPathIN)
                ret = RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath(dllFileName)
                If Not File.Exists(ret) Then
                    ret = RARuntime.Instance.RAPlatz.sExePath.CombinePath(dllFileName)
                End If
                _tracer.LogInfo("---> {0} Umgebogen auf {1}", dllFileName, ret)
            End If

            Return ret
        End Get
        Set(Value As String)
            _sCallbackDLLPathIN = Value
        End Set
    End Property
    <XmlElement("CallbackClassName")>
    Public Property IN_CallbackClassName() As String
        Get
            Return _sCallbackClassName
        End Get
        Set(Value As String)
            _sCallbackClassName = Value
        End Set
    End Property
    <XmlElement("CallbackProcName")>
    Public Property IN_CallbackProcName As String
        Get
            Return _sCallbackProcNameIN
        End Get
        Set(ByVal value As String)
            _sCallbackProcNameIN = value
        End Set
    End Property
    <XmlElement("CallbackParamAsObject")>
    Public Property IN_CallbackParamAsObject As Boolean
        Get
            Return _bCallbackParamAsObjectIN
        End Get
        Set(ByVal value As Boolean)
            _bCallbackParamAsObjectIN = value
        End Set
    End Property

    <XmlElement("RunCallbackOnRequesterMachine")>
    Public Property IN_RunCallbackOnRequesterMachine As Boolean
        Get
            Return _bRunCallbackOnRequesterMachineIN
        End Get
        Set(ByVal value As Boolean)
            _bRunCallbackOnRequesterMachineIN = value
        End Set
    End Property
    <XmlElement("UserStringTag")>
    Public Property IN_UserStringTag As String
        Get
            Return _sUserStringTagIN
        End Get
        Set(value As String)
            ' Stores Nothing as an empty string so the tag element is always written.
            _sUserStringTagIN = IIf(value Is Nothing, String.Empty, value).ToString
        End Set
    End Property
#End Region

#Region "Requester Output/Dispatcher Input/Output"
    Protected _sTaskID As String = String.Empty
    Protected _iRAMRequestUserNrOUT As Integer = -1
    Protected _fileLstOUT As New HashSet(Of String)
    ''' <summary>
    ''' Holds the time the object was made until runAsync replaces it with the moment the task file
    ''' is created.
    ''' </summary>
    Protected _dtCreationDateOUT As Date = Now
    ''' <summary>
    ''' MinValue means not yet dispatched or completed; dispatchTask sets both dates.
    ''' </summary>
    Protected _dtDispatchDateOUT As Date = DateTime.MinValue
    Protected _dtComplitionDateOUT As Date = DateTime.MinValue
    Protected _sRequesterMachineOUT As String = System.Environment.MachineName
    Protected _sDispatcherMachineOUT As String = String.Empty
    Protected _eStatus As TOCRTaskStatus = TOCRTaskStatus.None
    Protected _eResult As TOCRTaskResult = TOCRTaskResult.Unknown
    Protected _sCalledBackOnMachine As String = String.Empty

    <XmlElement("TaskID")>
    Public Property OUT_TaskID As String
        Get
            Return _sTaskID
        End Get
        Set(value As String)
            _sTaskID = value
        End Set
    End Property
    <XmlElement("OutputFileList")>
    Public Property OUT_OutputFiles As String()
        Get
            Return _fileLstOUT.ToArray
        End Get
        Set(Value As String())
            _fileLstOUT.Clear()
            If Value IsNot Nothing Then
                _fileLstOUT.UnionWith(Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' The XML element names here and below are the keys in existing task files; renaming one stops
    ''' old files from filling that property.
    ''' </summary>
    <XmlElement("CrationDate")>
    Public Property OUT_CreationDate() As Date
        Get
            Return _dtCreationDateOUT
        End Get
        Set(Value As Date)
            _dtCreationDateOUT = Value
        End Set
    End Property
    <XmlElement("DispatchDate")>
    Public Property OUT_DispatchDate() As Date
        Get
            Return _dtDispatchDateOUT
        End Get
        Set(value As Date)
            _dtDispatchDateOUT = value
        End Set
    End Property
    <XmlElement("ComplitionDate")>
    Public Property OUT_ComplitionDate() As Date
        Get
            Return _dtComplitionDateOUT
        End Get
        Set(value As Date)
            _dtComplitionDateOUT = value
        End Set
    End Property
    <XmlElement("RAMRequestUserNr")>
    Public Property OUT_RAMRequestUserNr() As Integer
        Get
            Return _iRAMRequestUserNrOUT
        End Get
        Set(Value As Integer)
            _iRAMRequestUserNrOUT = Value
        End Set
    End Property
    <XmlElement("RequesterMachnine")>
    Public Property OUT_RequesterMachine() As String
        Get
            Return _sRequesterMachineOUT
        End Get
        Set(Value As String)
            _sRequesterMachineOUT = Value
        End Set
    End Property

    <XmlElement("DispatcherMachine")>
    Public Property OUT_DispatcherMachine As String
        Get
            Return _sDispatcherMachineOUT
        End Get
        Set(ByVal value As String)
            _sDispatcherMachineOUT = value
        End Set
    End Property

    <XmlElement("Status")>
    Public Property OUT_Status As TOCRTaskStatus
        Get
            Return _eStatus
        End Get
        Set(ByVal value As TOCRTaskStatus)
            _eStatus = value
        End Set
    End Property
    <XmlElement("Result")>
    Public Property OUT_Result As TOCRTaskResult
        Get
            Return _eResult
        End Get
        Set(ByVal value As TOCRTaskResult)
            _eResult = value
        End Set
    End Property
    <XmlElement("CalledBackOnMachine")>
    Public Property OUT_CalledBackOnMachine As String
        Get
            Return _sCalledBackOnMachine
        End Get
        Set(ByVal value As String)
            _sCalledBackOnMachine = value
        End Set
    End Property
#End Region

#Region "Public Requester Methods"
    ''' <summary>
    ''' Throws InvalidOperationException once the task is created. A duplicate path is ignored by
    ''' the set.
    ''' </summary>
    Public Sub addInputFile(ByVal sFile As String)
        checkFunctionCallingCondition()
        Try
            _fileLstIN.Add(sFile)
        Catch ex As Exception
            _tracer.LogInfo("Error: {0}, ")
        End Try
    End Sub
    ''' <summary>
    ''' Unlike addInputFile, this quietly does nothing after creation instead of throwing.
    ''' </summary>
    Public Sub clearInputFiles()
        If Not _bCreated Then
            _fileLstIN.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Both checks run before the Try, so their ArgumentException or InvalidOperationException
    ''' reaches the caller with the status untouched. Returns True only when the inputs were copied
    ''' and the task file was written.
    ''' </summary>
    Public Function runAsync() As Boolean
        _tracer.funcIn("TaskID: {0}", OUT_TaskID)

        checkFunctionCallingCondition()
        checkRunningConditions()
        Try
            OUT_Status = TOCRTaskStatus.OnCreating
            ' When copying fails, the method returns False with Result left at
            ' InputFileAccessError from copyInputFiles and Status still OnCreating.
            If (copyInputFiles()) Then
                Try
                    OUT_CreationDate = DateTime.Now
                    OUT_Status = TOCRTaskStatus.Created
                    ' The task file is written only after every input has been copied, so any
                    ' reader that finds it can rely on the input directory being complete.
                    Dim fileNameFullName = OCRTaskFileMan.createTaskFullname(OUT_TaskID, ".ocrprio")
                    OCRTaskFileMan.serializeTo(Me, fileNameFullName)
                    TheSerializedFile = fileNameFullName
                    _tracer.LogInfo(fileNameFullName)
                    OUT_Status = TOCRTaskStatus.Created
                    _bCreated = True
                Catch ex As Exception
                    ' Task file could not be written: cleanUP deletes any task files and the task
                    ' directory, including the copied inputs.
                    OUT_Result = TOCRTaskResult.TaskFileCreationError
                    taskCleanUP()
                End Try
            End If
        Catch ex As Exception
            ' Covers errors outside the inner block, for example when copyInputFiles itself
            ' throws.
            OUT_Result = TOCRTaskResult.TaskCreationError
            _tracer.LogError(ex)
            taskCleanUP()
        Finally
            ' The remote client server is started only for a task that exists on disk.
            If _bCreated Then
                RemoteClient.StartServer()
            End If
        End Try

        _tracer.funcOut("TaskID: {0}, Status: {1}", OUT_TaskID, OUT_Status)

        Return _bCreated

    End Function

    ''' <summary>
    ''' Any exception is logged and swallowed, so cleanup can stop partway with some files or the
    ''' directory still present.
    ''' </summary>
    Public Sub taskCleanUP()
        _tracer.funcIn("TaskID: {0}", OUT_TaskID)
        Dim files As IEnumerable(Of String)
        Try
            files = OCRTaskFileMan.findAnyTaskFiles(OUT_TaskID)
            For Each file As String In files
                ' Each task file is archived before it is deleted, but only when RADat(684)
                ' contains "ocrrecord".
                If RARuntime.Instance.RADat(684).Contains("ocrrecord") Then
                    OCRTaskFileMan.archiveTaskFile(file)
                End If
                Call General.FileSystem.KillFile(file, False)
            Next
            ' Recursive delete removes the task directory together with its input and output
            ' subdirectories.
            Directory.Delete(OCRTaskFileMan.getTaskFileDir(OUT_TaskID, False), True)      ' kill Task Dir and Output/Input Dir
        Catch ex As Exception
            _tracer.LogError(ex)
        End Try
        _tracer.funcOut("TaskID: {0}", OUT_TaskID)
    End Sub

    ''' <summary>
    ''' Unknown counts as success because copyInputFiles resets to it after a successful copy and
    ''' nothing later replaced it.
    ''' </summary>
    Public Function isNettoResultSucces() As Boolean
        Return OUT_Result = TOCRTaskResult.Complete OrElse OUT_Result = TOCRTaskResult.Unknown
    End Function
#End Region

#Region "Requester Prtotected Methods"
    ''' <summary>
    ''' Sets the requester's user number and machine and builds the ID from them.
    ''' </summary>
    Protected Sub initTask()
        _tracer.funcIn()
        _fileLstIN.Clear()
        _fileLstOUT.Clear()
        OUT_RAMRequestUserNr = RARuntime.Instance.RABenutzer.lNummer()
        OUT_RequesterMachine = System.Environment.MachineName
        ' ID format is machine#process#user#tickcount, for example "PC01#4711#12#987654"; the tick
        ' count is milliseconds since system start.
        OUT_TaskID = String.Format("{0}#{1}#{2}#{3}", OUT_RequesterMachine, Diagnostics.Process.GetCurrentProcess.Id, OUT_RAMRequestUserNr, System.Environment.TickCount())
        _tracer.funcOut("Machine: {0}, TaskID: {1}, RAMUser: {2}", OUT_RequesterMachine, OUT_TaskID, OUT_RAMRequestUserNr)
    End Sub

    Protected Sub checkFunctionCallingCondition()
        If _bCreated Then
            Throw New InvalidOperationException("Der Task ist bereits in Verarbeitung")
        End If
    End Sub

    ''' <summary>
    ''' Requires the resolved DLL path, class name, procedure name and at least one input file, all
    ''' reported with the same ArgumentException.
    ''' </summary>
    Protected Sub checkRunningConditions()
        Dim inputPropsException As New ArgumentException("Aufrufsfehler: Nicht alle Input Properties gesetzt!")
        If String.IsNullOrEmpty(IN_CallbackDLLPath) Then
            Throw inputPropsException
        End If
        If String.IsNullOrEmpty(IN_CallbackClassName) Then
            Throw inputPropsException
        End If

        If String.IsNullOrEmpty(IN_CallbackProcName) Then
            Throw inputPropsException
        End If
        If _fileLstIN.Count <= 0 Then
            Throw inputPropsException
        End If

        ' A task whose files for this ID are still active cannot be started again.
        Dim files = OCRTaskFileMan.findAnyTaskFiles(OUT_TaskID)
        If files IsNot Nothing Then
            For Each file As String In files
                If OCRTaskFileMan.isActiveTaskFile(file) Then
                    Throw New InvalidOperationException("Aufrufsfehler: Task kann nicht angelegt werden. Grund: Es existiert bereits ein aktiver Task!")
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Result is set to InputFileAccessError first and reset to Unknown only after every file is
    ''' copied, so the return value is True exactly when all copies succeed.
    ''' </summary>
    Protected Function copyInputFiles() As Boolean
        OUT_Result = TOCRTaskResult.InputFileAccessError

        _tracer.funcIn(OUT_TaskID)
        Try
            Dim ocrIO_Dir As String = OCRTaskFileMan.getTaskFileDir_IN(OUT_TaskID, True)
            For Each oldFileFullName As String In _fileLstIN
                Try
                    Dim newFileFullName As String
                    Dim newFileName As String = Path.GetFileName(oldFileFullName)
                    newFileFullName = ocrIO_Dir.CombinePath(newFileName)
                    ' File.Copy does not overwrite, and all inputs share one directory. Example:
                    ' "c:\a\x.pdf" and "c:\b\x.pdf" both map to IN\x.pdf, so the second copy
                    ' throws and the task fails.
                    File.Copy(oldFileFullName, newFileFullName)
                Catch ex As Exception
                    OUT_ErrorInfoText &= String.Format("| Fehler beim Kopieren: {0}", oldFileFullName)
                    ' Rethrowing stops the loop at the first failure; later files are not copied.
                    Throw
                End Try
            Next

            OUT_Result = TOCRTaskResult.Unknown
        Catch ex As Exception
            _tracer.LogInfo("{0}: Fehler, siehe nachfolgende Exception!", OUT_TaskID)
            _tracer.LogError(ex)
        End Try

        _tracer.funcOut("{0}: {1}", OUT_TaskID, OUT_Result = TOCRTaskResult.Unknown)
        Return OUT_Result = TOCRTaskResult.Unknown
    End Function

#End Region

#Region "Dispatcher and Internal protected Functions to call on Requesters machine"
    ''' <summary>
    ''' during dispatching status changes:
    ''' TOCRTaskStatus.OnCreating
    ''' TOCRTaskStatus.Created
    ''' TOCRTaskStatus.OnDispatch
    ''' </summary>
    Friend Overridable Sub dispatchTask(ByVal procStopViaException As ThreadStart)

        ' The counter adds dispatchFile's return value, which is 1 for each failed file, so it
        ' ends up counting failures rather than successes.
        Dim dispatchedFiles As Integer = 0
        Dim dispatchCanceledException As Boolean = False
        _tracer.funcIn("{0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName)
        Try
            OUT_DispatcherMachine = System.Environment.MachineName
            OUT_Status = TOCRTaskStatus.OnDispatch
            OUT_DispatchDate = DateTime.Now
            ' OnDispatch is saved before any file is processed so other readers see that work has
            ' started.
            If Not String.IsNullOrEmpty(TheSerializedFile) Then
                OCRTaskFileMan.serializeTo(Me, TheSerializedFile)
            End If

            ' Works on the copies in the task's input directory, not on the requester's original
            ' paths.
            Dim filestoDispatch = Directory.GetFiles(OCRTaskFileMan.getTaskFileDir_IN(OUT_TaskID, True), "*.*", SearchOption.TopDirectoryOnly)

            For Each file As String In filestoDispatch
                Try
                    ' The caller cancels by throwing from this delegate. Any exception sets
                    ' DispatchCanceled, appends its message and ends the loop before the next
                    ' file.
                    procStopViaException.Invoke()
                Catch ex As Exception
                    _tracer.LogInfo("{0}: Verarbeitung soll abgebrochen werden...", OUT_TaskID)
                    dispatchCanceledException = True
                    OUT_ErrorInfoText = OUT_ErrorInfoText & "| " & ex.Message
                    OUT_Status = TOCRTaskStatus.DispatchCanceled
                End Try

                If dispatchCanceledException Then Exit For


                dispatchedFiles += dispatchFile(file)
            Next
            ' On cancel the result is left unchanged. Otherwise, with 3 files: 0 failures gives
            ' Complete, 1 or 2 give CompleteWithError, 3 give DispatchError. An empty input
            ' directory gives Complete.
            If Not dispatchCanceledException Then
                If dispatchedFiles = 0 Then
                    ' This also replaces any OutputFileCreationError that dispatchFile set for a
                    ' single file.
                    OUT_Result = TOCRTaskResult.Complete
                ElseIf dispatchedFiles < filestoDispatch.Length Then
                    OUT_Result = TOCRTaskResult.CompleteWithError
                Else
                    OUT_Result = TOCRTaskResult.DispatchError
                End If
            End If
        Catch ex As Exception
            _tracer.LogError(ex)
            OUT_ErrorInfoText = OUT_ErrorInfoText & "| " & ex.Message
            OUT_Result = TOCRTaskResult.DispatchError
        Finally
            ' The completion time is saved even after an error or cancel; a failed save is only
            ' logged.
            Try
                OUT_ComplitionDate = DateTime.Now
                If Not String.IsNullOrEmpty(TheSerializedFile) Then
                    OCRTaskFileMan.serializeTo(Me, TheSerializedFile)
                End If
            Catch ex As Exception

                _tracer.LogError(ex)
            End Try

            _tracer.funcOut("{4}: {0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName, dispatchedFiles)
        End Try
    End Sub


    ''' <summary>
    ''' Returns 0 when a converted file reached the output directory and 1 otherwise. After each
    ''' file the task file is saved, so progress is visible per file.
    ''' </summary>
    Protected Overridable Function dispatchFile(ByVal sFile As String) As Short
        Dim ret As Short = 0
        Dim sErr As String = String.Empty
        Dim sShortInFileName As String = Path.GetFileName(sFile)
        _tracer.funcIn("{0}: {1}", OUT_TaskID, sShortInFileName)
        If File.Exists(sFile) Then
            Dim sOutFile As String = OCRTaskFileMan.getTaskFileDir_OUT(OUT_TaskID, True).CombinePath(sShortInFileName)
            Try
                Dim sNewOCRFile As String = String.Empty

                ' When RADat(283) contains "ocrsimu", no conversion runs and the input is copied
                ' unchanged, with 1 returned.
                If Not RARuntime.Instance.RADat(283).Contains("ocrsimu") Then
                    ' für alle OCR Aufrufe BEA
                    If IN_CheckBEAConformance Then
                        Dim iState As CbeAConformance.EnumbeAConformanceFlags = CbeAConformance.checkPDF(sFile, "")
                        ' Only the first missing flag is repaired, checked in this order:
                        ' Searchable, then PDF_A, then EmbeddedFont. A file that has all three
                        ' leaves sNewOCRFile empty and takes the unchanged-copy path.
                        If (iState And CbeAConformance.EnumbeAConformanceFlags.Searchable) <> CbeAConformance.EnumbeAConformanceFlags.Searchable Then
                            sNewOCRFile = CbeAConformance.createSearchablePDF(sFile)
                        ElseIf (iState And CbeAConformance.EnumbeAConformanceFlags.PDF_A) <> CbeAConformance.EnumbeAConformanceFlags.PDF_A Then
                            sNewOCRFile = CbeAConformance.createPDFA(sFile)
                        ElseIf (iState And CbeAConformance.EnumbeAConformanceFlags.EmbeddedFont) <> CbeAConformance.EnumbeAConformanceFlags.EmbeddedFont Then
                            sNewOCRFile = CbeAConformance.embedFonts(sFile)
                        End If
                    Else
                        sNewOCRFile = OCRInfoBase.createSearchablePDF(sFile)
                    End If

                End If

                ' #23148 Antrag von Outlook konnte nicht geöffnet werden, da Datei nicht auf Festplatte gespeichert wurde
                If String.IsNullOrEmpty(sNewOCRFile) Then
                    ' A file copied unchanged counts as failed, even though it exists in the
                    ' output directory.
                    ret = 1
                    File.Copy(sFile, sOutFile, True)
                    OUT_ErrorInfoText &= String.Format("Kein Ergebnisdatei von OCR zurückgeliefert | Eingangsdatei 1:1 übernommen: {0}", sShortInFileName)
                Else
                    ' The converted temporary file is removed once it has been copied to the
                    ' output name.
                    File.Copy(sNewOCRFile, sOutFile, True)
                    File.Delete(sNewOCRFile)
                End If

            Catch ex As Exception
                ' After a conversion error the original is copied as the result. Only if that copy
                ' also fails is OutputFileCreationError set.
                ret = 1
                _tracer.LogError(ex)
                _tracer.LogErr("{0}: Ausnahmefehler bei {1}", OUT_TaskID, sShortInFileName)
                Try
                    OUT_ErrorInfoText &= "|" & ex.Message
                    _tracer.LogInfo("{0}: {1} wird 1:1 als Ergebnis übernommen...", OUT_TaskID, sShortInFileName)
                    File.Copy(sFile, sOutFile, True)
                    OUT_ErrorInfoText &= String.Format("| 1:1 übernommen: {0}", sShortInFileName)
                Catch ex1 As Exception
                    _tracer.LogError(ex1)
                    ret = 1
                    sErr = sShortInFileName & " konnte nicht 1:1 übernommen werden! "
                    OUT_ErrorInfoText &= "| " & sErr
                    OUT_Result = TOCRTaskResult.OutputFileCreationError
                End Try
            Finally
                ' Only successfully converted files enter OUT_OutputFiles; files copied unchanged
                ' are on disk but not in the list.
                If ret = 0 Then
                    _fileLstOUT.Add(sOutFile)
                End If

                If Not String.IsNullOrEmpty(TheSerializedFile) Then
                    OCRTaskFileMan.serializeTo(Me, TheSerializedFile)
                End If

            End Try
        Else
            ' Missing input: nothing is written to the output directory and the task file is saved
            ' right away.
            ret = 1
            sErr = String.Concat("File nicht gefunden: ", sFile)
            OUT_ErrorInfoText &= "| " & sErr
            OUT_Result = TOCRTaskResult.OutputFileCreationError
            If Not String.IsNullOrEmpty(TheSerializedFile) Then
                OCRTaskFileMan.serializeTo(Me, TheSerializedFile)
            End If
        End If
        _tracer.funcOut("{0}: {1}", OUT_TaskID, sShortInFileName)
        Return ret
    End Function

    ''' <summary>
    ''' Returns False only when the callback is required on the requester machine and the current
    ''' machine is a different one; otherwise True.
    ''' </summary>
    Friend Function mayRunCallback() As Boolean
        Return If(IN_RunCallbackOnRequesterMachine AndAlso Not Environment.MachineName.Equals(OUT_RequesterMachine), False, True)
    End Function

    ''' <summary>
    ''' during requester callback status changes:
    ''' TOCRTaskStatus.Created
    ''' TOCRTaskStatus.OnDispatch
    ''' TOCRTaskStatus.OnCallback
    ''' </summary>
    ''' <returns></returns>
    Friend Overridable Function runRequesterCallback() As Boolean
        ' Returns False without loading anything when mayRunCallback refuses. Once loading is
        ' tried it returns True even if the callback throws; that failure is recorded as
        ' CallbackError instead.
        Dim ret As Boolean = False
        If Not mayRunCallback() Then
            ret = False
        Else
            _tracer.funcIn("{0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName)
            Try
                Dim sMachineName As String = System.Environment.MachineName
                ret = True
                _tracer.LogInfo("loading... {0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName)
                Dim ocrRequesterCallback As New OCRRequesterCallback(IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName)
                OUT_CalledBackOnMachine = sMachineName
                ' OnCallback is saved before the call so the task file shows a callback in
                ' progress.
                OUT_Status = TOCRTaskStatus.OnCallback
                If Not String.IsNullOrEmpty(TheSerializedFile) Then
                    OCRTaskFileMan.serializeTo(Me, TheSerializedFile)
                End If
                ' True passes this object itself; False passes its XML from serializeToString,
                ' produced just before the call.
                If IN_CallbackParamAsObject Then
                    _tracer.LogInfo("start calling with object parameter... {0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName)
                    ocrRequesterCallback.callback(Me)
                Else
                    _tracer.LogInfo("start calling with string parameter... {0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName)
                    Dim ocrTaskParam As String = OCRTaskFileMan.serializeToString(Me)
                    ocrRequesterCallback.callback(ocrTaskParam)
                End If

                _tracer.LogInfo("callback complete... {0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName)
            Catch ex As Exception
                _tracer.LogError(ex)
                Try
                    OUT_ErrorInfoText = OUT_ErrorInfoText & "| " & ex.Message
                    OUT_Result = TOCRTaskResult.CallbackError
                Catch ex2 As Exception
                    'ultimate save
                End Try
            Finally
                ' The task file is saved after the callback, so changes the callback made to this
                ' object are stored too.
                If Not String.IsNullOrEmpty(TheSerializedFile) Then
                    OCRTaskFileMan.serializeTo(Me, TheSerializedFile)
                End If


                _tracer.funcOut("Called: {3} -- {0} | {1} | {2} | {3}", OUT_TaskID, IN_CallbackDLLPath, IN_CallbackClassName, IN_CallbackProcName, ret)
            End Try
        End If

        Return ret
    End Function
#End Region

#Region "Testdrive"
    ''' <summary>
    ''' Shows the requester sequence: construct, set the IN_ properties, add input files, then call
    ''' runAsync.
    ''' </summary>
    Private Shared Sub createocrtask()

        'wird lokal erzeugt....

        Dim oTask As OCRTask

        oTask = New OCRTask()
        oTask.IN_UserStringTag = "myTag zur Wiedererkennung des Tasks"
        oTask.IN_CallbackDLLPath = "c:\programs (x86)\selvolio\selvolionet\talrevik.mycallback.dll"
        oTask.IN_CallbackProcName = "myCallBackProc"
        oTask.IN_CallbackParamAsObject = False  ' falls string das iniObject als serialisierten String übergeben wird
        ' The second assignment wins, so the callback receives the OCRTask object.
        oTask.IN_CallbackParamAsObject = True  ' falls object dann wird das oTask: OCRTask Objekt übergeben
        oTask.IN_RunCallbackOnRequesterMachine = False
        oTask.addInputFile("c:\myfile\Datei_1.pdf")
        oTask.addInputFile("c:\myfile\Datei_2.pdf")

        oTask.runAsync()

    End Sub
#End Region

End Class
