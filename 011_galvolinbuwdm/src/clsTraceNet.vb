' Wraps the shared Tracer base class: each constructor hands its arguments unchanged to the
' matching base constructor, and LogErr passes an exception on to the base LogError.
Imports galvolin.common.contracts

Friend Class clsTraceNet
    Inherits galvolin.common.out.Logging.Tracer

#Region "Public Methoden"
    Public Sub New(ByVal sTraceName As String)
        MyBase.New(sTraceName)
    End Sub

    Public Sub New(ByVal sTraceName As String, ByVal dbgFlag As XPtraceAssemblyDebug)
        MyBase.New(sTraceName, dbgFlag)
    End Sub

    Public Sub New(ByVal sTraceNameDummy As String, ByVal trace As galvolin.common.xptrace.XPTrace)
        MyBase.New(sTraceNameDummy, trace)
    End Sub

    Public Overloads Sub LogErr(ByVal ex As Exception)
        LogError(ex)
    End Sub

#End Region

End Class
