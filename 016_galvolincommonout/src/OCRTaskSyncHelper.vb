' Traces a synchronous OCR run over a list of input files, logging the requested timeout on entry
' and then logging exit.
Imports galvolin.common.ramain
Imports System.Collections.Generic
Imports System.Threading

Friend Class OCRTaskSyncHelper

    ''' <summary>
    ''' The default timeout is 5 * 60 = 300 seconds, used when callers omit dTimeOut.
    ''' </summary>
    Const C_DEF_TIMEOUT_IN_SECOND As Double = 5 * 60

    Private Shared _tracer As New clsTraceNet("OCRTaskSyncHelper")

    Public Function runOCRTaskSync(
                                  lstInputFiles As List(Of String),
                                  Optional dTimeOut As Double = C_DEF_TIMEOUT_IN_SECOND) As OCRTask
        _tracer.funcIn("TimeOut (sec): {0}", dTimeOut)
        _tracer.funcOut()
    End Function
End Class
