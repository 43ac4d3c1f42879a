' Exception whose message names a company whose Rechtsform is missing.
Namespace Exceptions
	<Serializable>
	Public Class RechtsformFürFirmaFehltException
		Inherits Exception
		Public Sub New(firmenname As String)
			MyBase.New($"Die Rechtsform für Firma '{firmenname}' fehlt.")
		End Sub

	End Class
End Namespace
