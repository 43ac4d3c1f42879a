Namespace Tracing
    ''' <summary>
    ''' Trace lines with a sub flag. A namespace of its own (imported by the project) keeps the
    ''' unqualified Trace(...) calls of the DMS on the Extensions modules.
    ''' </summary>
    Public Module TraceSubFlagExtensions
        ''' <summary>A data source trace line with its sub flag; bEnter False marks the function's end.</summary>
        <System.Runtime.CompilerServices.Extension>
        Public Sub Trace(ByVal clsDebug As galvolin.common.xptrace.XPTrace, ByVal flag As galvolin.common.contracts.XPtraceSysDebug, ByVal subFlag As XPsubTraceDbmCommands, ByVal functionname As String, Optional ByVal bEnter As Boolean = True)
            clsDebug.Trace(flag, functionname, subFlag.ToString() & If(bEnter, " Enter", " Leave"))
        End Sub

    End Module
End Namespace
