''' <summary>
''' Fixed-layout text column for remarks: header and name come from one constant, sorting is
''' disabled, and the width is 170 pixels.
''' </summary>
Public Class BemerkungColumn
    Inherits DataGridViewTextBoxColumn
    Private Const COLUMN_NAME As String = "Bemerkung"
    Public Sub New()
        Me.CellTemplate = New DataGridViewTextBoxCell()
        Me.HeaderText = COLUMN_NAME
        Me.Name = COLUMN_NAME
        Me.SortMode = DataGridViewColumnSortMode.NotSortable
        Me.Width = 170
    End Sub
End Class
