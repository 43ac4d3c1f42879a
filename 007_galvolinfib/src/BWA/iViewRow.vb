' One row of a BWA clsView: its type, formula, accounts and parent view, with Calculate computing
' the row and setValuePerDate feeding values.
Namespace BWA
Public Interface IViewRow

    Property eType() As eRowType
    Property iIndex() As Integer
    Property iFirstSumIndex() As Integer
    Property iAccounts() As Integer()
    Property sName() As String
    Property sFormula() As String
    Property sSB() As String
    Property lRef() As Integer
    Property bPercent() As Boolean
    Property yAE() As Byte
    Property yVS() As Byte

    Property Parent() As clsView

    Sub Calculate()
    Sub AddAccount(ByVal iAccount As Integer)
    ''' <summary>
    ''' Write-only indexed property: each set supplies a check date, a date range filter and a month
    ''' together with the Decimal value.
    ''' </summary>
    WriteOnly Property setValuePerDate(ByVal dtCheck As Date, ByVal dtRange As Fibu.clsFilterItem(Of Date), ByVal iMonat As Integer) As Decimal

End Interface
End Namespace
