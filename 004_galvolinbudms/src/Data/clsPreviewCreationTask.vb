Option Strict On
Option Explicit On

Imports System.Threading
Imports talrevik.central.generic.output
Imports talrevik.central.trace.utility
Imports galvolin.common.out
Imports galvolin.common.main
Imports galvolin.common.ramain

Namespace Data

    ''' <summary> class responsible to create Preview (only PDF) Files
    ''' </summary>
    Public Class clsPreviewCreationTask

#Region "Preview Files structure in EAkte"

        ''' <summary> Root directory ,  old variant 1,  under /ar
        ''' </summary>
        Private Const C_PCT_ROOT_DIR_OLD_1 As String = "ar\__PreviewCreation__\"

        ''' <summary> Root directory , old variant 1,  sub dir under /ar 
        ''' </summary>
        Private Const C_PCT_SUB_ROOT_DIR_OLD_1 As String = "__PreviewCreation__\"

        ''' <summary> Root directory for the preview creations,  under /ar
        ''' </summary>
        Private Const C_PCT_ROOT_DIR As String = "ar\Auftrag_PDF-Konvertierung\"

        ''' <summary> Root directory for the preview creations, sub dir under /ar 
        ''' </summary>
        Private Const C_PCT_SUB_ROOT_DIR As String = "Auftrag_PDF-Konvertierung\"

        ''' <summary> RootDir paramter key in ini for PCT root dir information 
        ''' </summary>
        Private Const C_PCT_ROOT_DIR_INFO_INI_KEY As String = "TaskRootDirInformation"

        ''' <summary> RootDir Parameter Wert für To Create Preview Files
        ''' </summary>
        Private Const C_PCT_ROOT_DIR_INFO_INI_VALUE As String =
          "Wenn TaskDirRoot lokal ist, dann wird die PDFErstellung lokal durchgeführt --> !!! WARNUNG: doppelte Erstellung durch andere AP ist nicht auszuschließen. " _
          & "Wenn TaskDirRoot im DatPath ist, dann wird die PDFErstellungslast auf verschiedene APs verteilt --> schneller und evtl. doppelte Erstellung ist damit auch ausgeschlossen."

        ''' <summary> RootDir paramter key in ini for PCT root dir 
        ''' </summary>
        Private Const C_PCT_ROOT_DIR_INI_KEY As String = "TaskRootDir"

        ''' <summary> Root Dir location code for root in DATPATH
        ''' </summary>
        Private Const C_PCT_ROOT_IN_DATPATH As String = "<datpath>"

        ''' <summary> Task directory
        ''' </summary>
        Private Const C_PCT_TASK_SUBDIR As String = "Tasks"

        ''' <summary> Task file pattern
        ''' </summary>
        Private Const C_PCT_TASKFILE_PATTERN As String = "*.pct"

        ''' <summary> Task file format
        ''' </summary>
        Private Const C_PCT_FILENAME_FORMAT As String = "{0}.pct"

        ''' <summary> Task file pattern
        ''' </summary>
        Private Const C_PCT_NEWTASKFILE_PATTERN As String = "*.pctn"

        ''' <summary> Task file format
        ''' </summary>
        Private Const C_PCT_NEWTASKFILE_FORMAT As String = "{0}.pctn"

        ''' <summary> Default content od tstk file
        ''' </summary>
        Private Const C_PCT_TASK_FILECONTENT As String = "?"

        ''' <summary> Davon wird der pdf Erstellungs Stand gt ermittelt
        ''' </summary>
        Private Const C_PCT_AKTE_LISTFILE As String = "akten-retriggered.txt"

        ''' <summary> Trenner zwischen den Akten nummern
        ''' </summary>
        Private Const C_PCT_AKTE_LIST_SEPARATOR As Char = "|"c

        ''' <summary> Lock controlling the trigger 
        ''' </summary>
        Private Const C_PCT_LOCK_FILENAME As String = "retrigger-pct.lck"

        ''' <summary> param section to manage pdf generation
        ''' </summary>
        Private Const C_PCT_INI_SECTION As String = "Preview Creation Task"

        ''' <summary> Date and time of the last trigger 
        ''' </summary>
        Private Const C_PCT_INI_LAST_TRIGGER_TIME_KEY As String = "AkteLastTriggerTime"

        ''' <summary> Is trigger completed 
        ''' </summary>
        Private Const C_PCT_INI_TRIGGER_COMPLETE_KEY As String = "IsTriggerComplete"

        ''' <summary> Value for trigger completed 
        ''' </summary>
        Private Const C_PCT_INI_TRIGGER_COMPLETE_VALUE As Integer = 11

        ''' <summary> Das Suffix vom OnDispatch
        ''' </summary> 
        Private Const C_PCT_TASK_ON_DISPATCH_SUFFIX_XXX As String = ".ondispatch"

        ''' <summary> Das "to be used" Suffix vom OnDispatch
        ''' </summary>
        Private Const C_PCT_TASK_ON_DISPATCH_SUFFIX As String = ".inbearbeitung"

        ''' <summary> Zum Löschen
        ''' </summary>
        Private Const C_PCT_ALL_TASK_PATTERN As String = "*.pct*"

        ''' <summary> Zum Löschen
        ''' </summary>
        Private Const C_PCT_ALL_TASK_ON_DISPATCH_PATTERN As String = "*.pct*.inbearbeitung"

        ''' <summary> prefix of OCR Task
        ''' </summary>
        Private Const C_PCT_TASK_OCR_PREFIX As String = "ocr+"

        ''' <summary> ocr task dir under the main task dir
        ''' </summary>
        Private Const C_PCT_OCR_TASK_SUBDIR = "OCRTasks"

        ''' <summary>  ocr task failed sub dir under the main task dir
        ''' </summary>
        Private Const C_PCT_OCR_FAILED_TASK_SUBDIR = "OCRTasks-fehlgeschlagen"

#End Region

#Region "Constants and variables"

        ''' <summary> Zeit, die maximal in bis zur letzten Neu-Erzeugung der Preview Files vergangen sein darf
        ''' </summary>
        Private Shared C_RETRIGGER_CYCLE_TIME As TimeSpan = TimeSpan.FromDays(7)

        ''' <summary> Kurze Zeit in Min, die ab Erstellung die MD5-Hashwerte auf Dateiebene verglichen werden könnten
        ''' </summary>
        Private Shared C_REACTIVATION_TIME_DUE As TimeSpan = TimeSpan.FromMinutes(10)

        ''' <summary> Object for locking the trigger
        ''' </summary>
        Private _theObjectTriggerLock As New Object()

        ''' <summary> Filelock for locking the trigger
        ''' </summary>
        Private _theTriggerLock As FileLock

        ''' <summary> Lock controlling the trigger (semaphore)
        ''' </summary>
        Private _theLockCounter As Integer

        ''' <summary> list of akten triggered so far
        ''' </summary>
        Private _lstTriggeredAkte As List(Of String)

        ''' <summary> Objekt zum Synch
        ''' </summary>
        Private _theObjectNewDispatchLock As New Object()

        ''' <summary> list of new task to dispaatch 
        ''' </summary>
        Private _lstNewFileToDispatch As List(Of String)

        ''' <summary> Index Aktuelle Task in der Liste neue dispatched wurde
        ''' </summary>
        Private _iNewCurrDispatchedIdx As Integer

        ''' <summary> falls certian locking for WSTK_ON_DISPATCH(056) has been requested..
        ''' </summary>
        Private _dicLockedFiles As Dictionary(Of String, IO.FileStream)

        '----------------------------------------------------------------------------------------------------

        ''' <summary> lokale Tracer Referenz
        ''' </summary>
        Private _tracer As clsTraceNet

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Ticks Mod 1000 gives a suffix from 0 to 999. Ticks ending in 4321 give
        ''' "PreviewCreation321".
        ''' </summary>
        Public Sub New()

            '- unique name based on the local time
            _tracer = New clsTraceNet("PreviewCreation" + (Now.Ticks Mod 1000).ToString())

            ' The lock file lives in the task root. When that root is in DatPath, all workstations
            ' share it. It is taken only in pctBeginTrigger.
            _theTriggerLock = New FileLock(ThePCTRetriggerLockFile)
            _theLockCounter = 0

            _lstTriggeredAkte = New List(Of String)()

            _dicLockedFiles = New Dictionary(Of String, IO.FileStream)()

            'Neu
            _lstNewFileToDispatch = New List(Of String)()
            ' -1 means no task handed out yet. _pctCurrentTaskFile treats it like 0.
            _iNewCurrDispatchedIdx = -1

        End Sub

        ''' <summary>
        ''' Runs once before the first use of the class, so the task dirs exist and the old
        ''' structure is removed before any task file is written.
        ''' </summary>
        Shared Sub New()
            init()
        End Sub

