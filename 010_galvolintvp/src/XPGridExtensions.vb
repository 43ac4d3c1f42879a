Imports galvolin.ui

Module XPGridExtensions
    ' Check if exists a Column with name <columnName> in the grid <grid>

    <System.Runtime.CompilerServices.Extension()> _
    Public Function ColumnExists(grid As XPGrid, columnName As String) As Boolean

        ' An empty grid returns False without looking up the name.
        If (grid.Columns.Count > 0) Then
            If grid.Columns(columnName) IsNot Nothing Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function

End Module
