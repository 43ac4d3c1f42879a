''' <summary>
''' Base of the typed tables of the accounting's DataSets (KontoTab, the display tables, Auszugsnummer):
''' the columns given by the table, typed rows, Count and Item.
''' </summary>
Public MustInherit Class TypTabelle(Of TRow As Global.System.Data.DataRow)
    Inherits Global.System.Data.TypedTableBase(Of TRow)

    Protected Sub New(ByVal sName As String, ByVal spalten As (Name As String, Typ As Type)())
        Me.TableName = sName
        For Each s In spalten
            Me.Columns.Add(s.Name, s.Typ)
        Next
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return Me.Rows.Count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As TRow
        Get
            Return CType(Me.Rows(index), TRow)
        End Get
    End Property

    Protected Overrides Function CreateInstance() As Global.System.Data.DataTable
        Return CType(Activator.CreateInstance(Me.GetType()), Global.System.Data.DataTable)
    End Function

    Protected Overrides Function NewRowFromBuilder(ByVal builder As Global.System.Data.DataRowBuilder) As Global.System.Data.DataRow
        Return CType(Activator.CreateInstance(GetType(TRow), Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {builder}, Nothing), TRow)
    End Function

    Protected Overrides Function GetRowType() As Type
        Return GetType(TRow)
    End Function
End Class
