' Carries a progress position, maximum and text, and pulls out-of-range numbers back into range.
Namespace Events
Public Class OnProgressEventArgs
	Inherits EventArgs

	Public ReadOnly Property CurrentPosition As Integer
	Public ReadOnly Property Maximum As Integer
	Public ReadOnly Property Info() As String

	Public Sub New(currentPosition As Integer, maximum As Integer, info As String)
		Me._maximum = If(maximum > 0, maximum, 1)
		If currentPosition < 0 Then
			Me._currentPosition = 0
		ElseIf currentPosition > maximum Then
			Me._currentPosition = maximum
		Else
			Me._currentPosition = currentPosition
		End If
		Me._info = If(info, String.Empty)

	End Sub

End Class
End Namespace
