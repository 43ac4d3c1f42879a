Imports log4net.Core

''' <summary>
''' Schluckt Log-Fehler, damit nur 1 Fehlerdialog bei der Initialisierung angezeigt wird.
''' </summary>
Public Class Log4NetErrorHandling
	Implements IErrorHandler

	Public Sub New()
	End Sub

	''' <summary>
	''' All overloads are empty, so log4net internal errors are dropped and never open a dialog.
	''' </summary>
	Public Sub [Error](ByVal message As String, ByVal e As Exception, ByVal errorCode As log4net.Core.ErrorCode) Implements log4net.Core.IErrorHandler.Error

	End Sub

	Public Sub [Error](ByVal message As String, ByVal e As Exception) Implements log4net.Core.IErrorHandler.Error

	End Sub

	Public Sub [Error](ByVal message As String) Implements log4net.Core.IErrorHandler.Error

	End Sub

End Class
