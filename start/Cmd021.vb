' Commands exercise the logging layer: log folders read from the registry, named file loggers from
' a factory, and a static facade with a level filter. They also cover a log4net appender that
' forwards to the trace channel, and a system logger built from a config file in the log folder.
' Most commands find the output by walking a logger's file appenders and reading those files with
' shared access, so the lines can be read while the appenders still hold the files open.
' log-facade counts the lines before it logs, so that only the lines its call added are printed.
Imports System.IO
Imports Microsoft.Win32
Imports log4net
Imports log4net.Appender
Imports log4net.Config
Imports log4net.Repository.Hierarchy
Imports galvolin.common.contracts
Imports galvolin.common.logging
Imports galvolin.common.xptrace

''' <summary>Commands of 021_galvolincommonlogging: log4net loggers, the log folder, LogFacade and the trace appender.</summary>
Public Module Cmd021

    <Command("log-dir", "[<datpath> <user> <exera>]  the log folders (Factory.LogInfo); the arguments go to HKCU\Software\SELVOLIO\SELVOLIO\Global first")>
    Public Function LogDir(args As String()) As Integer
        If args.Length >= 3 Then
            ' CreateSubKey opens the key or creates it, so the three values can be seeded on a
            ' fresh profile before Factory.LogInfo reads them.
            Using key = Registry.CurrentUser.CreateSubKey("Software\SELVOLIO\SELVOLIO\Global")
                key.SetValue("Datpath", args(0))
                key.SetValue("Benutzernummer", args(1))
                key.SetValue("Exera", args(2))
            End Using
        End If
        Console.WriteLine("LogPath:        " & Factory.LogInfo.LogPath)
        Console.WriteLine("LogPathCentral: " & Factory.LogInfo.LogPathCentral)
        Return 0
    End Function

    <Command("log-get", "<name> <debug:true|false> <message> [repository]  a configured file logger (Factory.GetLogger); prints its file and lines")>
    Public Function LogGet(args As String()) As Integer
        Need(args, 3, "log-get <name> <debug:true|false> <message> [repository]")
        Dim debug = Boolean.Parse(args(1))
        ' With a fourth argument the logger comes from that named repository, otherwise from the
        ' factory's default; the debug flag parsed above goes to both calls unchanged.
        Dim log = If(args.Length > 3, Factory.GetLoggerFromRepository(args(3), args(0), debug, True), Factory.GetLogger(args(0), debug, True))
        log.Info(args(2))
        Console.WriteLine("Logger " & log.Logger.Name & " in " & log.Logger.Repository.Name)
        ' A skip of -4 prints the last four lines of each file appender; the cast to Logger relies
        ' on log4net's default hierarchy repository.
        PrintFiles(CType(log.Logger, Logger).Appenders, -4)
        Return 0
    End Function

    <Command("log-facade", "<name> <Info|Warn|Error|Fatal|Debug|DebugIn|DebugOut|Information> <message> [level]  LogFacade on that logger; prints the line written")>
    Public Function LogFacadeCmd(args As String()) As Integer
        Need(args, 3, "log-facade <name> <method> <message> [level]")
        Dim log = Factory.GetLogger(args(0), True, False)
        ' Configure runs before Level is set and before any facade call, so the message below goes
        ' through this logger with the chosen level already in place.
        LogFacade.Configure(log)
        If args.Length > 3 Then LogFacade.Level = [Enum].Parse(GetType(LogFacade.LogLevel), args(3), True)
        Dim appenders = CType(log.Logger, Logger).Appenders
        Dim before = LineCounts(appenders)
        Select Case args(1).ToLowerInvariant()
            Case "info" : LogFacade.Info(args(2))
            Case "warn" : LogFacade.Warn(args(2))
            Case "error" : LogFacade.Error(args(2))
            Case "fatal" : LogFacade.Fatal(args(2))
            Case "debug" : LogFacade.Debug(args(2))
            Case "debugin" : LogFacade.DebugIn(args(2))
            Case "debugout" : LogFacade.DebugOut(args(2))
            Case "information" : LogFacade.Information(args(2))
            Case Else : Throw New ArgumentException("unknown method: " & args(1))
        End Select
        Console.WriteLine("Level " & LogFacade.Level.ToString())
        ' A count of zero means the facade call added no line, and that is reported as the message
        ' being below Level.
        If PrintFiles(appenders, before) = 0 Then Console.WriteLine("(below the level: nothing written)")
        Return 0
    End Function

    <Command("log-trace", "<channel> <flag|-> <text> [messages...]  an XPTraceAppender on a logger; '-' logs plain text, else an XPTraceObject")>
    Public Function LogTrace(args As String()) As Integer
        Need(args, 3, "log-trace <channel> <flag|-> <text> [messages...]")
        ' The appender writes through XPTrace, so its output goes to the console instead of a
        ' file.
        XPTrace.TraceOutputOption = XPTraceOutput.Console
        Dim appender As New XPTraceAppender With {.Modul = [Enum].Parse(GetType(XPtraceAssemblyDebug), args(0), True)}
        ' A separate repository keeps this appender out of the default one; log4net's
        ' CreateRepository throws if the name already exists, so this runs once per process.
        Dim repository = LogManager.CreateRepository("log-trace")
        BasicConfigurator.Configure(repository, appender)
        Dim log = LogManager.GetLogger("log-trace", "galvolin.start.Cmd021")
        If args(1) = "-" Then
            ' In plain mode the text and all messages are joined with spaces into one string.
            log.Info(String.Join(" ", args.Skip(2)))
        Else
            Dim flag = CType([Enum].Parse(GetType(XPtraceSysDebug), args(1), True), XPtraceSysDebug)
            ' The appender's own XPTrace is asked about the flag and the answer is only printed;
            ' the object is logged in either case.
            Console.WriteLine("RADebugFlag(" & flag.ToString() & "): " & appender.XPTrace.RADebugFlag(flag))
            log.Info(New XPTraceObject(flag, args.Skip(2).ToArray()))
        End If
        Return 0
    End Function

    <Command("log-system", "<channel> <debug:true|false> <message>  Factory.GetSystemLogger: a Log4NetAdapter from <LogPath>/logConfig.xml, traced to the console")>
    Public Function LogSystem(args As String()) As Integer
        Need(args, 3, "log-system <channel> <debug:true|false> <message>")
        XPTrace.TraceOutputOption = XPTraceOutput.Console
        ' The config path and whether it exists are shown before GetSystemLogger, which builds the
        ' logger from that file.
        Dim config = Path.Combine(Factory.LogInfo.LogPath, "logConfig.xml")
        Console.WriteLine("Config " & config & If(File.Exists(config), "", " (absent)"))
        Dim log = Factory.GetSystemLogger([Enum].Parse(GetType(XPtraceAssemblyDebug), args(0), True), Boolean.Parse(args(1)))
        Console.WriteLine(log.GetType().Name & ": debug " & If(log.IsDebugEnabled, "on", "off"))
        ' Debug and Info log the same message, so the file shows whether the debug line passed the
        ' debug setting.
        log.Debug(args(2))
        log.Info(args(2))
        ' A skip of 0 prints every line of every file appender in the repository, not only this
        ' logger's.
        PrintFiles(log.Logger.Repository.GetAppenders(), 0)
        Return 0
    End Function

    Private Function LineCounts(appenders As IEnumerable(Of IAppender)) As Integer
        ' Only FileAppender instances are counted, and a missing file adds zero through ReadLines.
        Return appenders.OfType(Of FileAppender)().Sum(Function(a) ReadLines(a.File).Length)
    End Function

    ''' <summary>Prints the lines of each file appender from line skip on (skip &lt; 0: the last -skip lines); returns how many.</summary>
    Private Function PrintFiles(appenders As IEnumerable(Of IAppender), skip As Integer) As Integer
        Dim count = 0
        For Each a In appenders.OfType(Of FileAppender)()
            Console.WriteLine("File " & a.File)
            Dim lines = ReadLines(a.File)
            ' A negative skip counts from the end and is clamped at 0: with 3 lines, a skip of -4
            ' prints all 3 and a skip of 2 prints only the third.
            For Each line In lines.Skip(If(skip < 0, Math.Max(0, lines.Length + skip), skip))
                Console.WriteLine("  " & line)
                count += 1
            Next
        Next
        Return count
    End Function

    Private Function ReadLines(file As String) As String()
        If Not IO.File.Exists(file) Then Return New String() {}
        ' FileShare.ReadWrite lets the file be read while an appender still has it open for
        ' writing.
        Using reader As New StreamReader(New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            ' Splitting on LF and trimming CR handles both LF and CRLF endings; empty entries are
            ' dropped first, so blank lines are not counted.
            Return reader.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) l.TrimEnd(ChrW(13))).ToArray()
        End Using
    End Function
End Module
