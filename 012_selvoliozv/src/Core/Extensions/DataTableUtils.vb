Option Strict On

Imports System.Runtime.CompilerServices

Namespace Core.Extensions

''' <summary>
''' AsInteger, AsString, AsDecimal, AsDateTime and AsDouble give Nothing only for a column index
''' outside the row. Values inside the range, DBNull included, are passed on to the DataTableUtils
''' method of the same name.
''' </summary>
Public Module DataRowExtensions

	''' <summary>
	''' DBNull abfangen
	''' </summary>
	<Extension()>
	Public Function AsInteger(row As DataRow, columnIndex As Integer) As Integer?
		If Not HasEntry(row, columnIndex) Then
			Return Nothing
		End If
		Return DataTableUtils.AsInteger(row, columnIndex)
	End Function

	<Extension()>
	Public Function AsString(row As DataRow, columnIndex As Integer) As String
		If Not HasEntry(row, columnIndex) Then
			Return Nothing
		End If
		Return DataTableUtils.AsString(row, columnIndex)
	End Function

	<Extension()>
	Public Function AsDecimal(row As DataRow, columnIndex As Integer) As Decimal?
		If Not HasEntry(row, columnIndex) Then
			Return Nothing
		End If
		Return DataTableUtils.AsDecimal(row, columnIndex)
	End Function

	<Extension()>
	Public Function AsDateTime(row As DataRow, columnIndex As Integer) As DateTime?
		If Not HasEntry(row, columnIndex) Then
			Return Nothing
		End If
		Return DataTableUtils.AsDateTime(row, columnIndex)
	End Function

	<Extension()>
	Public Function AsDouble(row As DataRow, columnIndex As Integer) As Double?
		If Not HasEntry(row, columnIndex) Then
			Return Nothing
		End If
		Return DataTableUtils.AsDouble(row, columnIndex)
	End Function

	<Extension()>
	Public Function RowIndex(row As DataRow) As Integer
		Return row.Table.Rows.IndexOf(row)
	End Function

	<Extension()>
	Public Function IsEmpty(row As DataRow) As Boolean
		' A cell counts as empty when it is Nothing, DBNull or has empty ToString text.
		' Whitespace-only text counts as a value.
		Return row.ItemArray.All(Function(f) f Is Nothing OrElse IsDBNull(f) OrElse [String].IsNullOrEmpty(f.ToString()))
	End Function

	''' <summary>
	''' Ermittelt, ob die Row an den Indices 0..exclusiveUpperBound-1 leer ist.
	''' </summary>
	<Extension()>
	Public Function IsEmpty(row As DataRow, exclusiveUpperBound As Integer) As Boolean
		' Unlike the overload above, an empty string counts as a value here. A bound beyond the
		' column count checks all columns, and a bound of zero or less returns True.
		Return row.ItemArray.Take(exclusiveUpperBound).All(Function(f) f Is Nothing OrElse IsDBNull(f))
	End Function

	''' <summary>
	''' Ermittelt die Anzahl der Spalten in einer DataRow.
	''' </summary>
	<Extension()>
	Public Function Length(row As DataRow) As Integer
		Return row.ItemArray.Length
	End Function

	''' <summary>
	''' Ermittelt für eine DataRow, ob ein Wert an einem bestimmten Spaltenindex vorhanden ist.
	''' </summary>
	''' <param name="row">Die Datenzeile, die zu prüfen ist</param>
	''' <param name="columnIndex">Der zu prüfende Spaltenindex</param>
	''' <returns>True, wenn ein Wert vorhanden ist, ansonsten false</returns>
	<Extension()>
	Public Function HasEntry(row As DataRow, columnIndex As Integer) As Boolean
		' True for any index within the row's columns, even when that cell holds DBNull.
		Return columnIndex >= 0 AndAlso columnIndex < Length(row)
	End Function

End Module

Public Module DataTableExtensions

	''' <summary>
	''' Ermittelt die genutzte Anzahl Spalten einer DataTable
	''' </summary>
	''' <param name="table">Die zu analysierende Datentabelle</param>
	''' <returns>Die Anzahl der Spalten bis einschließlich der letzten Spalte mit Wert</returns>
	<Extension()>
	Public Function ColumnCount(table As DataTable) As Integer
		' Example: if the last filled cells of two rows sit at index 2 and index 4, the result is
		' 5.
		Dim times = table.Rows.OfType(Of DataRow)().[Select](Function(r) r.ItemArray)
		Dim lastCellIndex As Integer = 0
		For Each row As Object() In times
			' Each row only scans columns beyond the highest index found so far, and column 0 is
			' never inspected. So an empty table, or one with values only in column 0, still
			' returns 1.
			For i As Integer = lastCellIndex + 1 To row.Length() - 1 
            	If row(i) IsNot Nothing AndAlso row(i) IsNot DBNull.Value AndAlso Not [String].IsNullOrEmpty(row(i).ToString()) Then
                	lastCellIndex = i
				End If
			Next
		Next

		Return lastCellIndex + 1

	End Function

End Module

End Namespace
