' Wraps one of two journal data sources behind the IData interface and forwards every IData member
' to it. The constructor picks the implementation once, using the shared runtime instance, and
' stores it in _Data. Properties and methods then delegate straight through to that object. The
' inner object's Progress and ShowMessage events are caught through WithEvents and raised again
' from this class, so callers subscribe here and never see the inner object.
Imports galvolin.fib.Fibu

Namespace BWA
    Public Class clsData
        Implements IData
        Implements IDisposable

        Public Event Progress(ByVal iPercent As Integer, ByVal sStatusText As String) Implements IData.Progress
        Public Event ShowMessage(ByVal sText As String, ByVal eButton As System.Windows.Forms.MessageBoxButtons, ByVal eIcon As System.Windows.Forms.MessageBoxIcon, ByRef res As System.Windows.Forms.DialogResult) Implements IData.ShowMessage

        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below receive the inner object's events; once
        ''' the constructor assigns it, the concrete type stays fixed for the lifetime of this
        ''' wrapper.
        ''' </summary>
        Private WithEvents _Data As IData
        Private RAMain As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance

        Public Sub New()
            ' The flag is written on the shared runtime singleton before the check and stays set
            ' afterwards. A True result from RAFibu_Zwei_aktiv selects clsFibuII; anything else
            ' selects clsFibuI.
            RAMain.RAbFibu_Zwei_ohne_Meldung = True
            If RAMain.RAFibu_Zwei_aktiv(False) = True Then
                _Data = New clsFibuII()
            Else
                _Data = New clsFibuI()
            End If
        End Sub
        Public ReadOnly Property View(ByVal eType As eViewType, ByVal sPool As String) As clsView Implements IData.View
            Get
                Return _Data.View(eType, sPool)
            End Get


        End Property

        Public ReadOnly Property CurrentView As clsView Implements galvolin.fib.BWA.IData.CurrentView
            Get
                Return _Data.CurrentView
            End Get
        End Property
        Public Property Filter() As Fibu.clsFilter Implements IData.Filter
            Get
                ' Creates a filter on first read so callers can set dates on the returned object
                ' without a null check. The new filter is stored in the inner object, so later
                ' reads return the same instance.
                If _Data.Filter Is Nothing Then
                    _Data.Filter = New Fibu.clsFilter
                End If

                Return _Data.Filter
            End Get
            Set(ByVal value As Fibu.clsFilter)
                _Data.Filter = value
            End Set
        End Property

        Public Property DataCheckErrMsg As Boolean Implements Global.galvolin.fib.BWA.IData.DataCheckErrMsg
            Get
                Return _Data.DataCheckErrMsg
            End Get
            Set(value As Boolean)
                _Data.DataCheckErrMsg = value
            End Set
        End Property
        Public Sub Fill() Implements IData.Fill
            _Data.Fill()
        End Sub
        Public Function getMonth(ByVal iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getMonth
            Return _Data.getMonth(iYear)
        End Function

        Public Function getYears() As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getYears
            Return _Data.getYears()
        End Function

        Private Sub _CData_Progress(ByVal iPercent As Integer, ByVal sStatusText As String) Handles _Data.Progress
            RaiseEvent Progress(iPercent, sStatusText)
        End Sub

        ''' <summary>
        ''' res is passed ByRef through both events, so a button result set by the subscriber flows
        ''' back to the inner object that asked for it.
        ''' </summary>
        Private Sub _Data_ShowMessage(sText As String, eButton As System.Windows.Forms.MessageBoxButtons, eIcon As System.Windows.Forms.MessageBoxIcon, ByRef res As System.Windows.Forms.DialogResult) Handles _Data.ShowMessage
            RaiseEvent ShowMessage(sText, eButton, eIcon, res)
        End Sub

        Public Function getKonten(ByVal iYear As Integer) As System.ComponentModel.BindingList(Of System.Collections.Generic.KeyValuePair(Of Integer, String)) Implements IData.getKonten
            Return _Data.getKonten(iYear)
        End Function

        Public Property Pools As List(Of String) Implements IData.Pools
            Get
                Return _Data.Pools
            End Get
            Set(ByVal value As List(Of String))
                _Data.Pools = value
            End Set
        End Property

        Public Function getJournalData() As FibuDataset.JournalTabRow() Implements IData.getJournalData
            Return _Data.getJournalData
        End Function

#Region "IDisposable Support"
        Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            ' Only the reference to the inner object is dropped; once disposedValue is set, a
            ' second call skips the cleanup step.
            If Not Me.disposedValue Then
                If disposing Then


                    _Data = Nothing
                End If


            End If
            Me.disposedValue = True
        End Sub


        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region


    End Class

End Namespace
