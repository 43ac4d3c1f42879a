' Implements log4net's IErrorHandler with empty bodies, so errors that log4net reports about its
' own appenders or configuration are discarded.
Imports log4net.Core

Namespace Logging
Public Class Log4NetErrorHandling
    Implements log4net.Core.IErrorHandler

    Public Sub [Error](message As String, e As Exception, errorCode As ErrorCode) Implements IErrorHandler.Error
        ' Nothing to do
    End Sub

    Public Sub [Error](message As String, e As Exception) Implements IErrorHandler.Error
        ' Nothing to do
    End Sub

    Public Sub [Error](message As String) Implements IErrorHandler.Error
        ' Nothing to do
    End Sub
End Class
End Namespace
