' Exception whose message quotes an address whose Anredeschlüssel could not be processed.
Namespace Exceptions
	<Serializable>
	Public Class AnredeschlüsselFormatException
		Inherits Exception
		Public Sub New(adresse As String)
			MyBase.New($"Der Anredeschlüssel der Adresse '{adresse}' kann nicht verarbeitet werden.")
		End Sub

	End Class
End Namespace
