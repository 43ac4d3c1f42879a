Imports galvolin.common.contracts

Namespace common.xptrace
''' <summary>
''' Detail levels that callers pass to XPTrace.RADebugFlag in place of an XPtraceSysDebug flag.
''' </summary>
Public Enum XPTraceDetail As Long
    ''' <summary>Verbose: the detailed trace lines.</summary>
    V = XPtraceSysDebug.XPTraceDetailed
End Enum
End Namespace