#End Region

#Region "Properties"

        ''' <summary> Should we create searchable PDF
        ''' </summary>
        Public Shared ReadOnly Property ShouldCreateSearchablePDF As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary> soll zur Vorschauerzeugung die alte Variante (eigene Methode) oder die neue OCR Version (adobe) genutzt werden?
        ''' </summary>
        Public Shared ReadOnly Property IsGgfPDFErstellen107RAW_ByTask As Boolean
            Get
                Return Tools.IsGgfPDFErstellen107RAW_ByTask
            End Get
        End Property


        ''' <summary> Root dir of DMS Data Source, implicit if it local, otherwise the use the DATAPATH of RA Runtime 
        ''' </summary>
        Public Shared ReadOnly Property ThePCTRootDir As String
            Get
                ' A Static local caches the resolved root for the life of the process. Later
                ' changes to the ini are not seen until restart. The value is cached only when it
                ' is not empty.
                Static sRootDir As String = String.Empty

                If String.IsNullOrEmpty(sRootDir) Then

                    Dim sDefTaskRootDir As String =
                        RARuntime.Instance.RAPlatz.sDatPath.CombinePath(C_PCT_ROOT_DIR)

                    ' The explanation text is written next to TaskRootDir each time the root is
                    ' resolved.
                    RARuntime.Instance.RAPutProfile(C_PCT_INI_SECTION, C_PCT_ROOT_DIR_INFO_INI_KEY,
                       C_PCT_ROOT_DIR_INFO_INI_VALUE, Main.Settings.g_sEloAktIni)

                    ' A local EAkte uses the temp path, so its tasks are not shared with other
                    ' workstations.
                    If DMSSettings.IstLokaleEAkte Then
                        '- lokal
                        sRootDir = IO.Path.GetTempPath

                    Else
                        '-- not local <ra>\<eloakt>   Ar\PreviewCreation
                        sRootDir = RARuntime.Instance.RAGetProfile(C_PCT_INI_SECTION, C_PCT_ROOT_DIR_INI_KEY,
                           sDefTaskRootDir, Main.Settings.g_sEloAktIni)

                        ' An empty ini value falls back to the default under this workstation's
                        ' DatPath.
                        If String.IsNullOrEmpty(sRootDir) Then
                            sRootDir = RARuntime.Instance.RAPlatz.sDatPath.CombinePath(C_PCT_ROOT_DIR)

                        ElseIf sRootDir.ToLower.IndexOf(C_PCT_ROOT_IN_DATPATH) >= 0 Then
                            '-- wurde <DATPATH> verwendet?
                            '-- nun wird der DATPATH des aktuellen Arbeitsplatzes verwendet
                            sRootDir = Replace(sRootDir, C_PCT_ROOT_IN_DATPATH, String.Empty, Compare:=CompareMethod.Text)
                            ' Example: "<DATPATH>ar\X\" loses the marker, case-insensitively, and
                            ' "ar\X\" is combined with this workstation's sDatPath.
                            sRootDir = RARuntime.Instance.RAPlatz.sDatPath.CombinePath(sRootDir)

                        End If
                    End If
                End If

                Return sRootDir

            End Get
        End Property


        ''' <summary> get the task directory
        ''' </summary>
        Public Shared ReadOnly Property ThePCTTaskDir As String
            Get
                Return ThePCTRootDir.CombinePath(C_PCT_TASK_SUBDIR)

            End Get
        End Property

        ''' <summary> get the task directory
        ''' </summary>
        Public Shared ReadOnly Property ThePCTOCRTaskDir As String
            Get
                Return ThePCTRootDir.CombinePath(C_PCT_OCR_TASK_SUBDIR)

            End Get
        End Property

        ''' <summary> get the task directory
        ''' </summary>
        Public Shared ReadOnly Property ThePCTOCRTaskFailedDir As String

            Get
                Return ThePCTRootDir.CombinePath(C_PCT_OCR_FAILED_TASK_SUBDIR)
            End Get
        End Property


        ''' <summary> get the lock file during monitoring
        ''' </summary>
        Public Shared ReadOnly Property ThePCTRetriggerLockFile As String
            Get
                Return ThePCTRootDir.CombinePath(C_PCT_LOCK_FILENAME)
            End Get
        End Property

        ''' <summary> get the akten nummern files
        ''' </summary>
        Public Shared ReadOnly Property ThePCTAktenListFile As String
            Get
                Return ThePCTRootDir.CombinePath(C_PCT_AKTE_LISTFILE)
            End Get
        End Property


#End Region

#Region "Public Methods"

        ''' <summary> create file path for the recid
        ''' </summary>
        <Obsolete>
        Public Shared Function pctMakeFilePath(iRecID As Integer) As String
            Return ThePCTTaskDir.CombinePath(String.Format(C_PCT_FILENAME_FORMAT, iRecID))
        End Function


        ''' <summary> create file path for the recid ans am new task
        ''' </summary>
        <Obsolete>
        Public Shared Function pctMakeNewFilePath(iRecID As Integer) As String
            Return ThePCTTaskDir.CombinePath(String.Format(C_PCT_NEWTASKFILE_FORMAT, iRecID))
        End Function

        ''' <summary> create file path for the recid ans am new DMSDocument
        ''' </summary>
        Public Shared Function pctMakeNewFilePath(iRecID As Integer, bOCR As Boolean) As String
            Dim sResult As String

            If bOCR Then
                ' Example: 4711 with OCR gives "Tasks\ocr+4711.pctn". OCR tasks go to the same
                ' Tasks dir, not to OCRTasks.
                sResult = ThePCTTaskDir.CombinePath(String.Format(C_PCT_TASK_OCR_PREFIX + C_PCT_NEWTASKFILE_FORMAT, iRecID))
            Else
                sResult = ThePCTTaskDir.CombinePath(String.Format(C_PCT_NEWTASKFILE_FORMAT, iRecID))

            End If

            Return sResult
        End Function

        ''' <summary> create the task file for the given record (rec number)
        ''' </summary>
        Public Shared Function pctCreateFor(iRecID As Integer, Optional bNew As Boolean = False) As Boolean
            Return pctCreateFor(iRecID, bNew, False)
        End Function

        ''' <summary> create the task file for the given record (rec number)
        ''' </summary>
        Public Shared Function pctCreateFor(doc As DMSDocumentFields, Optional bNew As Boolean = False) As Boolean
            Try
                Using d As New DMSDocument(doc)
                    ' No task is created when the PDF is already up to date. That returns False,
                    ' the same as an error or an existing task.
                    If d.isPDFUptodate Then
                        Return False
                    End If

                    Return pctCreateFor(doc.RecordID, bNew, doc.OriginFileNeedOCR)
                End Using

            Catch ex As Exception
                ' Errors are reported and the result is False.
                Tools.ErrorMessage(ex)
            End Try

            Return False

        End Function

        ''' <summary> create the task file for the given record (rec number)
        ''' </summary>
        Public Shared Function pctCreateFor(doc As DMSDocumentFields, ds As DataSources.DMSDocumentDataSourceBase, Optional bNew As Boolean = False) As Boolean
            Try
                Using d As New DMSDocument(ds, doc)
                    If d.isPDFUptodate Then
                        Return False
                    End If

                    Return pctCreateFor(doc.RecordID, bNew, doc.OriginFileNeedOCR)
                End Using

            Catch ex As Exception
                Tools.ErrorMessage(ex)
            End Try

            Return False

        End Function

        ''' <summary> create the task file for the given record (rec number)
        ''' </summary>
        Public Shared Function pctCreateFor(iRecID As Integer, bNew As Boolean, bOCR As Boolean) As Boolean
            Dim bResult As Boolean = False
            Dim sTaskFile As String = "???"

            Tools.EA_DeBug("IN pctCreateFor(): ", String.Format("Rec: {0}, OCR: {1}", iRecID, bOCR))

            Try
                sTaskFile = clsPreviewCreationTask.pctMakeNewFilePath(iRecID, bOCR)
                Tools.EA_DeBug("pctCreateFor(): ", String.Format("Taskfile wird nun erstellt (RecID: {0}), OCR: {1}", iRecID, bOCR))

                ' No task is written if either the queued file or its ".inbearbeitung" form
                ' exists, so a record that is queued or in work is not added again. The result is
                ' then False.
                If Not IO.File.Exists(sTaskFile) AndAlso Not IO.File.Exists(sTaskFile + C_PCT_TASK_ON_DISPATCH_SUFFIX) Then
                    '- Full Creation of task file

                    IO.File.WriteAllText(sTaskFile, C_PCT_TASK_FILECONTENT)
                    ' True only when this call wrote the file. The content is a placeholder,
                    ' because the record id is read back from the file name.
                    bResult = True
                Else
                    bResult = False
                End If

            Catch ex As Exception
                ' Errors are only logged, and the result stays False.
                Tools.EA_DeBug(ex.Message)
            End Try

            Tools.EA_DeBug("OUT pctCreateFor(): ", String.Format("Rec: {0}, OCR: {1}, File: {2}, Result: {3}", iRecID, bOCR, sTaskFile, bResult))
            Return bResult

        End Function


        ''' <summary> starts the PDFCreationService if necessary
        ''' </summary>
        Public Shared Function pctShouldStartPDFDaemon() As Boolean
            '- there is always a daemon running as all code are in one exe
            Return True
        End Function


        ''' <summary> starts the PDFCreationService if necessary
        ''' </summary>
        Public Shared Function pctStartPDFDaemon(Optional bForce As Boolean = False) As Boolean
            Return True
        End Function

        ''' <summary> get the task statistic of the task dir
        ''' Note: it should not used
        ''' </summary>
        ''' <param name="iWholeTaskCount"></param>
        ''' <param name="iTaskOnDispatch"></param>
        ''' 
        <Obsolete("use clsQueueStatus instead")>
        Public Shared Sub pctGetQueueStatus(ByRef iWholeTaskCount As Integer, ByRef iTaskOnDispatch As Integer)

            ' Errors are swallowed and the ByRef counts keep the values passed in.
            Try
                Dim sTaskDir As String = clsPreviewCreationTask.ThePCTTaskDir
                Dim sTaskPattern As String = C_PCT_ALL_TASK_PATTERN

                ' "*.pct*" also matches the ".inbearbeitung" forms, so the whole count includes
                ' tasks in work.
                Dim sTasks() As String = IO.Directory.GetFiles(sTaskDir, sTaskPattern)
                iWholeTaskCount = sTasks.Length

                sTaskPattern = C_PCT_ALL_TASK_ON_DISPATCH_PATTERN

                sTasks = IO.Directory.GetFiles(sTaskDir, sTaskPattern)
                iTaskOnDispatch = sTasks.Length

                Tools.EA_DeBug("IN pctGetQueueStatus(): ", String.Format("Gesamt: {0}, In Bearbeitung: {1}", iWholeTaskCount, iTaskOnDispatch))

            Catch ex As Exception
            End Try

        End Sub


        ''' <summary> mark the begin of a trigger
        ''' only one trigger can start at the same time
        ''' </summary>
        ''' <returns>true if the trigger was set successfully</returns>
        Public Function pctBeginTrigger() As Boolean

            ' Without the retrigger parameter, False is returned and the file lock is never
            ' touched.
            If Not Tools.IsGgfPDFErstellen107RAW_Retriggern Then
                Tools.EA_DeBug("pctBeginTrigger() steht unter Parameter 283/#PDF#", "")
                Return False
            End If

            Dim bResult As Boolean = False

            _tracer.funcIn()

            Try
                SyncLock _theObjectTriggerLock
                    ' Only the first call takes the file lock. While the counter is above zero,
                    ' further calls return False and leave the counter unchanged.
                    If _theLockCounter <= 0 Then
                        '- Note: for the first time only! otherwise..
                        bResult = _theTriggerLock.Lock(Environment.MachineName)
                        ' The counter is raised only when the file lock was obtained.
                        If bResult Then
                            _theLockCounter += 1
                            '- open trigger list
                            openTriggerList()

                            '- prüfen ob trigger abgeschlossen ist
                            bResult = Not Me.pctIsTriggerComplete(True)

                        End If
                    End If
                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut(bResult.ToString())

            Return bResult
        End Function

        ''' <summary> mark the end of a trigger
        ''' only one trigger can start at the same time
        ''' Caution: Should only call if pctBeginTrigger returns True!
        ''' </summary>
        Public Sub pctEndTrigger()

            _tracer.funcIn()

            Try
                SyncLock _theObjectTriggerLock
                    '- das muss dekrementiert werden, denn wenn aus pctTriggerAkte gerufen wurde,
                    '- dieser pctBeginTrigger() und pctEndTrigger() auch rufen..
                    _theLockCounter -= 1
                    ' The file lock is released and the Akten list written only when the last
                    ' holder ends. The counter is clamped so an extra call cannot drive it below
                    ' zero.
                    If _theLockCounter <= 0 Then
                        '- 1. (somit letzter lock close) Die Aktenliste zurücksetzen
                        _theTriggerLock.Unlock()
                        _theLockCounter = 0
                        closeTriggerList()
                    End If
                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()

        End Sub

        ''' <summary> Akte triggern
        ''' </summary>
        ''' <param name="sAkte">Akte</param>
        ''' <returns>true if begin successed</returns>
        Public Function pctBeginTriggerAkte(sAkte As String) As Boolean
            Dim bResult As Boolean = True

            _tracer.funcIn("Akte: {0}", sAkte)

            Try
                SyncLock _theObjectTriggerLock
                    ' False when the Akte is already recorded for this run. The list is loaded
                    ' from file at pctBeginTrigger, so a restarted run skips Akten it finished
                    ' before.
                    bResult = Not _lstTriggeredAkte.Contains(sAkte)

                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("Akte: {0}, Result: {1}", sAkte, bResult)

            Return bResult

        End Function

        ''' <summary> end of trigger aktre..
        ''' </summary>
        ''' <param name="sAkte"></param>
        Public Sub pctEndTriggerAkte(sAkte As String)

            _tracer.funcIn("Akte: {0}", sAkte)

            Try
                SyncLock _theObjectTriggerLock
                    If Not _lstTriggeredAkte.Contains(sAkte) Then
                        ' flushTriggerList rewrites the whole list into the file, so the file
                        ' always matches the in-memory list.
                        _lstTriggeredAkte.Add(sAkte)

                        '- append to file
                        flushTriggerList()
                    End If

                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("Akte: {0}", sAkte)
        End Sub


        ''' <summary> mark this trigger as reseted
        ''' </summary>
        Public Sub pctTriggerReset()

            _tracer.funcIn()

            Try
                ' Resetting clears the flag and removes the list, so the next run starts with no
                ' Akte marked as done. File.Delete does not throw when the file is missing.
                RARuntime.Instance.RAPutProfileInteger(
                    C_PCT_INI_SECTION,
                    C_PCT_INI_TRIGGER_COMPLETE_KEY, 0,
                    Main.Settings.g_sEloAktIni)

                '- remove the trigger akte list
                IO.File.Delete(ThePCTAktenListFile)

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()

        End Sub

        ''' <summary> mark this trigger as completed
        ''' </summary>
        Public Sub pctTriggerComplete()

            _tracer.funcIn()

            Try
                ' Only the value 11 means complete; any other stored value reads as not complete.
                ' The time is written with Now.ToString() and read back with DateTime.TryParse,
                ' both using the current culture.
                RARuntime.Instance.RAPutProfileInteger(
                    C_PCT_INI_SECTION,
                    C_PCT_INI_TRIGGER_COMPLETE_KEY,
                    C_PCT_INI_TRIGGER_COMPLETE_VALUE,
                    Main.Settings.g_sEloAktIni)

                RARuntime.Instance.RAPutProfile(
                    C_PCT_INI_SECTION,
                    C_PCT_INI_LAST_TRIGGER_TIME_KEY,
                    Now.ToString(),
                    Main.Settings.g_sEloAktIni)


            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()

        End Sub

        ''' <summary> is this trigger complete
        ''' </summary>
        ''' <returns>true if trigger is completed, false otherwise</returns>
        Public Function pctIsTriggerComplete(Optional bAutoReset As Boolean = False) As Boolean
            Dim bResult As Boolean = False

            Try
                '- complete?
                bResult =
                    RARuntime.Instance.RAGetProfileInteger(
                    C_PCT_INI_SECTION,
                    C_PCT_INI_TRIGGER_COMPLETE_KEY,
                    0,
                    Main.Settings.g_sEloAktIni) =
                    C_PCT_INI_TRIGGER_COMPLETE_VALUE


                If bResult Then
                    '-- last trigger after "due" ?
                    Dim sLastTriggerTime As String =
                        RARuntime.Instance.RAGetProfile(
                        C_PCT_INI_SECTION,
                        C_PCT_INI_LAST_TRIGGER_TIME_KEY,
                        Now.ToString(),
                        Main.Settings.g_sEloAktIni)

                    ' A missing time key defaults to Now, which gives an age of zero and so counts
                    ' as complete. An unparseable value leaves the result as complete.
                    Dim dtLastTriggerTime As DateTime = Now
                    If DateTime.TryParse(sLastTriggerTime, dtLastTriggerTime) Then
                        ' The cycle is 7 days. A run completed 3 days ago is still complete. One
                        ' completed 8 days ago is not, and with bAutoReset a new run starts.
                        bResult = Now - dtLastTriggerTime < C_RETRIGGER_CYCLE_TIME

                        If Not bResult Then
                            If bAutoReset Then
                                '-- reset and start again..
                                pctTriggerReset()

                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            Return bResult
        End Function

        '----------------------------------------------------------------------------------------------------
        ' New Dispatching..
        '----------------------------------------------------------------------------------------------------


        ''' <summary> start task dispatching only new task files
        ''' </summary>
        ''' <returns>true if we have new files to dispatch</returns>
        Public Function pctBeginNewTaskDispatch() As Boolean
            ' ShouldCreateSearchablePDF is always True, so this call always goes to the overload
            ' below.
            If clsPreviewCreationTask.ShouldCreateSearchablePDF Then Return pctBeginNewTaskDispatch(True)

            Dim bResult As Boolean = False

            _tracer.funcIn()

            Try
                SyncLock _theObjectNewDispatchLock
                    Dim sTaskDir As String = clsPreviewCreationTask.ThePCTTaskDir
                    Dim sTaskPattern As String = C_PCT_NEWTASKFILE_PATTERN

                    _tracer.logInfo("Task pattern: {0}{1}", sTaskDir, sTaskPattern)
                    Dim sTasks() As String = IO.Directory.GetFiles(sTaskDir, sTaskPattern)
                    _tracer.logInfo("{0} Files found.", sTasks.Length)

                    ' The list is replaced by a fresh snapshot, and the index is reset so the
                    ' first pick starts at entry 0.
                    _lstNewFileToDispatch = sTasks.ToList()
                    _iNewCurrDispatchedIdx = -1

                    bResult = _lstNewFileToDispatch IsNot Nothing AndAlso _lstNewFileToDispatch.Count > 0

                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("Result: {0}", bResult)
            Return bResult

        End Function


        ''' <summary> start task dispatching only new task files
        ''' </summary>
        ''' <returns>true if we have new files to dispatch</returns>
        Public Function pctBeginNewTaskDispatch(bInclOCRSubDir As Boolean) As Boolean
            Dim bResult As Boolean = False

            _tracer.funcIn()
            Try
                SyncLock _theObjectNewDispatchLock
                    ' The list is a snapshot of the ".pctn" files at this moment. Tasks added
                    ' later by other workstations are seen only at the next begin.
                    If _lstNewFileToDispatch IsNot Nothing Then _lstNewFileToDispatch.Clear()
                    _lstNewFileToDispatch = New List(Of String)()

                    bInclOCRSubDir = False
                    Dim sTaskDir As String
                    Dim sTaskPattern As String
                    Dim sTasks() As String

                    If bInclOCRSubDir Then
                        sTaskDir = clsPreviewCreationTask.ThePCTOCRTaskDir
                        sTaskPattern = C_PCT_NEWTASKFILE_PATTERN

                        _tracer.logInfo("Task pattern: {0}{1}", sTaskDir, sTaskPattern)
                        sTasks = IO.Directory.GetFiles(sTaskDir, sTaskPattern)
                        _tracer.logInfo("{0} Files found.", sTasks.Length)

                        _lstNewFileToDispatch.AddRange(sTasks)
                    End If

                    sTaskDir = clsPreviewCreationTask.ThePCTTaskDir
                    sTaskPattern = C_PCT_NEWTASKFILE_PATTERN

                    _tracer.logInfo("Task pattern: {0}{1}", sTaskDir, sTaskPattern)
                    ' GetFiles throws when the dir is missing. The error is logged and the result
                    ' is False.
                    sTasks = IO.Directory.GetFiles(sTaskDir, sTaskPattern)
                    _tracer.logInfo("{0} Files found.", sTasks.Length)

                    _lstNewFileToDispatch.AddRange(sTasks)

                    _iNewCurrDispatchedIdx = -1
                    bResult = _lstNewFileToDispatch IsNot Nothing AndAlso _lstNewFileToDispatch.Count > 0
                End SyncLock
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("Result: {0}", bResult)

            Return bResult

        End Function


        ''' <summary> is OCR Task
        ''' </summary>
        ''' <returns></returns>
        Public Function pctCurrentTaskIsOCRTask() As Boolean
            Dim bResult As Boolean = False

            Try
                Dim sFile As String = _pctCurrentTaskFile()
                If Not String.IsNullOrEmpty(sFile) Then
                    sFile = IO.Path.GetFileName(sFile)
                    ' The prefix check is case-sensitive. _pctRecIDFromTaskFile lowercases the
                    ' name before stripping the prefix.
                    bResult = sFile.StartsWith(C_PCT_TASK_OCR_PREFIX)
                End If

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            Return bResult
        End Function

        ''' <summary> Begin dispatching only new subfolder task files..
        ''' </summary>
        ''' <returns>true if need a new file</returns>
        Public Function pctRequeueCurrentTask(bOCROnly As Boolean) As Boolean

            Return False
        End Function



        ''' <summary> one of new files is dispatched..
        ''' </summary>
        ''' <returns></returns>
        Public Function pctCurrentTaskFailed(bOCROnly As Boolean) As Boolean
            Return False
        End Function

        ''' <summary> reserve the next file to be differ, mark it as blocked 
        ''' </summary>
        ''' <returns>RECID OF THE TASK OTHERWISE -1 </returns>
        Public Function pctNextNewTaskToDispatch() As Integer
            Dim iResult As Integer = -1

            _tracer.funcIn("Current index: {0}", _iNewCurrDispatchedIdx)

            Try
                SyncLock _theObjectNewDispatchLock
                    ' Once the index has reached the end of the list, -1 is returned.
                    If _lstNewFileToDispatch.Count > 0 AndAlso _iNewCurrDispatchedIdx < _lstNewFileToDispatch.Count Then
                        If _iNewCurrDispatchedIdx < 0 Then _iNewCurrDispatchedIdx = 0
                        For i As Integer = _iNewCurrDispatchedIdx To (_lstNewFileToDispatch.Count - 1)
                            Dim s As String = _lstNewFileToDispatch(i)
                            ' The index moves past every entry it tries, even when locking fails.
                            ' A file claimed by another workstation is therefore skipped for the
                            ' rest of this round. After a success the index points one past the
                            ' current task, and _pctCurrentTaskFile relies on that.
                            _iNewCurrDispatchedIdx = i + 1

                            If lockFileToDispatch(s) Then
                                '-- locking successful
                                '-- read the recid
                                iResult = _pctRecIDFromTaskFile(s)
                                Exit For

                            End If
                        Next
                    End If

                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("TaskNr: {0}, Next index: {1}", iResult, _iNewCurrDispatchedIdx)
            Return iResult
        End Function

        ''' <summary> complete dispatch..
        ''' </summary>
        ''' <param name="iRecID">recid</param>
        ''' <param name="bComplete">true if complete, otherwise release the file</param>
        Public Sub pctCompleteNewTaskToDispatch(iRecID As Integer, bComplete As Boolean)
            Dim bResult As Boolean = True
            _tracer.funcIn("TaskNr: {0}, Should complete: {1}", iRecID, bComplete)

            Try
                SyncLock _theObjectNewDispatchLock
                    ' Completion always applies to the current task at index - 1, never to a file
                    ' looked up by iRecID. A mismatch is only logged.
                    Dim sFile As String = _pctCurrentTaskFile()
                    Dim iCurrentRecID As Integer = _pctRecIDFromTaskFile(sFile)
                    If iCurrentRecID <> iRecID Then
                        _tracer.logErr("CurrentRecID: {0}, requested: {1}, file: {2}",
                            iCurrentRecID, iRecID, sFile)
                    End If

                    ' bComplete True deletes the on-dispatch file, which finishes the task. False
                    ' renames it back to its queued name, so any workstation can pick it again.
                    bResult = unlockFileToDispatch(sFile, bComplete)
                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
                bResult = False
            End Try

            _tracer.funcOut("TaskNr: {0}, Completed: {1}", iRecID, bResult)
        End Sub

        ''' <summary> End dispatching new task file..
        ''' </summary>
        Public Sub pctEndNewTaskDispatch()

            _tracer.funcIn()

            Try
                SyncLock _theObjectNewDispatchLock
                    If Not _lstNewFileToDispatch Is Nothing Then
                        '- Is requestsed but not already completed,
                        '- therefore should release that
                        For Each sLock In _lstNewFileToDispatch
                            ' Entries that are no longer held, such as completed ones, are skipped
                            ' by unlockFileToDispatch. Entries still held are renamed back to
                            ' their queued names.
                            unlockFileToDispatch(sLock, False)
                        Next
                    End If

                    _lstNewFileToDispatch.Clear()
                    _iNewCurrDispatchedIdx = -1

                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()
        End Sub


        ''' <summary> create the task file for the given record (rec number)
        ''' </summary>
        Friend Sub pctAddNewTask(iRecID As Integer, bOCR As Boolean)

            _tracer.funcIn("TaskID: {0}, OCR: {1}", iRecID, bOCR)

            Try
                SyncLock _theObjectNewDispatchLock
                    If _lstNewFileToDispatch Is Nothing Then _lstNewFileToDispatch = New List(Of String)()

                    If _lstNewFileToDispatch.Count = 1 Then
                        _iNewCurrDispatchedIdx = -1

                    End If

                    'call old method ;)
                    Call pctCreateFor(iRecID, True, bOCR)

                    ' The path is added even when pctCreateFor wrote nothing because the task
                    ' already existed. The list can therefore hold the same task more than once.
                    Dim sTaskFile As String = pctMakeNewFilePath(iRecID, bOCR)
                    _lstNewFileToDispatch.Add(sTaskFile)
                    _tracer.logInfo(sTaskFile)
                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("TaskID: {0}, OCR: {1}", iRecID, bOCR)

        End Sub

        ''' <summary> add new task on dispatch 
        ''' </summary>
        Friend Sub pctAddNewTaskOnDispatch(iRecID As Integer, bOCR As Boolean)

            _tracer.funcIn("TaskID: {0}, OCR: {1}", iRecID, bOCR)

            Try
                SyncLock _theObjectNewDispatchLock
                    If _lstNewFileToDispatch Is Nothing Then _lstNewFileToDispatch = New List(Of String)()

                    If _lstNewFileToDispatch.Count = 0 Then
                        _iNewCurrDispatchedIdx = -1

                    End If

                    Call pctCreateFor(iRecID, True, bOCR)


                    ' The new task is renamed at once to its on-dispatch form so that no dispatch
                    ' round picks it up. No stream is held and it is not in _dicLockedFiles, so
                    ' reactivateTaskOnDispatch re-queues it once it is 10 minutes old.
                    Dim sTaskFileNew As String = pctMakeNewFilePath(iRecID, bOCR)
                    _lstNewFileToDispatch.Add(sTaskFileNew)

                    ' If pctCreateFor found only an existing ".inbearbeitung" file, nothing is
                    ' written here and nothing is moved.
                    If IO.File.Exists(sTaskFileNew) Then
                        Dim sTaskFileOnDispatch As String = sTaskFileNew + C_PCT_TASK_ON_DISPATCH_SUFFIX
                        IO.File.Move(sTaskFileNew, sTaskFileOnDispatch)
                        _tracer.logInfo("New Task as being dispatched: {0}", sTaskFileOnDispatch)
                    End If
                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("TaskID: {0}, OCR: {1}", iRecID, bOCR)

        End Sub


        ''' <summary> Task aus der Liste rausnehem, die schon bearbeitet sind..
        ''' bei OCR Leser, der mehr als 1000 Dateien hat.
        ''' </summary>
        Friend Sub pctShrinkNewTaskList()

            _tracer.funcIn()

            Try
                SyncLock _theObjectNewDispatchLock
                    If _lstNewFileToDispatch Is Nothing Then Exit Sub

                    ' Shrinking starts only once at least 10 entries have been handed out.
                    ' Example: an index of 25 removes 25 entries and leaves the index at 0, so the
                    ' next pick continues with the same file.
                    If _iNewCurrDispatchedIdx < 10 Then
                        Exit Sub
                    End If

                    '- es gibt mindestens 10 Task, die schon bearbeitet werden
                    Dim iCurrIdx As Integer = _iNewCurrDispatchedIdx
                    For i = 0 To _iNewCurrDispatchedIdx - 1
                        _lstNewFileToDispatch.RemoveAt(0)
                        iCurrIdx = iCurrIdx - 1
                    Next

                    ' With the index at 0, _pctCurrentTaskFile returns Nothing until the next task
                    ' is picked. The current task must therefore be completed before this is
                    ' called.
                    _iNewCurrDispatchedIdx = iCurrIdx

                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()

        End Sub

        ''' <summary> Vorhandene (oder in Bearbeitung) Tasks für Recid zurückgeben
        ''' </summary>
        ''' <param name="iRecID">Recid</param>
        ''' <returns>string liste </returns>
        Public Function pctFindTasks(iRecID As Integer, Optional bInclOCRDir As Boolean = True) As List(Of String)
            Dim lstResult As New List(Of String)()

            _tracer.funcIn("TaskID: {0}", iRecID)

            Try
                ' The pattern is built from the non-OCR name, e.g. "4711.pctn.*". The second
                ' search prefixes it with "ocr+".
                Dim sFilePattern As String =
                    IO.Path.GetFileName(pctMakeNewFilePath(iRecID, False)) + ".*"

                Dim sTasks As String()
                Dim sSearchDir = ThePCTTaskDir

                sTasks = IO.Directory.GetFiles(sSearchDir, sFilePattern, IO.SearchOption.TopDirectoryOnly)
                lstResult.AddRange(sTasks)
                _tracer.logInfo("TaskID: {0}, Pattern: {1}, Dir: {2},  Found: {3}", iRecID, sFilePattern, sSearchDir, sTasks.Count)

                sFilePattern = C_PCT_TASK_OCR_PREFIX + sFilePattern
                sTasks = IO.Directory.GetFiles(sSearchDir, sFilePattern, IO.SearchOption.TopDirectoryOnly)
                lstResult.AddRange(sTasks)
                _tracer.logInfo("TaskID: {0}, Pattern: {1}, Dir: {2},  Found: {3}", iRecID, sFilePattern, sSearchDir, sTasks.Count)

                bInclOCRDir = False
                If bInclOCRDir Then
                    sSearchDir = ThePCTOCRTaskDir

                    sTasks = IO.Directory.GetFiles(sSearchDir, sFilePattern, IO.SearchOption.TopDirectoryOnly)
                    lstResult.AddRange(sTasks)
                    _tracer.logInfo("TaskID: {0}, Pattern: {1}, Dir: {2},  Found: {3}", iRecID, sFilePattern, sSearchDir, sTasks.Count)

                End If

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("TaskID: {0}, Found: {1}", iRecID, lstResult.Count)

            Return lstResult
        End Function


        ''' <summary> Takeover the given tasks within the given time limit
        ''' </summary>
        ''' <param name="iRecID"></param>
        ''' <param name="iTimeOutSec"></param>
        ''' <returns>true if taken over, false if the wait timed out</returns>
        Friend Function tryToTakeOverTask(iRecID As Integer, iTimeOutSec As Long) As Boolean
            Dim bResult As Boolean = False

            _tracer.funcIn("TaskID: {0}, TimeOutSec: {1}", iRecID, iTimeOutSec)

            Try
                Dim tsTimeOut As TimeSpan = TimeSpan.FromSeconds(iTimeOutSec)
                Dim tsCurrWaiting As TimeSpan = TimeSpan.FromMilliseconds(100)
                ' Both the plain and the "ocr+" names are searched, and the first hit is taken.
                Dim lstTasks = pctFindTasks(iRecID, False)

                If lstTasks IsNot Nothing AndAlso lstTasks.Count > 0 Then
                    Dim sTaskFile As String = lstTasks.FirstOrDefault()
                    Dim bLock As Boolean

                    ' Polls every 100 ms. With iTimeOutSec = 5 that is about 50 lock attempts. The
                    ' loop ends early when the file disappears or the lock succeeds.
                    Do While IO.File.Exists(sTaskFile)
                        bLock = lockFileToDispatch(sTaskFile)

                        If bLock Then Exit Do

                        '- try again
                        Thread.Sleep(100)

                        If tsCurrWaiting >= tsTimeOut Then
                            '- waited too long..
                            bResult = True
                            Exit Do

                        End If

                        tsCurrWaiting = tsCurrWaiting + TimeSpan.FromMilliseconds(100)
                    Loop

                End If

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("TaskID: {0}, TimeOut: {1}", iRecID, bResult)

            ' True when no task was found, when the file vanished or when it was locked. False
            ' only after the wait ran out.
            Return Not bResult

        End Function

#End Region

#Region "Hilfsmethoden"

        ''' <summary> Initializes the directories
        ''' </summary>
        Protected Shared Sub init()
            ' Errors here, for example an unreachable DatPath, are only logged. Later file calls
            ' then fail on their own.
            Try
                Dim sTaskRootDir As String = ThePCTRootDir
                Dim sTaskDir As String = ThePCTTaskDir

                If Not IO.Directory.Exists(sTaskRootDir) Then
                    IO.Directory.CreateDirectory(sTaskRootDir)
                End If

                If Not IO.Directory.Exists(sTaskDir) Then
                    IO.Directory.CreateDirectory(sTaskDir)

                End If

                '-- and remove old structure
                removeOldTaskDir()

            Catch ex As Exception
                Tools.EA_DeBug(ex.Message)
            End Try
        End Sub

        ''' <summary> removes all old task root dir
        ''' </summary>
        Private Shared Sub removeOldTaskDir()
            Try
                ' All deletions share one Try, so a failure stops the ones after it. The failed
                ' dir is deleted without recursion, so it is removed only when empty.
                Dim sTaskDir As String = RARuntime.Instance.RAPlatz.sDatPath.CombinePath(C_PCT_ROOT_DIR_OLD_1)
                If IO.Directory.Exists(sTaskDir) Then
                    IO.Directory.Delete(sTaskDir, True)
                End If

                If IO.Directory.Exists(ThePCTOCRTaskDir) Then
                    IO.Directory.Delete(ThePCTOCRTaskDir, True)
                End If

                If IO.Directory.Exists(ThePCTOCRTaskFailedDir) Then
                    IO.Directory.Delete(ThePCTOCRTaskFailedDir)
                End If

            Catch ex As Exception
                Tools.EA_DeBug(ex.Message)
            End Try
        End Sub

        '------------------------------------------------------------------------------------------------------------------

        ''' <summary> remove all on dispatch files waiting for too long..
        ''' </summary>
        Public Sub reactivateTaskOnDispatch()
            _tracer.funcIn()

            '- platform independent
            reactivateTaskOnDispatch(C_PCT_TASKFILE_PATTERN, C_PCT_TASK_ON_DISPATCH_SUFFIX)

            '- for linux version old
            reactivateTaskOnDispatch(C_PCT_NEWTASKFILE_PATTERN, C_PCT_TASK_ON_DISPATCH_SUFFIX)

            '- for newer linux version
            reactivateTaskOnDispatch(C_PCT_NEWTASKFILE_PATTERN, C_PCT_TASK_ON_DISPATCH_SUFFIX_XXX)

            _tracer.funcOut()
        End Sub


        ''' <summary> Remove all new on dispatch files waiting for too long
        ''' </summary>
        ''' <param name="sTaskPattern">Task pattern</param>
        ''' <param name="sTaskOnDispatchSuffix">Task on dispatch suffix</param>
        Protected Sub reactivateTaskOnDispatch(sTaskPattern As String, sTaskOnDispatchSuffix As String)
            Try
                Dim sTaskDir As String = ThePCTTaskDir
                Dim sTaskFilePattern As String

                '- first the new task
                sTaskFilePattern = sTaskPattern + sTaskOnDispatchSuffix

                '- first the new task
                Dim lstOnDispatchTasks() As String =
                    IO.Directory.GetFiles(sTaskDir, sTaskFilePattern)

                Dim sTaskOnDispatch As String
                Dim sTaskFileName As String
                Dim tsDuration As TimeSpan

                Dim dtCurr As DateTime = DateTime.Now

                For Each sTaskOnDispatch In lstOnDispatchTasks
                    Try
                        Dim fi As New IO.FileInfo(sTaskOnDispatch)
                        ' Age is taken from the file's creation time. With the 10 minute limit, a
                        ' file created 12 minutes ago is renamed back and one created 8 minutes
                        ' ago is left.
                        tsDuration = dtCurr - fi.CreationTime
                        If tsDuration >= C_REACTIVATION_TIME_DUE Then
                            sTaskFileName = sTaskOnDispatch.Replace(sTaskOnDispatchSuffix, "")
                            ' Example: "4711.pctn.inbearbeitung" becomes "4711.pctn". The move
                            ' fails while the owner still holds its exclusive stream, or when the
                            ' queued name already exists. Such errors are swallowed, so only files
                            ' nobody holds are re-queued.
                            IO.File.Move(sTaskOnDispatch, sTaskFileName)
                        End If

                    Catch ex As Exception
                    End Try
                Next


            Catch ex As Exception
            End Try
        End Sub

        ''' <summary> Open and load the existing trigger list
        ''' </summary>
        Protected Sub openTriggerList()

            _tracer.funcIn()

            Try
                Dim sAkteListFile As String = ThePCTAktenListFile

                ' The list is cleared first, so a missing file leaves an empty list.
                _lstTriggeredAkte.Clear()
                If Not IO.File.Exists(sAkteListFile) Then
                    '- keine triggerdate
                    Exit Sub
                End If

                '- Loadung old values
                Dim sVal As String = IO.File.ReadAllText(sAkteListFile)
                ' Entries are kept exactly as stored. An empty file yields a single empty entry.
                Dim lstTriggeredAkte As String() = sVal.Split(C_PCT_AKTE_LIST_SEPARATOR)
                _lstTriggeredAkte = lstTriggeredAkte.ToList()

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()

        End Sub

        ''' <summary> close the trigger list
        ''' </summary>
        Protected Sub closeTriggerList()

            _tracer.funcIn()

            Try
                '- closing the list
                flushTriggerList()
                ' The list is cleared after writing, so the next pctBeginTrigger reloads it from
                ' the file.
                _lstTriggeredAkte.Clear()

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()
        End Sub


        ''' <summary> flush the trigger list
        ''' </summary>
        Protected Sub flushTriggerList()

            _tracer.funcIn()

            Try
                ' An empty list is not written, so an existing file is left as it is.
                If _lstTriggeredAkte.Count <= 0 Then Exit Sub

                '- 2. trigger liste vom File lesen
                Dim sAkteListFile As String = ThePCTAktenListFile

                Dim sVal As String =
                    String.Join(C_PCT_AKTE_LIST_SEPARATOR, _lstTriggeredAkte.ToArray())

                '- append to file
                IO.File.WriteAllText(sAkteListFile, sVal)

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()
        End Sub


        ''' <summary> locks the file to be given away 
        ''' </summary>
        ''' <param name="sFile"></param>
        Protected Function lockFileToDispatch(sFile As String) As Boolean
            Dim fsOnDispatch As IO.FileStream = Nothing

            Try
                Dim sPathOnDispatch As String = sFile + C_PCT_TASK_ON_DISPATCH_SUFFIX
                If Not _dicLockedFiles.ContainsKey(sPathOnDispatch) Then
                    Try
                        ' If the on-dispatch name already exists, for example one left by
                        ' pctAddNewTaskOnDispatch or by another process, no rename happens. This
                        ' instance then takes it over if it can open the file exclusively.
                        If Not IO.File.Exists(sPathOnDispatch) Then
                            ' The rename is the claim that works across workstations sharing the
                            ' task dir. If another workstation renamed the file first, the source
                            ' is gone, Move throws, and the empty catch below returns False.
                            IO.File.Move(sFile, sPathOnDispatch)
                        End If

                        ' FileShare.None keeps every other process from opening the file while the
                        ' task runs. It also makes reactivateTaskOnDispatch's rename fail, so a
                        ' task that is really in work is never re-queued.
                        fsOnDispatch =
                            New IO.FileStream(sPathOnDispatch,
                                          IO.FileMode.Open,
                                          IO.FileAccess.ReadWrite,
                                          IO.FileShare.None)

                        _dicLockedFiles.Add(sPathOnDispatch, fsOnDispatch)

                        _tracer.logInfo("{0} is now locked for dispatching.", sFile)
                    Catch ex As Exception
                        '- locking not possible, maybe lock is hold by other process
                    End Try
                Else
                    fsOnDispatch = _dicLockedFiles(sPathOnDispatch)
                End If

            Catch ex As Exception
            End Try

            ' True exactly when this instance now holds an open stream on the on-dispatch file.
            Return fsOnDispatch IsNot Nothing
        End Function


        ''' <summary> unlock the given file
        ''' </summary>
        ''' <param name="sFile"></param>
        ''' <returns></returns>
        Protected Function unlockFileToDispatch(sFile As String, bComplete As Boolean) As Boolean
            Dim bResult As Boolean = True

            Try
                Dim sPathOnDispatch As String = sFile + C_PCT_TASK_ON_DISPATCH_SUFFIX
                ' An empty path selects the branch that releases every held file.
                ' _pctCurrentTaskFile returns such an empty path when no task is current.
                If String.IsNullOrEmpty(sFile) Then
                    '- unlock all
                    For Each kv In _dicLockedFiles
                        sPathOnDispatch = kv.Key + C_PCT_TASK_ON_DISPATCH_SUFFIX
                        '- close the filestream, unlocking..
                        _dicLockedFiles(sPathOnDispatch).Close()
                        _dicLockedFiles(sPathOnDispatch) = Nothing

                        If bComplete Then
                            Tools.KillFileSilentlyEvenOnProcessEnd(sPathOnDispatch)

                        Else
                            '- the file is unlocked    
                            '- renaming to original name               
                            IO.File.Move(sPathOnDispatch, kv.Key)

                        End If

                    Next
                    _dicLockedFiles.Clear()
                Else
                    '- unlock single
                    sPathOnDispatch = sFile + C_PCT_TASK_ON_DISPATCH_SUFFIX
                    ' Paths this instance never locked are ignored and still return True.
                    If _dicLockedFiles.ContainsKey(sPathOnDispatch) Then
                        '- close the filestream, unlocking..
                        _dicLockedFiles(sPathOnDispatch).Close()
                        ' The stream must be closed before the delete or rename. Its
                        ' FileShare.None handle would block both.
                        _dicLockedFiles(sPathOnDispatch) = Nothing
                        _dicLockedFiles.Remove(sPathOnDispatch)

                        If bComplete Then
                            Tools.KillFileSilentlyEvenOnProcessEnd(sPathOnDispatch)

                        Else
                            '- renaming to the original name
                            '! the file is unlocked
                            IO.File.Move(sPathOnDispatch, sFile)

                        End If

                    End If
                End If

            Catch ex As Exception
                bResult = False
            End Try

            Return bResult
        End Function

        ''' <summary> extract RecID from the TaskFile Path
        ''' </summary>
        Protected Function _pctRecIDFromTaskFile(sFile As String) As Integer
            Dim iResult As Integer = -1

            Try
                ' Integer.TryParse sets the result to 0 when parsing fails, so a name that is not
                ' a number yields 0, not -1. Only plain names parse: "ocr+4711.pctn" becomes
                ' "ocr+4711", then 4711. An on-dispatch name such as "4711.pctn.inbearbeitung"
                ' leaves "4711.pctn", which gives 0.
                Integer.TryParse(IO.Path.GetFileNameWithoutExtension(sFile).ToLower.Replace(C_PCT_TASK_OCR_PREFIX, String.Empty), iResult)

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            Return iResult

        End Function

        ''' <summary> extract returns the Current Task file
        ''' </summary>
        Protected Function _pctCurrentTaskFile() As String
            Dim sResult As String = Nothing

            _tracer.funcIn("_iNewCurrDispatchedIdx: {0}", _iNewCurrDispatchedIdx)

            Dim iCurrIdx As Integer

            Try
                SyncLock _theObjectNewDispatchLock
                    ' _iNewCurrDispatchedIdx points one past the task handed out last. A value of
                    ' -1 or 0 therefore means no current task and gives Nothing.
                    iCurrIdx = _iNewCurrDispatchedIdx - 1
                    If iCurrIdx >= 0 Then
                        sResult = _lstNewFileToDispatch(iCurrIdx)
                    End If
                End SyncLock

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut("_iNewCurrDispatchedIdx: {0}, iCurrIdx: {1}, sFile: {2}", _iNewCurrDispatchedIdx, iCurrIdx, sResult)

            Return sResult

        End Function


        ''' <summary> Kopiert die Taskfile der aktuellen Task in das angebene Verzeichnis, falls diese noch nicht im Task-Verzeichnis vorhanden sein sollte (welche massive Fehlersituation anzeigt)
        ''' </summary>
        ''' <param name="sToDir">Directory, wo die Taskfile - falls OCR - neu angelegt werden soll (Typischer Weise: in den OCR Task Dir)</param>
        ''' <param name="bOCROnly">nur, wenn der gerade angeforderte Job OCR anfordert, da ansonsten immer sowieso alle Tasks kopiert bleiben!</param>
        ''' <returns>true bei Erfolg ODER kopieren ausgelassen (positiv), false im Fehlerfall</returns>
        Protected Function _pctCopyCurrentTask(sToDir As String, bOCROnly As Boolean) As Boolean
            Dim bResult As Boolean = False

            _tracer.funcIn(sToDir)

            Try
                Dim sFromFile As String = _pctCurrentTaskFile()
                If Not String.IsNullOrEmpty(sFromFile) Then
                    Dim sToFileName As String = IO.Path.GetFileName(sFromFile)
                    _tracer.logInfo(sToFileName)

                    If bOCROnly Then
                        bResult = sToFileName.StartsWith(C_PCT_TASK_OCR_PREFIX)
                    Else
                        bResult = True
                    End If

                    If bResult Then
                        Dim sToFile As String = sToDir.CombinePath(sToFileName)
                        ' If the target already exists, nothing is written and True is returned.
                        If Not IO.File.Exists(sToFile) Then
                            '-- ist nicht im umzukopierenden VZ
                            bResult = False

                            ' Only the placeholder content is written, not the source file. The
                            ' record id travels in the file name.
                            IO.File.WriteAllText(sToFile, C_PCT_TASK_FILECONTENT)
                            _tracer.logInfo("{0} copied to {1}", sToFileName, sToDir)
                            bResult = True
                        End If
                    End If

                Else
                    _tracer.logInfo("No Task activ!")
                End If

            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            _tracer.funcOut()
            Return bResult
        End Function

#End Region

#Region "Embedded Class for Queue Status"


        ''' <summary>
        ''' Counts are taken once in the constructor. A new instance is needed for fresh numbers.
        ''' </summary>
        Public Class clsQueueStatus

            Public Property WholeActiveTaskCount As Integer = 0
            Public Property WholeOnDispatchTaskCount As Integer = 0

            'Neu
            Public Property OCRActiveTaskCount As Integer = 0
            Public Property OCROnDispatchTaskCount As Integer = 0
            Public Property OCRFailedTaskCount As Integer = 0

            Public Sub New()
                pctGetQueueStatus()
            End Sub

            Protected Sub pctGetQueueStatus()
                ' An error leaves the remaining counts at 0.
                Try
                    Dim sTaskDir As String = clsPreviewCreationTask.ThePCTTaskDir
                    Dim sTaskPattern As String = C_PCT_ALL_TASK_PATTERN

                    ' "*.pct*" counts queued and on-dispatch tasks in the task dir. The OCR task
                    ' files and OCR on-dispatch files are added on top.
                    WholeActiveTaskCount = getFileCount(sTaskDir, sTaskPattern)
                    WholeActiveTaskCount += OCRTaskFileMan.findTaskFiles.Length
                    WholeActiveTaskCount += OCRTaskFileMan.findTaskOnDispatch().Length

                    sTaskPattern = C_PCT_ALL_TASK_ON_DISPATCH_PATTERN

                    WholeOnDispatchTaskCount = getFileCount(sTaskDir, sTaskPattern)
                    WholeOnDispatchTaskCount += OCRTaskFileMan.findTaskOnDispatch().Length

                    OCRActiveTaskCount += OCRTaskFileMan.findTaskFiles.Length
                    OCRActiveTaskCount += OCRTaskFileMan.findTaskOnDispatch.Length
                    OCROnDispatchTaskCount = OCRTaskFileMan.findTaskOnDispatch().Length
                    OCRFailedTaskCount = OCRTaskFileMan.findTaskOnError().Length

                    Dim sDebugMsg As String = String.Format("WATC: {0}, WODTC: {1}, OCR_ATC: {2}, OCR_ODTC: {3}, OCR_Failed: {4}",
                        WholeActiveTaskCount, WholeOnDispatchTaskCount,
                       OCRActiveTaskCount, OCROnDispatchTaskCount, OCRFailedTaskCount)

                    Tools.EA_DeBug("GetQueueStatus()", sDebugMsg)

                Catch ex As Exception
                End Try

            End Sub

            ''' <summary> Dateianzahl für gegebenes Verz. und Suchmuster steht
            ''' </summary>
            ''' <param name="sDir">Dir</param>
            ''' <param name="sPattern">Pattern</param>
            ''' <returns>Datei Anzahl</returns>
            Protected Function getFileCount(sDir As String, sPattern As String) As Integer
                Dim iResult As Integer = 0

                Try
                    If IO.Directory.Exists(sDir) Then
                        ' A missing dir counts as 0 instead of throwing.
                        iResult = IO.Directory.GetFiles(sDir, sPattern).Length
                    End If

                Catch ex As Exception
                    Tools.ErrorMessage(ex)
                End Try

                Return iResult
            End Function

        End Class

#End Region

    End Class


End Namespace
