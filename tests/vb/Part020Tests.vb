' Exercises XPTrace, whose output option, output file and system-debug filter are shared by all
' instances. A line is written only when the output option is on and the instance's RADebugFlag
' passes, and it goes to whatever OutputFile holds at that moment. xUnit builds a new instance for
' each test and calls Dispose after it, so each test has its own temporary folder and finds the
' shared options reset to off.
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports Xunit

''' <summary>020_galvolin: the trace channel XPTrace (shared options, so each test restores them).</summary>
Public Class Part020Tests
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID folder per instance keeps the tests' log files apart.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "part020-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Output off, no file and the unnarrowed filter are the state every test starts from.
        XPTrace.TraceOutputOption = 0
        XPTrace.OutputFile = String.Empty
        XPTrace.TraceOnlySysDebug = XPtraceSysDebug.SysNoDebugging
        Directory.Delete(_dir, True)
    End Sub

    ''' <summary>
    ''' Picks the lines whose second tab-separated field is the trace name; a missing file gives
    ''' none, and a line without a tab would make index 1 fail.
    ''' </summary>
    Private Function Lines(logFile As String, name As String) As String()
        If Not File.Exists(logFile) Then Return {}
        Return File.ReadAllLines(logFile).Where(Function(l) l.Split(ControlChars.Tab)(1) = name).ToArray()
    End Function

    <Fact>
    Public Sub TraceLineLandsInTheFileAndNothingWhileOff()
        Dim file = Path.Combine(_dir, "trace.log")
        XPTrace.OutputFile = file
        Dim trace As New XPTrace("Part020Line", XPtraceAssemblyDebug.ModAkten_Trace)
        trace.Monitor("Aktenanlage", "Akte 12/26", "angelegt")
        ' TraceOutputOption is still 0 from Dispose, so Monitor writes nothing even with
        ' OutputFile set.
        Assert.Empty(Lines(file, "Part020Line"))

        XPTrace.TraceOutputOption = XPTraceOutput.ToFile
        Assert.True(trace.RADebugFlag(XPtraceSysDebug.DebugInfo))
        trace.Monitor("Aktenanlage", "Akte 12/26", "angelegt")
        Dim traced = Assert.Single(Lines(file, "Part020Line"))
        ' The line ends with the name and the three Monitor texts, each after a tab.
        Assert.EndsWith(ControlChars.Tab & "Part020Line" & ControlChars.Tab & "Aktenanlage" & ControlChars.Tab & "Akte 12/26" & ControlChars.Tab & "angelegt", traced)
    End Sub

    <Fact>
    Public Sub NarrowedTracingOfTwoInstancesKeepsOnlyPassingFlagsAndRestoringReturnsToTheEarlierFile()
        Dim earlier = Path.Combine(_dir, "main.log"), narrow = Path.Combine(_dir, "narrow.log")
        XPTrace.TraceOutputOption = XPTraceOutput.ToFile
        XPTrace.OutputFile = earlier
        Dim dms As New XPTrace("Part020Dms", XPtraceAssemblyDebug.ModWDM_Trace)
        Dim ramain As New XPTrace("Part020Ramain", XPtraceAssemblyDebug.ModRAMain_Trace)

        ' The current filter and output option are kept so they can be put back after the narrowed
        ' run.
        Dim sysdebug = XPTrace.TraceOnlySysDebug, output = XPTrace.TraceOutputOption
        XPTrace.TraceOnlySysDebug = XPtraceSysDebug.DebugError
        XPTrace.OutputFile = narrow
        For Each t In {dms, ramain}
            For Each flag In {XPtraceSysDebug.DebugWarning, XPtraceSysDebug.DebugError, XPtraceSysDebug.fIn}
                ' Under the DebugError filter only DebugError of the three flags passes, for both
                ' instances, so each name gets exactly one line in narrow.log.
                If t.RADebugFlag(flag) Then t.Monitor(flag.ToString())
            Next
        Next
        XPTrace.TraceOnlySysDebug = sysdebug
        XPTrace.TraceOutputOption = output
        XPTrace.OutputFile = earlier
        ' OutputFile is back to main.log, so this line lands there and not in narrow.log.
        ramain.Monitor("wieder aktiviert")

        Assert.EndsWith("DebugError", Assert.Single(Lines(narrow, "Part020Dms")))
        Assert.EndsWith("DebugError", Assert.Single(Lines(narrow, "Part020Ramain")))
        Assert.EndsWith("wieder aktiviert", Assert.Single(Lines(earlier, "Part020Ramain")))
    End Sub

    <Fact>
    Public Sub RADebugFlagFiltersByBitTest()
        Dim trace As New XPTrace("Part020Flags", XPtraceAssemblyDebug.ModRAMain_Trace)
        Dim flags = {XPtraceSysDebug.SysErr, XPtraceSysDebug.DebugError, XPtraceSysDebug.fIn, XPtraceSysDebug.Leave}
        ' With the output option 0 from Dispose no flag passes, nor does the call without a flag.
        Assert.False(flags.Any(Function(f) trace.RADebugFlag(f)))
        Assert.False(trace.RADebugFlag())

        XPTrace.TraceOutputOption = XPTraceOutput.Console
        XPTrace.TraceOnlySysDebug = XPtraceSysDebug.SysNoDebugging
        ' Console output with SysNoDebugging as the filter lets every flag of the list through.
        Assert.True(flags.All(Function(f) trace.RADebugFlag(f)))
        Assert.True(trace.RADebugFlag())

        XPTrace.TraceOnlySysDebug = 0
        ' A filter of 0 lets nothing through although output is on.
        Assert.False(flags.Any(Function(f) trace.RADebugFlag(f)))
        Assert.False(trace.RADebugFlag())

        ' A sum of two flags, as callers build one, passes each of them and no other.
        XPTrace.TraceOnlySysDebug = XPtraceSysDebug.C_INIT_DEBUG + XPtraceSysDebug.C_EXCEPTION_DEBUG
        Assert.True(trace.RADebugFlag(XPtraceSysDebug.C_EXCEPTION_DEBUG))
        Assert.False(flags.Any(Function(f) trace.RADebugFlag(f)))

        XPTrace.TraceOnlySysDebug = XPtraceSysDebug.SysNoDebugging
        trace.AssemblyDebug = XPtraceAssemblyDebug.NoDebugging
        ' An instance whose AssemblyDebug is NoDebugging is blocked whatever the shared filter
        ' allows.
        Assert.False(trace.RADebugFlag(XPtraceSysDebug.DebugError))
    End Sub
End Class
