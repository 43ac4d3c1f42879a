''' <summary>
''' Enum members carry fixed integer values, so each number must stay exactly as written.
''' </summary>
Public Enum DeviceCap
	VERTRES = 10
	DESKTOPVERTRES = 117
End Enum
