' Carries one informational text for an event, storing Nothing as an empty string.
Namespace Events
Public Class InfoEventArgs
	Inherits EventArgs

	Public ReadOnly Property Info() As String
	Public Sub New(info As String)
		Me._info = If(info, String.Empty)
	End Sub
End Class
End Namespace
