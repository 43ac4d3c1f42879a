' Carries the result of a lookup for one case number: whether it exists, whether the Hauptkonto
' exists, and which Unterkonten were found. Each of the three Boolean? values stays Nothing when
' the caller did not supply it, and the case number itself is required.
Imports selvolio.zv.Akten

Namespace Events
Public Class FokoFoundEventArgs
	Inherits System.EventArgs

	Public ReadOnly Property ZvAktennummer As ZvAktennummer
	Public ReadOnly Property Exists As Boolean?
	Public ReadOnly Property ExistsHauptkonto As Boolean?
	Public ReadOnly Property Unterkonten As IEnumerable(Of ZvAktennummer)
	Public ReadOnly Property ExistsUnterkonten As Boolean?
		Get
			Dim unterkonten = Me._unterkonten
			' Nothing when no list was passed, otherwise whether the stored list has at least one
			' entry.
			Return If(unterkonten Is Nothing, New Boolean?, Enumerable.Any(Of ZvAktennummer)(unterkonten))
		End Get
	End Property
	Public ReadOnly Property AktennummerString As String
		Get
			Return Me.ZvAktennummer.AsAktennummer
		End Get
	End Property

	Public Sub New(foundZvAktennummer As ZvAktennummer, Optional exists As Boolean? = Nothing, Optional existsHauptkonto As Boolean? = Nothing, Optional unterkonten As IEnumerable(Of ZvAktennummer) = Nothing)
		MyBase.New()
		If foundZvAktennummer Is Nothing Then Throw New ArgumentNullException(NameOf(foundZvAktennummer))
		Me._ZvAktennummer = foundZvAktennummer
		Me._exists = exists
		Me._existsHauptkonto = existsHauptkonto
		If unterkonten Is Nothing Then Return
		' The sequence is copied into a list once, so later changes to the caller's source do not
		' alter the event data.
		Me._unterkonten = Enumerable.ToList(Of ZvAktennummer)(unterkonten).AsEnumerable
	End Sub

End Class
End Namespace
