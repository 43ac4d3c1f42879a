''' <summary>
''' Holds ExceptionHandling, where Throw and ThrowException are aliases of ReThrow (0).
''' </summary>
Module Enums
	Friend Enum ExceptionHandling
		ReThrow = 0
		CatchWithDisplayingErrorMsg
		[Throw] = ReThrow
		ThrowException = ReThrow
	End Enum
End Module
