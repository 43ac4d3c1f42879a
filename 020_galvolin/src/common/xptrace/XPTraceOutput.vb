Namespace common.xptrace
''' <summary>
''' Where XPTrace.Monitor writes its lines; the kinds combine with Or. No kind set (0) means
''' tracing is off.
''' ToFile, FILE_SYNCHRONOUS and Text write to XPTrace.OutputFile, Console to the console; the
''' monitor kinds hand the line to the process's trace listeners (System.Diagnostics.Trace).
''' </summary>
<Flags()>
Public Enum XPTraceOutput
    Console = 1
    ToFile = 2
    FILE_SYNCHRONOUS = 4
    Text = 8
    Monitor = 16
    ToDebugQueue = 32
    Net = 64
    TraceClient = 128
    OdsAndManagedLogProxy = 256
    Custom = 512
    User2 = 1024
    Combined = ToFile Or Monitor
End Enum
End Namespace
