' Contract for logging at error, info and warning level; each level takes plain text or a format
' with arguments, and errors can also take an exception.
Namespace Logging
	Public Interface ILogger

		Sub LogError(format As String, ParamArray args() As Object)
		Sub LogError(ex As Exception, message As String)
		Sub LogError(ex As Exception)
		Sub LogError(message As String)
		Sub LogInfo(message As String)
		Sub LogInfo(format As String, ParamArray args() As Object)
		Sub LogWarning(message As String)
		Sub LogWarning(format As String, ParamArray args() As Object)
	End Interface
End Namespace
