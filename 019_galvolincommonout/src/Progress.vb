''' <summary>
''' Event data carrying a progress range and the current value.
''' </summary>
Public Class Progress
	Inherits EventArgs

	Public Property Maximum As Integer
	Public Property Minimum As Integer
	Public Property Value As Integer

  End Class
