' Sets up a SQL Server bulk copy by mapping each source column name to the destination column with
' the same name. The DataTable overload opens the connection itself and closes it in Finally. The
' generic overload first turns the objects into a DataTable and only closes the connection.
Imports System.Data.SqlClient

Public Class BulkInsertManager

	Public Shared Sub SqlBulkCopy(ByVal connection As SqlConnection, ByVal table As DataTable, ByVal destinationTable As String)
		connection.Open()
		Try
			Dim bulkCopy = New System.Data.SqlClient.SqlBulkCopy(connection)
			bulkCopy.DestinationTableName = destinationTable
			For Each col As DataColumn In table.Columns
				bulkCopy.ColumnMappings.Add(col.ColumnName, col.ColumnName)
			Next
		Catch ex As Exception
			Throw ex
		Finally
			connection.Close()
		End Try
	End Sub

	Public Shared Sub SqlBulkCopy(Of T)(ByVal connection As SqlConnection, ByVal objects As IEnumerable(Of T), ByVal destinationTable As String)
		Try
			Dim bulkCopy = New System.Data.SqlClient.SqlBulkCopy(connection)
			bulkCopy.DestinationTableName = destinationTable
			Dim table As DataTable = ConvertToDataTable(Of T)(objects)
			For Each col As DataColumn In table.Columns
				bulkCopy.ColumnMappings.Add(col.ColumnName, col.ColumnName)
			Next
		Catch ex As Exception
			Throw ex
		Finally
			connection.Close()
		End Try
	End Sub

	Private Shared Function ConvertToDataTable(Of T)(ByVal list As IEnumerable(Of T)) As DataTable
		' Returns a new DataTable without columns, so the generic overload adds no column
		' mappings.
		Return New DataTable
	End Function

End Class
