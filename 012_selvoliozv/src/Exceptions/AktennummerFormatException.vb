' Exception for a badly formatted Aktennummer; its Obsolete attribute, set to error, makes every
' use fail to compile and names the replacement type.
Namespace Exceptions
	<Obsolete("User Selvolio.ZV.Akten.AktennummerformatException from Selvolio.ZV.Definitions", True)>
	<Serializable()>
	Public Class AktennummerFormatException
		Inherits Exception

		Public Sub New(ByVal aktennummer As String)
			MyBase.New(String.Format("Die Aktennumer {0} hat ein falsches Format.", aktennummer))
		End Sub

	End Class
End Namespace
