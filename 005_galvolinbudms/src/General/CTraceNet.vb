' Wraps an XPTrace instance to trace method entry, exit, information and errors under a name,
' tagging each entry with the name of the method that called the wrapper. The shared constructor
' sets process-wide XPTrace output options from the runtime's RADat setting before any instance
' exists. Entry, exit and error calls check the matching debug flag on the trace before formatting
' any text, while information calls write without that check. Each instance disposes its XPTrace,
' and tracing calls on it fail afterwards.
Imports System.Diagnostics
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.ramain

Namespace General
    ''' ---------------------------------------------------------------------------
    ''' <summary>
    ''' Tracing framework
    ''' </summary>
    ''' ---------------------------------------------------------------------------
    Public Class CTraceNet : Implements IDisposable

        <DebuggerStepThrough()> _
        Sub New(sTraceName As String)
            _sTraceName = sTraceName
            _oTrace = Nothing
            _dbgFlag = If(Debugger.IsAttached, XPtraceAssemblyDebug.XPTraceBreakOnEnter, XPtraceAssemblyDebug.TraceIsEnabled)

            _sTraceName = sTraceName
            _oTrace = New Global.galvolin.common.xptrace.XPTrace(sTraceName, _dbgFlag)
        End Sub

        ''' <summary>
        ''' Lets the caller choose the assembly debug flag instead of deriving it from whether a
        ''' debugger is attached.
        ''' </summary>
        <DebuggerStepThrough()> _
        Sub New(sTraceName As String, dbgFlag As XPtraceAssemblyDebug)
            _dbgFlag = dbgFlag

            _sTraceName = sTraceName
            _oTrace = New Global.galvolin.common.xptrace.XPTrace(sTraceName, _dbgFlag)
        End Sub

        ''' <summary>
        ''' Wraps an existing trace and takes its flag from it. The name is kept only for
        ''' TheTraceName, and Dispose will dispose the passed trace as well, so the caller shouldn't
        ''' keep using it afterwards.
        ''' </summary>
        <DebuggerStepThrough()> _
        Sub New(sTraceNameDummy As String, trace As Global.galvolin.common.xptrace.XPTrace)
            _dbgFlag = trace.AssemblyDebug

            _sTraceName = sTraceNameDummy
            _oTrace = trace
        End Sub

        Public ReadOnly Property TheTraceName As String
            Get
                Return (Me._sTraceName)
            End Get
        End Property

        ''' <summary>
        ''' Frame 0 is this method and frame 1 is the tracing method that called it, so frame 2 is
        ''' that method's caller. The name is right only when this is called directly from a public
        ''' tracing method of this class.
        ''' </summary>
        Public Function shortCallerName() As String

            Dim st As New StackTrace
            Return st.GetFrame(2).GetMethod.Name
        End Function

        ' segnala funzione in ingresso
        Sub funcIn()
            ' The flag check comes first, so the stack trace is built only when entry tracing is
            ' on.
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceFuncIn) Then _oTrace.Trace(XPtraceSysDebug.XPTraceFuncIn, Me.shortCallerName)
        End Sub
        ' segnala funzione in ingresso
        Sub funcIn(sText As String)
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceFuncIn) Then _oTrace.Trace(XPtraceSysDebug.XPTraceFuncIn, Me.shortCallerName, sText)
        End Sub
        ' segnala funzione in ingresso con la possibilita' di formattare parametri multipli
        Public Sub funcIn(strFormat As String, ParamArray params() As Object)
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceFuncIn) Then
                ' Formatting happens inside the flag check, so disabled tracing costs no
                ' String.Format call.
                Dim sText As String = String.Format(strFormat, params)
                _oTrace.Trace(XPtraceSysDebug.XPTraceFuncIn, Me.shortCallerName, sText)
            End If
        End Sub
        ' segnala funzione in uscita
        Sub funcOut()
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceFuncOut) Then _oTrace.Trace(XPtraceSysDebug.XPTraceFuncOut, Me.shortCallerName)
        End Sub
        ' segnala funzione in uscita
        Sub funcOut(sText As String)
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceFuncOut) Then _oTrace.Trace(XPtraceSysDebug.XPTraceFuncOut, Me.shortCallerName, sText)
        End Sub
        ' segnala funzione in uscita con la possibilita' di formattare parametri multipli
        Public Sub funcOut(strFormat As String, ParamArray params() As Object)
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceFuncOut) Then
                Dim sText As String = String.Format(strFormat, params)
                _oTrace.Trace(XPtraceSysDebug.XPTraceFuncOut, Me.shortCallerName, sText)
            End If
        End Sub
        ' scrivi informazione
        Public Sub logInfo(sInfo As String)
            ' Information goes through the trace overload that takes no flag, so no debug flag
            ' gates it here.
            _oTrace.Trace(Me.shortCallerName, sInfo)
        End Sub
        ' scrivi informazione con la possibilita' di formattare parametri multipli
        Public Sub logInfo(strFormat As String, ParamArray params() As Object)
            Dim sText As String = String.Format(strFormat, params)
            _oTrace.Trace(Me.shortCallerName, sText)

        End Sub

        ' scrivi un errore exc.message
        Public Sub logErr(ex As Exception)
            ' Only the exception message is traced, not its type or stack.
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceError) Then _oTrace.Trace(XPtraceSysDebug.XPTraceError, Me.shortCallerName, ex.Message)
        End Sub
        ' scrivi un errore
        Public Sub logErr(sErr As String)
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceError) Then _oTrace.Trace(XPtraceSysDebug.XPTraceError, Me.shortCallerName, sErr)
        End Sub
        ' scrivi un errore con la possibilita' di formattare parametri multipli
        Public Sub logErr(strFormat As String, ParamArray params() As Object)
            If _oTrace.RADebugFlag(XPtraceSysDebug.XPTraceError) Then
                Dim sText As String = String.Format(strFormat, params)
                _oTrace.Trace(XPtraceSysDebug.XPTraceError, Me.shortCallerName, sText)
            End If
        End Sub

        <DebuggerStepThrough()> _
        Shared Sub New()
            ' Text after the first "f=" in the setting is extracted, so "x f=abc" yields "abc".
            ' Only whether that text is non-empty matters: if it is, the shared output file name
            ' is cleared, file sharing with other processes is turned off and output goes to text
            ' and custom targets.
            Dim sRADAT As String = RARuntime.Instance.RADat(272)
            Dim traceTempPath = String.Empty
            If sRADAT.Contains("f=") Then
                traceTempPath = sRADAT.Substring(sRADAT.IndexOf("f=") + 2)
            End If

            If Not String.IsNullOrEmpty(traceTempPath) Then
                Global.galvolin.common.xptrace.XPTrace.OutputFile = String.Empty
                Global.galvolin.common.xptrace.XPTrace.ShareOutputFileWithOtherProcesses = False
                Global.galvolin.common.xptrace.XPTrace.TraceOutputOption = XPTraceOutput.Text Or XPTraceOutput.Custom
            End If
        End Sub

        ''' <summary>
        ''' Every constructor assigns the name, so this default is never seen.
        ''' </summary>
        Private _sTraceName As String = "DMS"
        Private _dbgFlag As XPtraceAssemblyDebug
        Private _oTrace As Global.galvolin.common.xptrace.XPTrace = Nothing

#Region "Dispose"
        Private disposedValue As Boolean  ' Per rilevare chiamate ridondanti

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' The flag stops a second Dispose from disposing the trace again. A call with
            ' disposing False marks the object disposed without releasing the trace.
            If Not Me.disposedValue Then
                If disposing Then
                    ' liberare le risorse gestite chiamate in modo esplicito

                    Me._oTrace.Dispose()
                    Me._oTrace = Nothing
                End If

                ' liberare le risorse non gestite condivise
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Non modificare il codice in questo metodo. Inserire il codice di pulitura in Dispose(disposing As Boolean).
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region

    End Class
End Namespace
