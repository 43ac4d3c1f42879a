' Static pass-throughs that forward folder creation and the deleted-documents query to the given
' data source and return its results unchanged.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.Interfaces.Entitites

Namespace Data
	Public Class Export

		Public Shared Function CreateFolder(ByVal DataSource As DataSources.DMSDocumentDataSourceBase, ByVal parentFolder As DMSDocumentFolder, ByVal name As String, ByVal folderID As String) As DMSDocumentFolder
			Return DataSource.CreateFolder(parentFolder, name, folderID)
		End Function

		''' <summary>
		''' The returned count and whatever is put into RetList both come from the data source's own
		''' QueryDeletedDocuments.
		''' </summary>
		Public Shared Function QueryDeletedDocuments(ByVal DataSource As DMSDocumentDataSourceBase, ByVal firstCount As Integer, ByVal RetList As DMSDocumentListBase) As Integer
			Return DataSource.QueryDeletedDocuments(firstCount, RetList)
		End Function
	End Class
End Namespace
