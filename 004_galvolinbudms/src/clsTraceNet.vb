#Region "Imports"

Imports galvolin.common
Imports galvolin.common.i18n
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports System
Imports System.Diagnostics
Imports System.Reflection

#End Region

#Region "OBSOLETE ..."

#Region "Definitionen"


''' <summary>
''' Die Klasse TraceNet stellt die TraceKlasse im Central Framework dar.
''' Jedes Modul sollte beim Initialisieren sich aus dem Central Framework instanziieren lassen.
''' Dabei kann ein Tracename sowie ein Bereich der Traceinformationen (Standard ausgeben) angegeben werden.
''' Diese Klasse stellt die Funktionen des COM Interfaces in .NET dar.
''' </summary>
''' <remarks>
''' </remarks>
Public Class clsTraceNet
    Implements IDisposable

#Region "Konstruktor"

    ''' <summary>
    ''' Dieser Konstruktor sollte im Normalfall verwendet werden. Er instanziiert
    ''' bzw. verbindet die Methode mit dem zentralen Trace Objekt. Die Debugflags werden über den Key:
    ''' "Process\...ramodul.../" in der startup.ini festgelegt.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub New(ByVal sTraceName As String)
        MyBase.New()
        ' The flags come from Tools.XPtraceAssemblyDebug rather than from the caller.
        Me._dbgFlag = Tools.XPtraceAssemblyDebug
        _sTraceName = sTraceName
        _oTrace = New XPTrace(sTraceName, _dbgFlag)
    End Sub


    ''' <summary>
    ''' Dieser Konstruktor sollte verwendet werden, wenn ein Bereich der Traceinformationen
    ''' ausgegeben werden soll. Die Debugflags werden dabei übergeben.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub New(ByVal sTraceName As String, ByVal dbgFlag As XPtraceAssemblyDebug)
        MyBase.New()
        Me._dbgFlag = dbgFlag
        _sTraceName = sTraceName
        _oTrace = New XPTrace(sTraceName, _dbgFlag)
    End Sub


    ''' <summary>
    ''' Dieser Konstruktor sollte verwendet werden, wenn die Trace Methoden
    ''' eines bereits instanziierten Modules verwendet werden sollen.
    ''' </summary>
    ''' <remarks>Der erste Parameter wird als Tracename übernommen.</remarks>
    <DebuggerStepThrough()> _
    Public Sub New(ByVal sTraceNameDummy As String, ByVal trace As XPTrace)
        MyBase.New()
        ' The existing trace's flags are adopted, and the name is only stored for
        ' TheTraceName. Dispose disposes this trace as well, so the passed instance cannot be
        ' used after this wrapper is disposed.
        Me._dbgFlag = trace.AssemblyDebug
        _sTraceName = sTraceNameDummy
        _oTrace = trace
    End Sub

#End Region 'Konstruktor

