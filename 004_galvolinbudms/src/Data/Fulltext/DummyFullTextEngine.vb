' A no-op IFullTextEngine: every member either does nothing or returns a fixed value, so callers
' can hold an engine without any index behind it. IsUpToDate and Open report success, while
' CheckIndex and createBackup report failure. Both QueryDocuments overloads return Nothing rather
' than an empty sequence. FulltextIndexingService.ValidatePauseRequirements checks for this exact
' type and refuses to pause when it finds it.
Imports System.ComponentModel
Imports galvolin.common.ramain

Namespace Data.Fulltext
	Class DummyFullTextEngine
		Implements IFullTextEngine

		Public Function AddDocument(sPath As String, sTextContent As String, lastChangeDate As Date) As FullTextResult Implements IFullTextEngine.AddDocument
			Return FullTextResult.None
		End Function

		Public Event CancelLongOperation As CancelEventHandler Implements IFullTextEngine.CancelLongOperation

		Public Sub Close() Implements IFullTextEngine.Close

		End Sub

		Public Property CommandTimeout As Integer Implements IFullTextEngine.CommandTimeout


		Public Property DataPath As String Implements IFullTextEngine.DataPath


		Public Sub DeleteDocument(sPath As String) Implements IFullTextEngine.DeleteDocument

		End Sub

		Public Function Identifier() As String Implements IFullTextEngine.Identifier
			Return "DummyFullTextEngine"
		End Function

		Public Function IsUpToDate(filename As String, lastChangeDate As Date) As Boolean Implements IFullTextEngine.IsUpToDate
			' Because every document is reported as current, callers that check IsUpToDate before
			' AddDocument never try to add anything.
			Return True
		End Function

		Public Function Open() As Boolean Implements IFullTextEngine.Open
			Return True
		End Function

		Public Function QueryDocuments(searchtext As String) As IEnumerable(Of String) Implements IFullTextEngine.QueryDocuments
			' Callers must handle Nothing here, because no empty sequence is produced.
			Return Nothing
		End Function
		Public Function QueryDocuments(orListOfAndListOfSearchText As IEnumerable(Of IEnumerable(Of String))) As IEnumerable(Of String) Implements IFullTextEngine.QueryDocuments
			Return Nothing
		End Function
		Public Function QueryFulltext(sPath As String) As String Implements IFullTextEngine.QueryFulltext
			Return String.Empty
		End Function

		''' <summary>
		''' The clone is a fresh instance, so CommandTimeout and DataPath start at their defaults
		''' instead of the source's values.
		''' </summary>
		Public Function Clone() As Object Implements ICloneable.Clone
			Return New DummyFullTextEngine
		End Function

		Public Function CheckIndex() As Boolean Implements IFullTextEngine.CheckIndex
			Return False
		End Function

		Public Function createBackup(sBackupDir As String) As Boolean Implements IFullTextEngine.createBackup
			Return False
		End Function

		''' <summary>
		''' No data is removed and bInclPath is ignored. The result is True only when runtime
		''' setting entry 684 contains "#42439".
		''' </summary>
		Public Function removeFullTextDB(bInclPath As Boolean) As Boolean Implements IFullTextEngine.removeFullTextDB
			If RARuntime.Instance.RADat(684).Contains("#42439") Then
				Return True
			End If
			Return False
		End Function
	End Class
End Namespace
