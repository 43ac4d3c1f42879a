' Implements IData without any data: Fill does nothing, the events are never raised, and every
' query returns Nothing or a new empty list. Filter, Pools and DataCheckErrMsg are plain
' auto-properties that only store what callers set. clsData creates the Filter on first read,
' since nothing here does.
Imports galvolin.fib.Fibu

Namespace BWA
Partial Friend Class clsFibuII
    Implements IData

    Public Event Progress(ByVal iPercent As Integer, ByVal sStatusText As String) Implements IData.Progress
    Public Event ShowMessage(ByVal sText As String, ByVal eButton As System.Windows.Forms.MessageBoxButtons, ByVal eIcon As System.Windows.Forms.MessageBoxIcon, ByRef res As System.Windows.Forms.DialogResult) Implements IData.ShowMessage
    Property Filter() As Fibu.clsFilter Implements IData.Filter
    Property Pools As List(Of String) Implements IData.Pools
    Public Property DataCheckErrMsg As Boolean Implements IData.DataCheckErrMsg

    ''' <summary>
    ''' Callers going through clsData get Nothing here and from View and getJournalData, so they
    ''' must handle a missing view and missing rows.
    ''' </summary>
    Public ReadOnly Property CurrentView() As clsView Implements IData.CurrentView
        Get
            Return Nothing
        End Get
    End Property

    Public Function getJournalData() As FibuDataset.JournalTabRow() Implements IData.getJournalData
        Return Nothing
    End Function

    ''' <summary>
    ''' Like the members above, the Fibu II data (module 42) is not read here: Fill reads nothing, the lists
    ''' are empty and View is Nothing.
    ''' </summary>
    Public Sub Fill() Implements IData.Fill
    End Sub

    Public ReadOnly Property View(ByVal eType As eViewType, ByVal sPool As String) As clsView Implements IData.View
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' A fresh empty list is returned on each call, so one caller's additions never show up in a
    ''' later result.
    ''' </summary>
    Public Function getYears() As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getYears
        Return New System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))
    End Function

    Public Function getMonth(ByVal iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getMonth
        Return New System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))
    End Function

    Public Function getKonten(ByVal iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getKonten
        Return New System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String))
    End Function

End Class
End Namespace
