' Contract for the BWA data source: Fill loads data under the current Filter and Pools, and
' CurrentView or View, looked up by view type and pool, then give the computed views. The get
' functions return bindable lists of key/value pairs for years, and for the months and accounts of
' a given year. Progress and ShowMessage report to the UI, with ShowMessage handing the user's
' choice back through its ByRef DialogResult.
Imports System.Windows.Forms
Imports galvolin.fib.Fibu

Namespace BWA
Public Interface IData

    Event Progress(ByVal iPercent As Integer, ByVal sStatusText As String)
    Event ShowMessage(ByVal sText As String, ByVal eButton As MessageBoxButtons, ByVal eIcon As MessageBoxIcon, ByRef res As DialogResult)

    Property Filter() As clsFilter
    Property Pools() As List(Of String)
    ReadOnly Property CurrentView() As clsView
    ReadOnly Property View(ByVal eType As eViewType, ByVal sPool As String) As clsView

    Property DataCheckErrMsg() As Boolean

    Sub Fill()


    Function getJournalData() As FibuDataset.JournalTabRow()
    Function getYears() As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))
    Function getMonth(iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))
    Function getKonten(iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))

End Interface
End Namespace
