' Writes timestamped, thread-tagged trace lines to a per-day text file, and deletes such files
' once they are more than a week old. The constructor fixes the file name from the current date.
' LogFilePath resolves the directory, either from the constructor argument or lazily from the
' runtime's workstation settings, and DefaultLogFile combines name and directory once, creating
' the directory if needed. FunctionIn, FunctionOut, LogInfo and LogError build a "type | tag |
' function | text" string and pass it to WriteLog, which appends it under a process-wide lock.
' TryCleanUp and TryGetVersionInfo are shared helpers that need no instance.
Imports System.IO
Imports System.Reflection
Imports System.Text

Friend Class SpecialOperationLogger

    ''' <summary>
    ''' The prefix names new files and is stripped from file names in TryCleanUp; the search pattern
    ''' there spells it out literally, so both must be changed together.
    ''' </summary>
    Private Const LogFilePrefix As String = "talrevik.central.routines_"
    ''' <summary>
    ''' Shared by all instances, so writes from every logger in the process are serialized, not only
    ''' writes through one object.
    ''' </summary>
    Private Shared ReadOnly LockObject As New Object

    Private _defaultLogFile As String
    Private _logFileName As String
    Private _logFilePath As String


    Public Property LogFileName As String
        Get
            Return _logFileName
        End Get
        Set(ByVal value As String)
            ' Null or empty values are ignored, and the dated name from the constructor is kept.
            If Not String.IsNullOrEmpty(value) Then
                _logFileName = value
            End If
        End Set
    End Property


    Public Property LogFilePath As String
        Get
            ' Empty means no directory was supplied, or an empty one was passed, so the runtime's
            ' configured log folder is read once and cached.
            If String.IsNullOrEmpty(_logFilePath) Then
                _logFilePath = RARuntime.Instance.RAPlatz.LogfilePath
            End If
            Return _logFilePath
        End Get
        Private Set(ByVal value As String)
            _logFilePath = value
        End Set
    End Property

    Public ReadOnly Property DefaultLogFile As String
        Get
            ' Cached after the first call, so later changes to LogFileName or the path do not
            ' redirect writes. Because the date is taken at construction, a logger kept past
            ' midnight keeps writing to the earlier day's file.
            If String.IsNullOrEmpty(_defaultLogFile) Then
                _defaultLogFile = GetDefaultLogFile()
            End If
            Return _defaultLogFile
        End Get
    End Property

    Public Sub New()
        _defaultLogFile = String.Empty
        _logFileName = String.Empty
        _logFilePath = String.Empty
        ' Gives the prefix, the current day as yyyy-MM-dd, and ".log"; TryCleanUp relies on this
        ' exact shape to parse the date back.
        _logFileName = String.Format("{0}{1}.log", LogFilePrefix, DateTime.Now.ToString("yyyy-MM-dd"))
    End Sub

    Public Sub New(ByVal logDirectory As String)
        Me.New()
        ' Goes through the private setter; an empty argument leaves the lazy fallback in the
        ' getter active.
        LogFilePath = logDirectory
    End Sub

    Private Function GetDefaultLogFile() As String
        Dim logDirectory = LogFilePath
        ' Creates the directory on first use so the StreamWriter in WriteLog can open the file.
        If Not Directory.Exists(logDirectory) Then
            Directory.CreateDirectory(logDirectory)
        End If
        Dim defaultLogFile = Path.Combine(logDirectory, LogFileName)
        Return defaultLogFile
    End Function

    Public Shared Sub TryCleanUp(ByVal logDirectory As String)
        Try
            If String.IsNullOrEmpty(logDirectory) Then Return
            If Not Directory.Exists(logDirectory) Then Return
            Dim filePaths = Directory.GetFiles(logDirectory, "talrevik.central.routines_*.log", SearchOption.TopDirectoryOnly)
            If filePaths.Count = 0 Then Return
            For Each filePath In filePaths
                Dim fileDate As DateTime
                ' After the prefix and extension are stripped, only the date text remains; names
                ' that do not parse as a date are left alone.
                If DateTime.TryParse(New FileInfo(filePath).Name.Replace(LogFilePrefix, String.Empty).Replace(".log", String.Empty), fileDate) Then
                    ' The parsed date is midnight while the cutoff keeps the current time. So at
                    ' 10:00, a file dated seven days back is older than the cutoff and is deleted,
                    ' while one dated six days back is kept.
                    If Date.Compare(fileDate, DateTime.Now.AddDays(-7)) < 0 Then
                        TryDeleteFile(filePath)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub


    Private Shared Sub TryDeleteFile(ByVal filePath As String)
        Try
            ' A missing file or any delete failure is silently ignored, so cleanup never disrupts
            ' the caller.
            If Not File.Exists(filePath) Then Return
            File.Delete(filePath)
        Catch ex As Exception
        End Try
    End Sub


    Protected Sub WriteLog(ByVal text As String)
        Try
            SyncLock LockObject
                ' Opens the file in append mode and closes it on every call, so no handle is held
                ' between writes; the lock keeps threads from interleaving or colliding on the
                ' open.
                Using writer As New StreamWriter(DefaultLogFile, True)
                    If writer IsNot Nothing Then
                        Dim logBuilder As New StringBuilder()
                        logBuilder.Append(DateTime.Now.ToString("HH:mm:ss.fff"))
                        logBuilder.Append(" | ")
                        ' The managed thread id tells interleaved calls apart, e.g. "10:15:02.347
                        ' | [T:7] | Foo | IN | Bar | start".
                        logBuilder.Append("[T:" & System.Threading.Thread.CurrentThread.ManagedThreadId.ToString() & "]")
                        logBuilder.Append(" | ")
                        logBuilder.Append(text)
                        writer.WriteLine(logBuilder.ToString())
                        writer.Flush()
                    End If
                End Using
            End SyncLock

        Catch ex As Exception
            ' Logging failures are reported to the console only and are never thrown to the
            ' caller.
            Console.WriteLine("SpecialOperationLogger.WriteLog ERR:" & ex.Message)
        End Try
    End Sub


    Public Sub FunctionIn(ByVal obj As Object, ByVal functionName As String, ByVal text As String)
        Dim logBuilder As New StringBuilder
        ' A null object is logged with a fixed placeholder; otherwise only the runtime type's
        ' short name is used, without namespace.
        logBuilder.Append(If(obj IsNot Nothing, obj.GetType.Name, "<talrevik.central.routines>"))
        logBuilder.Append(" | ")
        logBuilder.Append("IN")
        logBuilder.Append(" | ")
        logBuilder.Append(functionName)
        logBuilder.Append(" | ")
        logBuilder.Append(text)
        Me.WriteLog(logBuilder.ToString())
    End Sub

    Public Sub FunctionOut(ByVal obj As Object, ByVal functionName As String, ByVal text As String)
        Dim logBuilder As New StringBuilder
        logBuilder.Append(If(obj IsNot Nothing, obj.GetType.Name, "<talrevik.central.routines>"))
        logBuilder.Append(" | ")
        logBuilder.Append("OUT")
        logBuilder.Append(" | ")
        logBuilder.Append(functionName)
        logBuilder.Append(" | ")
        logBuilder.Append(text)
        Me.WriteLog(logBuilder.ToString())
    End Sub

    Public Sub LogInfo(ByVal obj As Object, ByVal functionName As String, ByVal text As String)
        Dim logBuilder As New StringBuilder
        logBuilder.Append(If(obj IsNot Nothing, obj.GetType.Name, "<talrevik.central.routines>"))
        logBuilder.Append(" | ")
        logBuilder.Append("Info")
        logBuilder.Append(" | ")
        logBuilder.Append(functionName)
        logBuilder.Append(" | ")
        logBuilder.Append(text)
        Me.WriteLog(logBuilder.ToString())
    End Sub

    Public Sub LogError(ByVal obj As Object, ByVal functionName As String, ByVal text As String)
        Dim logBuilder As New StringBuilder
        logBuilder.Append(If(obj IsNot Nothing, obj.GetType.Name, "<talrevik.central.routines>"))
        logBuilder.Append(" | ")
        logBuilder.Append("Error")
        logBuilder.Append(" | ")
        logBuilder.Append(functionName)
        logBuilder.Append(" | ")
        logBuilder.Append(text)
        Me.WriteLog(logBuilder.ToString())
    End Sub

    Public Sub LogError(ByVal obj As Object, ByVal functionName As String, ByVal exception As Exception)
        ' ToString puts the exception type and stack trace into the text; exception must not be
        ' Nothing, since the call is made on it directly.
        Me.LogError(obj, functionName, exception.ToString())
    End Sub


    Public Shared Function TryGetVersionInfo() As String
        ' GetExecutingAssembly returns the assembly that contains this logger, not the caller's;
        ' pass an assembly to the other overload to describe anything else.
        Return SpecialOperationLogger.TryGetVersionInfo(Assembly.GetExecutingAssembly())
    End Function


    Public Shared Function TryGetVersionInfo(ByVal assembly As Assembly) As String
        Try
            If assembly Is Nothing Then Return "<no assembly>"
            ' The file version is read from the assembly's file on disk via its Location.
            Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(assembly.Location)
            If versionInfo IsNot Nothing Then
                Return String.Format("{0} ({1})", assembly.ManifestModule.Name, versionInfo.FileVersion)
            End If
            Return "<no data>"
        Catch ex As Exception
            Console.WriteLine("SpecialOperationLogger.TryLogVersionInfo ERR:" & ex.Message)
        End Try
        ' Reached only when an exception was caught above.
        Return "<err>"
    End Function


End Class