#Region "Member Variablen"

    Private _sTraceName As String = "DMS"
    Private _dbgFlag As XPtraceAssemblyDebug
    Private _oTrace As XPTrace = Nothing


    ''' <summary>
    ''' Static constructor. Setzt die Trace-Einstellungen entsprechend mit
    ''' der angegebenen Referenz-Startup.ini um.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Shared Sub New()
        ' Everything after the first "f=" is taken as the reference file name: "x;f=ref.ini"
        ' gives "ref.ini". The settings below change only when that name is non-empty.
        Dim raRef As String = RARuntime.Instance.RADat(RARuntimeDataParameters.StartupIniTraceReferenzFiles)
        Dim ReferenceStartupInifileName As String = String.Empty
        If raRef.Contains("f=") Then
            ReferenceStartupInifileName = raRef.Substring(raRef.IndexOf("f=") + 2)
        End If

        If Not String.IsNullOrEmpty(ReferenceStartupInifileName) Then
            ' These are Shared XPTrace settings, so they apply to every trace in the process.
            XPTrace.OutputFile = String.Empty
            XPTrace.ShareOutputFileWithOtherProcesses = False
            XPTrace.TraceOutputOption = XPTraceOutput.OdsAndManagedLogProxy Or XPTraceOutput.User2
        End If
    End Sub


#End Region 'Member Variablen

#Region "Methoden"

    Public ReadOnly Property TheTraceName() As String
        Get
            Return Me._sTraceName
        End Get
    End Property

    Public Function shortCallerName() As String
        Dim traceStack As StackTrace = New StackTrace()
        ' Frame 0 is this method and frame 1 is the trace method that called it, so frame 2 is
        ' that method's caller: Foo calling funcIn gives "Foo". Called directly from other
        ' code, it returns the caller's caller instead.
        Dim traceFrame As StackFrame = traceStack.GetFrame(2)
        Dim callerMethod As MethodBase = traceFrame.GetMethod()
        Return callerMethod.Name
    End Function

    ''' <summary>
    ''' Aufruf eines unwichtigen Code-Blocks
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub funcIn()
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceFunctionBody) Then
            _oTrace.Trace(XPtraceSysDebug.RATraceFunctionBody, shortCallerName())
        End If
    End Sub

    ''' <summary>
    ''' Aufruf eines unwichtigen Code-Blocks
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub funcIn(ByVal sText As String)
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceFunctionBody) Then
            _oTrace.Trace(XPtraceSysDebug.RATraceFunctionBody, shortCallerName(), sText)
        End If
    End Sub

    ''' <summary>
    ''' Aufruf eines unwichtigen Code-Blocks
    ''' </summary>
    ''' <remarks>Diese Methode ist für C# gedacht</remarks>
    <DebuggerStepThrough()> _
    Public Sub funcIn(ByVal strFormat As String, ByVal ParamArray params() As Object)
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceFunctionBody) Then
            ' The text is formatted only when the flag is on, so disabled tracing skips
            ' String.Format.
            Dim text As String = String.Format(strFormat, params)
            _oTrace.Trace(XPtraceSysDebug.RATraceFunctionBody, shortCallerName(), text)
        End If
    End Sub

    ''' <summary>
    ''' Rückkehr von einem unwichtigen Code-Block
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub funcOut()
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceFuncOut) Then
            _oTrace.Trace(XPtraceSysDebug.RATraceFuncOut, shortCallerName())
        End If
    End Sub

    ''' <summary>
    ''' Rückkehr von einem unwichtigen Code-Block
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub funcOut(ByVal sText As String)
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceFuncOut) Then
            _oTrace.Trace(XPtraceSysDebug.RATraceFuncOut, shortCallerName(), sText)
        End If
    End Sub

    ''' <summary>
    ''' Rückkehr von einem unwichtigen Code-Block
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub funcOut(ByVal strFormat As String, ByVal ParamArray params() As Object)
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceFuncOut) Then
            Dim text As String = String.Format(strFormat, params)
            _oTrace.Trace(XPtraceSysDebug.RATraceFuncOut, shortCallerName(), text)
        End If
    End Sub

    ''' <summary>
    ''' Logvermerk, der immer in die Datei geschrieben wird
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub logInfo(ByVal sInfo As String)
        ' Written without checking any debug flag.
        _oTrace.Trace(shortCallerName(), sInfo)
    End Sub

    ''' <summary>
    ''' Logvermerk, der immer in die Datei geschrieben wird
    ''' </summary>
    ''' <remarks>Log-Info-Vermerk mit vorformatiertem Text für C#</remarks>
    <DebuggerStepThrough()> _
    Public Sub logInfo(ByVal strFormat As String, ByVal ParamArray params() As Object)
        Dim text As String = String.Format(strFormat, params)
        _oTrace.Trace(shortCallerName(), text)
    End Sub

    ''' <summary>
    ''' Meldung eines unerwarteten Fehlers
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub logErr(ByVal ex As Exception)
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceException) Then
            _oTrace.Trace(XPtraceSysDebug.RATraceException, shortCallerName(), ex.ToString())
        End If
        ' TraceLogger receives the error whether or not exception tracing is enabled.
        TraceLogger.LogError(ex)
    End Sub

    ''' <summary>
    ''' Logvermerk, der immer in die Datei geschrieben wird
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub logErr(ByVal sErr As String)
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceException) Then
            _oTrace.Trace(XPtraceSysDebug.RATraceException, shortCallerName(), sErr)
        End If
        ' TraceLogger always gets the message, prefixed with the caller name and a space.
        TraceLogger.LogError(shortCallerName() & " " & sErr)
    End Sub

    ''' <summary>
    ''' Logvermerk, der immer in die Datei geschrieben wird
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    <DebuggerStepThrough()> _
    Public Sub logErr(ByVal strFormat As String, ByVal ParamArray params() As Object)
        If _oTrace.RADebugFlag(XPtraceSysDebug.RATraceException) Then
            Dim text As String = String.Format(strFormat, params)
            _oTrace.Trace(XPtraceSysDebug.RATraceException, shortCallerName(), text)
        End If
        ' TraceLogger receives the unformatted string with the caller name prepended, and the
        ' params separately.
        TraceLogger.LogError(shortCallerName() & " " & strFormat, params)
    End Sub

#End Region 'Methoden

#Region "IDisposable Support"

    ' Dient zur Erkennung redundanter Aufrufe.
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' After Dispose _oTrace is Nothing, so any further trace call throws a
        ' NullReferenceException.
        If Not Me.disposedValue Then
            If disposing Then
                _oTrace.Dispose()
                _oTrace = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

#End Region 'Definitionen

#End Region 'OBSOLETE ...
