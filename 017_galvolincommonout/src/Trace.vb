' Lazily creates one shared XPTrace for the image converter and routes exceptions into it through
' the Trace extension under the ExceptionErr flag, using the failing method's name as the function
' name.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts

Friend Class Trace

    Private Shared m_clsDebug As xptrace.XPTrace

    Public Shared ReadOnly Property clsDebug() As xptrace.XPTrace
        Get
            ' Created on first access; later calls reuse the same instance.
            If Trace.m_clsDebug Is Nothing Then
                Trace.m_clsDebug = New xptrace.XPTrace("convImages", XPtraceAssemblyDebug.Imageconverter)
            End If
            Return m_clsDebug
        End Get
    End Property

    Public Shared Function ErrorMessage(ByVal ex As System.Exception) As Long
        Return ErrorMessage(ex, False)
    End Function

    Public Shared Function ErrorMessage(ByVal ex As System.Exception, ByVal sMessageText As String) As Long
        ' The full exception text goes through the chunking trace path, so a long stack trace
        ' appears as several 40-character lines unless the output mode is Monitor.
        Extensions.Trace(clsDebug, XPtraceSysDebug.ExceptionErr, ex.TargetSite.Name, ex.ToString)
        Return 0
    End Function

    Public Shared Function ErrorMessage(ByVal ex As System.Exception, ByVal bSilent As Boolean) As Long
        Extensions.Trace(clsDebug, XPtraceSysDebug.ExceptionErr, ex.TargetSite.Name, ex.ToString)
        Return 0
    End Function
End Class
