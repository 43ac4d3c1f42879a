Imports System.IO
Imports System.Text
Imports galvolin.common.contracts

Namespace common.xptrace
''' <summary>
''' The suite's trace channel: one instance a log name and assembly channel (AssemblyDebug).
''' Monitor writes one line (time, log name, texts) to the targets that the shared
''' TraceOutputOption names; RADebugFlag tells callers whether a line of a given kind would be
''' written. Tracing is off until a caller sets TraceOutputOption (from RADat(272)).
''' </summary>
Public Class XPTrace
    Implements IDisposable

    Private Shared ReadOnly _writeLock As New Object

    ''' <summary>Targets of every channel of the process; 0 (the start) is off.</summary>
    Public Shared Property TraceOutputOption As XPTraceOutput

    ''' <summary>The file that the file targets append to.</summary>
    Public Shared Property OutputFile As String = String.Empty

    ''' <summary>Lets other processes write to OutputFile while a line is written.</summary>
    Public Shared Property ShareOutputFileWithOtherProcesses As Boolean

    ''' <summary>
    ''' The kinds of line (bit-tested against RADebugFlag's flag) that pass: -1 all, 0 none.
    ''' </summary>
    Public Shared Property TraceOnlySysDebug As XPtraceSysDebug = XPtraceSysDebug.SysNoDebugging

    Public Property Logname As String

    ''' <summary>The channel; NoDebugging switches this instance off.</summary>
    Public Property AssemblyDebug As XPtraceAssemblyDebug

    Public Sub New(Logname As String, AssemblyDebug As XPtraceAssemblyDebug)
        Me.Logname = Logname
        Me.AssemblyDebug = AssemblyDebug
    End Sub

    ''' <summary>
    ''' Whether this channel traces and, given a flag, whether it passes TraceOnlySysDebug. Without
    ''' a flag (-1, every bit) any filter but 0 passes.
    ''' </summary>
    Public Function RADebugFlag(Optional flag As XPtraceSysDebug = XPtraceSysDebug.SysNoDebugging) As Boolean
        If TraceOutputOption = 0 OrElse AssemblyDebug = XPtraceAssemblyDebug.NoDebugging Then Return False
        Return (TraceOnlySysDebug And flag) <> 0
    End Function

    ''' <summary>Writes one line: time, log name, function and the texts given.</summary>
    Public Sub Monitor(sFunction As String, Optional s1 As String = Nothing, Optional s2 As String = Nothing,
                       Optional s3 As String = Nothing, Optional s4 As String = Nothing)
        Dim target = TraceOutputOption
        If target = 0 OrElse AssemblyDebug = XPtraceAssemblyDebug.NoDebugging Then Return

        Dim texts As New List(Of String) From {sFunction, s1, s2, s3, s4}
        While texts.Count > 1 AndAlso String.IsNullOrEmpty(texts(texts.Count - 1))
            texts.RemoveAt(texts.Count - 1)
        End While
        Dim line = Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & vbTab & Logname & vbTab & String.Join(vbTab, texts)

        SyncLock _writeLock
            If (target And (XPTraceOutput.ToFile Or XPTraceOutput.FILE_SYNCHRONOUS Or XPTraceOutput.Text)) <> 0 AndAlso Not String.IsNullOrEmpty(OutputFile) Then
                Dim share = If(ShareOutputFileWithOtherProcesses, FileShare.ReadWrite, FileShare.Read)
                Using stream As New FileStream(OutputFile, FileMode.Append, FileAccess.Write, share),
                      writer As New StreamWriter(stream, New UTF8Encoding(False))
                    writer.WriteLine(line)
                End Using
            End If
            If (target And XPTraceOutput.Console) <> 0 Then Console.WriteLine(line)
            If (target And Not (XPTraceOutput.ToFile Or XPTraceOutput.FILE_SYNCHRONOUS Or XPTraceOutput.Text Or XPTraceOutput.Console)) <> 0 Then
                Trace.WriteLine(line)
            End If
        End SyncLock
    End Sub

    ''' <summary>Holds no open file: each line opens and closes it.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
End Namespace
