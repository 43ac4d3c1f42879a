''' <summary>
''' Because of stability reasons.
''' </summary>
Public Class Log4NetErrorHandling
    Implements log4net.Core.IErrorHandler

    ''' <summary>
    ''' All three overloads discard their arguments, so errors log4net reports internally, such as
    ''' failing appenders, are neither written anywhere nor raised.
    ''' </summary>
    Public Sub [Error](message As String, e As Exception, errorCode As log4net.Core.ErrorCode) Implements log4net.Core.IErrorHandler.[Error]
    End Sub

    Public Sub [Error](message As String, e As Exception) Implements log4net.Core.IErrorHandler.[Error]
    End Sub

    Public Sub [Error](message As String) Implements log4net.Core.IErrorHandler.[Error]
    End Sub

End Class
