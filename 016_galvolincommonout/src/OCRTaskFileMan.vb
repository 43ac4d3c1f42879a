' Manages the OCR task directory and encodes each task's state in the file name's ending, so a
' state change is a file rename and each dispatcher finds its work by listing one ending.
' Directory properties compute their paths once, cache them and create missing folders; per-task
' IN/OUT folders sit under "<id>_FILES". Tasks are XML-serialized to files or strings, and
' deserializing from a file records the path on the task. The find functions list top-level files
' for one state. The changeFileStateTo wrappers rename a file and return the new path, which
' callers must use for any later access.
Imports System.Xml.Serialization
Imports galvolin.common.ramain
Imports galvolin.common.ramain.StringExtensions
Imports SELVOLIO.SA.Core

''' <summary>
''' Konvention für den veränderbaren Zustand von O C R Anfragetasks anhand seiner Dateiendung<br/>
''' der Task-Zustand wird durch die aktuellster Dateiendung bestimmt.<br/>
''' Folgende Transitionen sind möglich:<br/>
''' - C_TASK_FILE_EXT -> C_TASK_ONDISPATCH_FILE_EXT ->  C_TASK_FINISH_FILE_EXT -> C_TASK_CALLBACK_FILE_EXT  -> gelöscht<br/>
''' - C_TASK_FILE_EXT -> C_TASK_ONDISPATCH_FILE_EXT ->  C_TASK_ERROR_FILE_EXT  -> C_TASK_CALLBACK_FILE_EXT  -> gelöscht<br/>
''' </summary>
Public Class OCRTaskFileMan
    ''' <summary>
    ''' Tracer für diese Klasse.
    ''' </summary>
    Private Shared _tracer As New clsTraceNet("OCRTaskFileMan")

    ''' <summary>
    ''' The task directory is this subfolder of the platform data path.
    ''' </summary>
    Friend Const C_TASK_SUBDIR As String = "OCR"
    Friend Const C_TASK_ARCHIVE_SUBDIR As String = "archive"
    ''' <summary>
    ''' Holds the endings of states in which a task is still being handled (normal, on-dispatch,
    ''' callback). The finish and error endings are left out.
    ''' </summary>
    Private Shared _lstActiveTaskExts As HashSet(Of String)
    Friend Const C_TASK_FILE_EXT As String = ".ocrprio"
    Friend Const C_TASK_ONDISPATCH_FILE_EXT As String = ".ocrprio.inbearbeitung"
    Friend Const C_TASK_FINISH_FILE_EXT As String = ".ocrprio.fertig"
    Friend Const C_TASK_CALLBACK_FILE_EXT As String = ".ocrprio.inbenachrichtigung"
    Friend Const C_TASK_ERROR_FILE_EXT As String = ".ocrprio.fehler"

    ''' <summary>
    ''' Fills the set of active endings before any shared member is used.
    ''' </summary>
    Shared Sub New()
        initCTor()
    End Sub

    ''' <summary>
    ''' Public, so calling it again rebuilds the set from the constants.
    ''' </summary>
    Public Shared Sub initCTor()
        'Live-Task-Extensions Model
        _lstActiveTaskExts = New HashSet(Of String)
        With _lstActiveTaskExts
            .Add(C_TASK_FILE_EXT)
            .Add(C_TASK_ONDISPATCH_FILE_EXT)
            .Add(C_TASK_CALLBACK_FILE_EXT)
        End With
    End Sub

    ''' <summary>
    ''' Gibt den Task-Arbeitsverzeichnis an.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <XmlIgnore>
    Public Shared ReadOnly Property TaskDirectory() As String
        Get
            ' A Static local keeps the computed path across calls, so the directory check and
            ' creation run only on the first access.
            Static taskDir As String = Nothing
            If taskDir Is Nothing Then
                taskDir = RARuntime.Instance.RAPlatz.sDatPath.CombinePath(C_TASK_SUBDIR)
                If Not IO.Directory.Exists(taskDir) Then IO.Directory.CreateDirectory(taskDir)
            End If
            Return taskDir
        End Get
    End Property

    Public Shared ReadOnly Property TaskArchiveDirectory() As String
        Get
            Static taskArchiveDir As String = Nothing
            If taskArchiveDir Is Nothing Then
                ' Lies below TaskDirectory, so reading it also initialises the task directory.
                taskArchiveDir = TaskDirectory.CombinePath(C_TASK_ARCHIVE_SUBDIR)
                If Not IO.Directory.Exists(taskArchiveDir) Then IO.Directory.CreateDirectory(taskArchiveDir)
            End If
            Return taskArchiveDir
        End Get
    End Property

    Friend Const C_TASK_FILE_SUBDIR_SUFFIX As String = "_FILES"
    ''' <summary>
    ''' Gibt für gegebene Task-ID den Task-Datenverzeichnis zurück.
    ''' </summary>
    ''' <param name="taskID"></param>
    ''' <returns>der Verzeichnispfad; mit bAutoCreate wird er bei Bedarf angelegt.</returns>
    ''' <remarks></remarks>
    Public Shared Function getTaskFileDir(taskID As String, Optional bAutoCreate As Boolean = True) As String
        ' Example: ID "T1" gives "<TaskDirectory>\T1_FILES". With bAutoCreate = False, only the
        ' path is built and nothing is created.
        Dim sResult As String = TaskDirectory.CombinePath(taskID & C_TASK_FILE_SUBDIR_SUFFIX)
        If bAutoCreate AndAlso Not IO.Directory.Exists(sResult) Then
            IO.Directory.CreateDirectory(sResult)
        End If
        Return sResult
    End Function

    Friend Const C_TASK_FILE_SUBDIR_IN As String = "IN"
    Public Shared Function getTaskFileDir_IN(taskID As String, Optional bAutoCreate As Boolean = True) As String
        ' Passes bAutoCreate through, so the parent _FILES folder exists before IN is created.
        ' Example: "T1" gives "<TaskDirectory>\T1_FILES\IN".
        Dim sResult As String = getTaskFileDir(taskID, bAutoCreate).CombinePath(C_TASK_FILE_SUBDIR_IN)
        If bAutoCreate AndAlso Not IO.Directory.Exists(sResult) Then
            IO.Directory.CreateDirectory(sResult)
        End If
        Return sResult
    End Function

    Friend Const C_TASK_FILE_SUBDIR_OUT As String = "OUT"
    Public Shared Function getTaskFileDir_OUT(taskID As String, Optional bAutoCreate As Boolean = True) As String
        ' Builds the OUT folder the same way: "T1" gives "<TaskDirectory>\T1_FILES\OUT".
        Dim sResult As String = getTaskFileDir(taskID, bAutoCreate).CombinePath(C_TASK_FILE_SUBDIR_OUT)
        If bAutoCreate AndAlso Not IO.Directory.Exists(sResult) Then
            IO.Directory.CreateDirectory(sResult)
        End If
        Return sResult
    End Function

    Public Shared Function createTaskFullname(sTaskID As String, sTypeExt As String) As String
        ' Example: "T1" with C_TASK_FILE_EXT gives "<TaskDirectory>\T1.ocrprio".
        Return TaskDirectory.CombinePath(String.Format("{0}{1}", sTaskID, sTypeExt))
    End Function

    ''' <summary>
    ''' Serialisiert die Task nach sFile.
    ''' </summary>
    ''' <param name="task"></param>
    ''' <param name="sFile"></param>
    ''' <remarks>TheSerializedFile wird gesetzt, wenn die Serialisation erfolgreich war.</remarks>
    Public Shared Sub serializeTo(task As OCRTask, sFile As String)
        SerializerHelper.Serialize(Of OCRTask)(task, sFile, String.Empty)
        ' The path is recorded on the task only if the file exists after serializing.
        If System.IO.File.Exists(sFile) Then
            task.TheSerializedFile = sFile
        End If
    End Sub

    ''' <summary>
    ''' Serialisiert die Task nach String
    ''' </summary>
    ''' <param name="task"></param>
    Public Shared Function serializeToString(task As OCRTask) As String
        Dim serializer As New XmlSerializer(GetType(OCRTask))
        Using stream As New IO.StringWriter()
            Using textWriter As New Xml.XmlTextWriter(stream)
                serializer.Serialize(textWriter, task)
            End Using
            ' Runs after the inner Using has disposed the XmlTextWriter, so all written XML has
            ' been flushed into the StringWriter.
            Return stream.GetStringBuilder()?.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Erzeugt eine O C Rtask-Instanz aus den gegebenen Serialisierten Datei.
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <returns>Als null, wenn sFile nicht existiert oder nicht gültig serialisiert ist.</returns>
    ''' <remarks>TheSerializedFile wird gesetzt, wenn die Deserialisation erfolgreich war.</remarks>
    Public Shared Function deserializeFrom(sFile As String) As OCRTask
        Dim theTask As OCRTask = SerializerHelper.Deserialize(Of OCRTask)(sFile, String.Empty, False)
        If theTask IsNot Nothing Then
            ' The file path is recorded so the task knows which state file it was read from.
            theTask.TheSerializedFile = sFile
        End If
        Return theTask
    End Function

    ''' <summary>
    ''' Erzeugt eine O C Rtask-Instanz aus den gegebenen Serialisierten Daten.
    ''' </summary>
    ''' <param name="sXml"></param>
    ''' <returns>die deserialisierte Task.</returns>
    ''' <remarks></remarks>
    Public Shared Function deserializeFromString(sXml As String) As OCRTask
        Dim serializer As New XmlSerializer(GetType(OCRTask))
        Using reader As New IO.StringReader(sXml)
            Using xmlReader As New Xml.XmlTextReader(reader)
                ' DTDs are refused and no resolver is set, so a document containing a DTD causes
                ' an XmlException instead of being processed.
                xmlReader.DtdProcessing = Xml.DtdProcessing.Prohibit
                xmlReader.XmlResolver = Nothing
                Dim theTask As OCRTask = DirectCast(serializer.Deserialize(xmlReader), OCRTask)
                Return theTask
            End Using
        End Using
    End Function


    ''' <summary>
    ''' Prüfung, ob diese Taskfile aktuell oder nicht
    ''' </summary>
    ''' <param name="sFile"></param>
    ''' <returns></returns>
    Public Shared Function isActiveTaskFile(sFile As String) As Boolean
        Dim sExt As String = getTaskFileExt(sFile)
        ' Example: "T1.ocrprio.fehler" resolves to the error ending, which is not in the set, so
        ' the result is False. An unknown ending yields String.Empty, which is also not in the
        ' set.
        Return _lstActiveTaskExts.Contains(sExt)
    End Function

    Public Shared Function getTaskFileExt(sFile As String) As String
        ' The EndsWith checks are case-sensitive. A name matching none of the five endings returns
        ' String.Empty.
        Dim sResult As String = String.Empty
        If (sFile.EndsWith(C_TASK_CALLBACK_FILE_EXT)) Then
            sResult = C_TASK_CALLBACK_FILE_EXT
        ElseIf (sFile.EndsWith(C_TASK_ONDISPATCH_FILE_EXT)) Then
            sResult = C_TASK_ONDISPATCH_FILE_EXT
        ElseIf (sFile.EndsWith(C_TASK_FINISH_FILE_EXT)) Then
            sResult = C_TASK_FINISH_FILE_EXT
        ElseIf (sFile.EndsWith(C_TASK_ERROR_FILE_EXT)) Then
            sResult = C_TASK_ERROR_FILE_EXT
        ElseIf (sFile.EndsWith(C_TASK_FILE_EXT)) Then
            sResult = C_TASK_FILE_EXT
        End If
        Return sResult
    End Function

    Public Shared Function findAnyTaskFiles(sTaskID As String) As IEnumerable(Of String)
        Dim lstResults As IEnumerable(Of String) = Nothing
        Try
            ' The pattern "T1.*" matches every state file of task "T1", such as "T1.ocrprio" and
            ' "T1.ocrprio.fertig". It returns Nothing, not an empty sequence, when nothing matches
            ' or the listing throws.
            Dim arrFiles As String() = IO.Directory.GetFiles(TaskDirectory, sTaskID & ".*")
            If (arrFiles IsNot Nothing) AndAlso (arrFiles.Count > 0) Then
                lstResults = arrFiles.AsEnumerable()
            End If
        Catch ex As Exception
            _tracer.LogInfo(sTaskID)
            _tracer.LogError(ex)
        End Try
        Return lstResults
    End Function

    ''' <summary>
    ''' Archivierung der O C Rtask-Instanz in das Archivverzeichnis
    ''' </summary>
    ''' <returns>
    ''' die Archivdatei, wenn die Archivierung erfolgreich war.<br/> 
    ''' Sonst String.Empty  
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function archiveTaskFile(sTaskFile As String) As String
        Dim sResult As String = String.Empty
        Try
            Dim sName As String = IO.Path.GetFileName(sTaskFile)
            sResult = TaskArchiveDirectory.CombinePath(sName)
            ' Copying leaves the source file in place. File.Copy does not overwrite, so an
            ' existing archive file makes it throw, and the exception is only logged.
            IO.File.Copy(sTaskFile, sResult)
        Catch ex As Exception
            _tracer.LogInfo(sTaskFile)
            _tracer.LogError(ex)
        End Try
        Return sResult
    End Function

    Public Shared Function archiveTask(task As OCRTask, sTypeExt As String) As String
        Dim sResult As String = String.Empty
        Try
            ' Writes the task object itself under its ID, using the ending the caller chooses,
            ' instead of copying a file.
            sResult = TaskArchiveDirectory.CombinePath(task.OUT_TaskID & sTypeExt)
            serializeTo(task, sResult)
        Catch ex As Exception
            _tracer.LogInfo(task.OUT_TaskID)
            _tracer.LogError(ex)
        End Try
        Return sResult
    End Function

    Public Shared Function findTaskFiles() As String()
        ' Each public find wrapper lists the task directory for exactly one state ending.
        Return findTaskFiles(C_TASK_FILE_EXT)
    End Function

    Public Shared Function findTaskFinish() As String()
        Return findTaskFiles(C_TASK_FINISH_FILE_EXT)
    End Function

    Public Shared Function findTaskOnDispatch() As String()
        Return findTaskFiles(C_TASK_ONDISPATCH_FILE_EXT)
    End Function

    Public Shared Function findTaskOnCallback() As String()
        Return findTaskFiles(C_TASK_CALLBACK_FILE_EXT)
    End Function

    Public Shared Function findTaskOnError() As String()
        Return findTaskFiles(C_TASK_ERROR_FILE_EXT)
    End Function

    Public Shared Function changeFileStateToOnDispatch(sTaskFile As String) As String
        ' Each public change wrapper renames to one target state and returns the resulting path.
        Return changeFileStateTo(sTaskFile, C_TASK_ONDISPATCH_FILE_EXT)
    End Function

    Public Shared Function changeFileStateToNormal(sTaskFile As String) As String
        Return changeFileStateTo(sTaskFile, C_TASK_FILE_EXT)
    End Function

    Public Shared Function changeFileStateToFinish(sTaskFile As String) As String
        Return changeFileStateTo(sTaskFile, C_TASK_FINISH_FILE_EXT)
    End Function

    Public Shared Function changeFileStateToCallback(sTaskFile As String) As String
        Return changeFileStateTo(sTaskFile, C_TASK_CALLBACK_FILE_EXT)
    End Function

    Public Shared Function changeFileStateToError(sTaskFile As String) As String
        Return changeFileStateTo(sTaskFile, C_TASK_ERROR_FILE_EXT)
    End Function

    Private Shared Function findTaskFiles(sExt As String) As String()
        ' Only the top level is searched, so files in the archive folder and in the _FILES folders
        ' are never listed.
        Return System.IO.Directory.GetFiles(TaskDirectory, "*" & sExt, IO.SearchOption.TopDirectoryOnly)
    End Function

    Private Shared Function changeFileStateTo(sTaskFile As String, sStateExt As String) As String
        Dim sExt As String = getTaskFileExt(sTaskFile)
        Dim sNewFile As String = sTaskFile
        ' If the file is already in the target state, it is not moved and the input path is
        ' returned unchanged.
        If Not sExt.ToLower().Equals(sStateExt) Then
            ' Example: "…\T1.ocrprio.fertig" with the callback ending becomes
            ' "…\T1.ocrprio.inbenachrichtigung".
            sNewFile = sTaskFile.Replace(sExt, sStateExt)
            ' An error from the move, such as an existing target or a missing source, is not
            ' caught here but reaches the caller.
            IO.File.Move(sTaskFile, sNewFile)
        End If
        Return sNewFile
    End Function

End Class
