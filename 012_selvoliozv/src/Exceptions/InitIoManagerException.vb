' Exceptions for a failed initialisation and for a version conflict. InitIoManagerException has
' four constructors: given a reason, it appends that reason to a fixed prefix, and otherwise it
' uses a fixed message. An inner exception can be attached in either case.
' VersionConflictException passes its message through unchanged.
Namespace Exceptions
	''' <summary>
	''' Fehler beim Initialiseren der Datenbank
	''' </summary>
	<Serializable()>
	Public Class InitIoManagerException
		Inherits Exception

		Public Sub New(reason As String, innerException As Exception)
			MyBase.New($"Die Zwangsvollstreckung konnte nicht korrekt initialisiert werden: {reason}", innerException)
		End Sub

		Public Sub New(reason As String)
			MyBase.New($"Die Zwangsvollstreckung konnte nicht korrekt initialisiert werden: {reason}")
		End Sub

		Public Sub New(innerException As Exception)
			MyBase.New("Fehler bei der Initiallisierung der Zwangsvollstreckung.", innerException)
		End Sub

		Public Sub New()
			MyBase.New("Fehler bei der Initiallisierung der Zwangsvollstreckung.")
		End Sub
	End Class

	Public Class VersionConflictException
		Inherits Exception
		Public Sub New(message As String)
			MyBase.New(message)
		End Sub
	End Class

End Namespace
