' Wraps an XPTrace instance behind the ILogger contract and writes caller-tagged lines for
' function entry and exit, info, warnings and errors. Most methods first ask the wrapped trace
' whether the matching debug category is on, so a disabled category costs only that test and no
' string formatting. LogInfo writes without a category test. The error methods also forward to
' ProcessLogger whether or not the trace category is on. The caller name is read from the stack
' two frames up, so the logging methods must be called directly from the code being traced.
' Dispose releases the wrapped trace and sets it to Nothing, so a Tracer must not be used after
' Dispose.
Imports galvolin.common.contracts
Imports galvolin.common.xptrace

Namespace Logging
Public Class Tracer
    Implements IDisposable, ILogger
    '######################################################################################################################
    ' Member
    '######################################################################################################################
    ' Vars ------------------------------------------------------------------------------------------------
    Private _sTraceName As String = "DMS"
    ''' <summary>
    ''' Debug category the wrapped trace was created with; when a trace is passed in, it is copied
    ''' from that trace.
    ''' </summary>
    Private _dbgFlag As XPtraceAssemblyDebug
    ''' <summary>
    ''' The wrapped trace that does the actual writing; every logging method dereferences it.
    ''' </summary>
    Private _oTrace As xptrace.XPTrace = Nothing ' Trace

    <DebuggerStepThrough()>
    Shared Sub New()
        ' Reads a runtime configuration string; any text after the first "f=" marker is taken as
        ' an output file path.
        Dim traceConfiguration As String = ramain.RARuntime.Instance.RADat(272)
        Dim filepath = String.Empty

        ' Lese die Datei aus, die direkt nach dem Wert "f=" aufgezeichnet wurde
        If traceConfiguration.Contains("f=") Then
            ' Takes everything to the end of the string, for example "x;f=C:\t.log" gives
            ' "C:\t.log".
            filepath = traceConfiguration.Substring(traceConfiguration.IndexOf("f=") + 2)
        End If

        ' Only when a path was found are the XPTrace output settings changed; they are shared
        ' statics, so they apply to every trace in the process, not just to this class.
        If Not String.IsNullOrEmpty(filepath) Then
            xptrace.XPTrace.OutputFile = String.Empty
            xptrace.XPTrace.ShareOutputFileWithOtherProcesses = False
            xptrace.XPTrace.TraceOutputOption = XPTraceOutput.Combined
        End If
    End Sub

    <DebuggerStepThrough()>
    Public Sub New(ByVal sTraceName As String)
        ' Without an explicit flag, the trace is created under the clsTrace category.
        _dbgFlag = XPtraceAssemblyDebug.clsTrace
        _sTraceName = sTraceName
        _oTrace = New xptrace.XPTrace(sTraceName, _dbgFlag)
    End Sub

    <DebuggerStepThrough()>
    Public Sub New(ByVal sTraceName As String, ByVal dbgFlag As XPtraceAssemblyDebug)
        _dbgFlag = dbgFlag
        _sTraceName = sTraceName
        _oTrace = New xptrace.XPTrace(sTraceName, _dbgFlag)
    End Sub

    ''' <summary>
    ''' Shares an existing trace instead of creating one; disposing this wrapper also disposes that
    ''' shared trace.
    ''' </summary>
    <DebuggerStepThrough()>
    Public Sub New(ByVal sTraceNameDummy As String, ByVal trace As xptrace.XPTrace)
        _dbgFlag = trace.AssemblyDebug
        _sTraceName = sTraceNameDummy
        _oTrace = trace
    End Sub

    ReadOnly Property TheTraceName As String
        Get
            Return _sTraceName
        End Get
    End Property

    Public Function shortCallerName() As String
        ' Frame 0 is this function and frame 1 is the Tracer method that called it, so frame 2 is
        ' the caller of that method: if Load calls LogInfo, the name written is "Load".
        Return New StackTrace().GetFrame(2).GetMethod().Name
    End Function

#Region "Public interface"
    Public Sub funcIn()
        ' The category test keeps the stack walk in shortCallerName from running when entry
        ' tracing is off.
        If _oTrace.RADebugFlag(XPtraceSysDebug.fIn) Then _oTrace.Trace(XPtraceSysDebug.fIn, shortCallerName)
    End Sub
    Public Sub funcIn(ByVal sText As String)
        If _oTrace.RADebugFlag(XPtraceSysDebug.fIn) Then _oTrace.Trace(XPtraceSysDebug.fIn, shortCallerName, sText)
    End Sub
    Public Sub funcIn(ByVal strFormat As String, ByVal ParamArray params() As Object)
        If _oTrace.RADebugFlag(XPtraceSysDebug.fIn) Then
            ' Formatting happens only after the category test passes, so disabled tracing never
            ' pays for String.Format.
            Dim sText As String = String.Format(strFormat, params)
            _oTrace.Trace(XPtraceSysDebug.fIn, shortCallerName, sText)
        End If
    End Sub
    '
    Public Sub funcOut()
        If _oTrace.RADebugFlag(XPtraceSysDebug.fOut) Then _oTrace.Trace(XPtraceSysDebug.fOut, shortCallerName)
    End Sub
    Public Sub funcOut(ByVal sText As String)
        If _oTrace.RADebugFlag(XPtraceSysDebug.fOut) Then _oTrace.Trace(XPtraceSysDebug.fOut, shortCallerName, sText)
    End Sub
    Public Sub funcOut(ByVal strFormat As String, ByVal ParamArray params() As Object)
        If _oTrace.RADebugFlag(XPtraceSysDebug.fOut) Then
            Dim sText As String = String.Format(strFormat, params)
            _oTrace.Trace(XPtraceSysDebug.fOut, shortCallerName, sText)
        End If
    End Sub
    '
    Public Sub LogInfo(ByVal sInfo As String) Implements ILogger.LogInfo
        ' Unlike the other methods, info lines are written without checking a debug category.
        _oTrace.Trace(shortCallerName, sInfo)
    End Sub
    Public Sub LogInfo(ByVal strFormat As String, ByVal ParamArray params() As Object) Implements ILogger.LogInfo
        Dim sInfo As String = String.Format(strFormat, params)
        _oTrace.Trace(shortCallerName, sInfo)
    End Sub
    '
    Public Sub LogError(ByVal ex As Exception) Implements ILogger.LogError
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, ex.ToString)
        ' ProcessLogger is called even when the trace category is off, so errors are never lost
        ' just because tracing is disabled.
        ProcessLogger.LogError(ex)
    End Sub

    Public Sub LogError(ByVal ex As Exception, ByVal message As String) Implements ILogger.LogError
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, $"{message}: {ex.ToString}")
        ' The process log gets the caller name and the message, separated by a space, for example
        ' "Load disk full".
        ProcessLogger.LogError(ex, shortCallerName() & " " & message)
    End Sub

    ''' <summary>LogError(ex) under the name the DMS (004) calls.</summary>
    Public Sub LogErr(ByVal ex As Exception)
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, ex.ToString)
        ProcessLogger.LogError(ex)
    End Sub

    ''' <summary>LogError(ex, message) under the name the DMS (004) calls.</summary>
    Public Sub LogErr(ByVal ex As Exception, ByVal message As String)
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, $"{message}: {ex.ToString}")
        ProcessLogger.LogError(ex, shortCallerName() & " " & message)
    End Sub

    Public Sub LogErr(ByVal sErr As String) Implements ILogger.LogError
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, sErr)
        ProcessLogger.LogError(shortCallerName() & " " & sErr)
    End Sub

    Public Sub LogErr(ByVal strFormat As String, ByVal ParamArray params() As Object) Implements ILogger.LogError
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then
            Dim sErr As String = String.Format(strFormat, params)
            _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, sErr)
        End If
        ' The process log receives the format string with the caller name prepended and the raw
        ' parameters: a caller "Load" and the format "{0} failed" become "Load {0} failed".
        ProcessLogger.LogError(shortCallerName() & " " & strFormat, params)
    End Sub
    '
    Public Sub LogWarning(ByVal ex As Exception)
        ' Warnings go to the clsERR category and carry only the exception message, not the stack;
        ' nothing is sent to ProcessLogger.
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, ex.Message)
    End Sub

    Public Sub LogWarning(ByVal sErr As String) Implements ILogger.LogWarning
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, sErr)
    End Sub

    Public Sub LogWarning(ByVal strFormat As String, ByVal ParamArray params() As Object) Implements ILogger.LogWarning
        If _oTrace.RADebugFlag(XPtraceSysDebug.clsERR) Then
            Dim sErr As String = String.Format(strFormat, params)
            _oTrace.Trace(XPtraceSysDebug.clsERR, shortCallerName, sErr)
        End If
    End Sub
#End Region


#Region "IDisposable Support"
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The wrapped trace is disposed at most once, and only on an explicit Dispose, not from a
        ' finalizer path.
        If Not Me.disposedValue Then
            If disposing Then
                Me._oTrace.Dispose()
                Me._oTrace = Nothing
            End If
        End If
        ' The flag is set even when disposing is False, so a later Dispose(True) would not release
        ' the trace.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

End Namespace
