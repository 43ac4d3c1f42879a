' Exception for an empty Aktennummer; a null or empty message falls back to a default text.
Namespace Exceptions
	<Serializable>
	Public Class AktennummerEmptyException
		Inherits Exception
		Public Sub New(message As String)
			MyBase.New(If(String.IsNullOrEmpty(message), "Die Aktennumer ist leer.", message))
		End Sub

	End Class
End Namespace
