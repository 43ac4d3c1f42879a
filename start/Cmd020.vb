' Two commands exercise the XPTrace channel, whose output target, flag filter and file sharing are
' static settings that must be set before a trace is written. trace-line sets a file target,
' writes one line if the channel passes the flag check, and prints the file's last line.
' trace-narrow logs through two instances, then swaps the static settings to a narrower flag and a
' second file. It writes flag=text pairs alternately through both instances, restores the earlier
' settings in a Finally block, writes one more line and prints both files.
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.xptrace

''' <summary>Commands of 020_galvolin: the suite's trace channel XPTrace.</summary>
Public Module Cmd020

    <Command("trace-line", "<name> <channel> <sys-flag> <file> <function> [text...]  trace one line through XPTrace into a file (channel NoDebugging: off)")>
    Public Function TraceLine(args As String()) As Integer
        Need(args, 5, "trace-line <name> <channel> <sys-flag> <file> <function> [text...]")
        XPTrace.OutputFile = args(3)
        XPTrace.TraceOutputOption = XPTraceOutput.ToFile
        ' ParseEnum matches the channel name without regard to case; an unknown name makes
        ' Enum.Parse throw before anything is written.
        Using trace As New XPTrace(args(0), ParseEnum(Of XPtraceAssemblyDebug)(args(1)))
            Dim flag = ParseEnum(Of XPtraceSysDebug)(args(2))
            If Not trace.RADebugFlag(flag) Then
                Console.WriteLine("Not traced: channel " & trace.AssemblyDebug.ToString() & ", flag " & flag.ToString() & " is off or filtered out")
                Return 0
            End If
            ' Skip(4) keeps the function argument and every text word, so Monitor gets the
            ' function name first and then up to four texts.
            MonitorTexts(trace, args.Skip(4).ToArray())
        End Using
        Console.WriteLine("Traced to " & args(3) & ":")
        ' The file is read only after the Using block has disposed the trace instance.
        Console.WriteLine(File.ReadAllLines(args(3)).Last())
        Return 0
    End Function

    <Command("trace-narrow", "<file> <only-sys-flag> <narrow-file> <sys-flag=text>...  narrow and redirect tracing as the DMS reindex does, through two instances, then restore")>
    Public Function TraceNarrow(args As String()) As Integer
        Need(args, 4, "trace-narrow <file> <only-sys-flag> <narrow-file> <sys-flag=text>...")
        ' The earlier target: every flag into <file>.
        XPTrace.TraceOnlySysDebug = XPtraceSysDebug.SysNoDebugging
        XPTrace.TraceOutputOption = XPTraceOutput.ToFile
        XPTrace.OutputFile = args(0)
        Dim dms As New XPTrace("DMS", XPtraceAssemblyDebug.ModWDM_Trace)
        Dim ramain As New XPTrace("RAMAIN", XPtraceAssemblyDebug.ModRAMain_Trace)
        dms.Monitor("Export", "ExportFulltext", "Trace wird nun umgeleitet")

        ' The current static settings are saved so that the Finally block can put them back, even
        ' if a flag name inside the loop fails to parse.
        Dim sysdebug = XPTrace.TraceOnlySysDebug
        Dim output = XPTrace.TraceOutputOption
        Dim earlierFile = XPTrace.OutputFile
        XPTrace.TraceOnlySysDebug = ParseEnum(Of XPtraceSysDebug)(args(1))
        XPTrace.TraceOutputOption = XPTraceOutput.ToFile
        XPTrace.OutputFile = args(2)
        XPTrace.ShareOutputFileWithOtherProcesses = True
        Try
            Dim i = 0
            For Each item In args.Skip(3)
                ' A limit of 2 keeps any further '=' inside the text; an item without '=' is
                ' logged with an empty text.
                Dim parts = item.Split({"="c}, 2)
                ' Items alternate by position, so 'A=x B=y C=z' sends A and C through dms and B
                ' through ramain.
                Dim trace = If(i Mod 2 = 0, dms, ramain)
                Dim flag = ParseEnum(Of XPtraceSysDebug)(parts(0))
                If trace.RADebugFlag(flag) Then trace.Monitor(flag.ToString(), If(parts.Length > 1, parts(1), ""))
                i += 1
            Next
        Finally
            XPTrace.TraceOnlySysDebug = sysdebug
            XPTrace.TraceOutputOption = output
            XPTrace.OutputFile = earlierFile
            XPTrace.ShareOutputFileWithOtherProcesses = False
        End Try
        ' This line is written under the restored settings, after the narrow phase has ended.
        ramain.Monitor("Export", "ExportFulltext", "Trace wurde wieder aktiviert")
        dms.Dispose()
        ramain.Dispose()

        ' The narrow file is printed first, then the earlier one; a file that was never created is
        ' skipped.
        For Each f In {args(2), args(0)}
            Console.WriteLine("== " & f)
            If IO.File.Exists(f) Then Console.WriteLine(IO.File.ReadAllText(f).TrimEnd())
        Next
        Return 0
    End Function

    ''' <summary>Hands 1 to 5 texts to Monitor, as its callers do.</summary>
    Private Sub MonitorTexts(trace As XPTrace, texts As String())
        ' ReDim Preserve to upper bound 4 gives exactly five slots: missing texts become Nothing
        ' and any after the fifth are dropped.
        ReDim Preserve texts(4)
        trace.Monitor(texts(0), texts(1), texts(2), texts(3), texts(4))
    End Sub

    Private Function ParseEnum(Of T)(text As String) As T
        ' Because ignoreCase is True, names match in any case, and numeric strings are accepted as
        ' well; an unknown name throws ArgumentException.
        Return CType([Enum].Parse(GetType(T), text, True), T)
    End Function
End Module
