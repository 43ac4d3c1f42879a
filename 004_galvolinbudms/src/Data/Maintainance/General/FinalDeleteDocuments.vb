' Permanently deletes documents that are marked for deletion, as a maintenance job. Execute runs
' Invoke, which creates the tracer and subscribes to the data source's system-lock wait event for
' the length of the run. The actual deletion is delegated to
' ExternCalls.FinalDeleteMarkedDocuments. Lock waits and progress events are forwarded to this
' job's own subscribers, and either can set the shared Cancel flag. Any exception is logged and
' turned into a False result with a reason text.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data.Maintainance
Imports Selvolio.Communication.Base
Imports Selvolio.Central.Audio

Namespace Data.Maintainance.General

    <JobName(FinalDeleteDocuments._NAME)>
    Friend Class FinalDeleteDocuments
        Implements IMaintainanceJob
        Implements IProgress

        ''' <summary>
        ''' Exposed through WhyCannotExecute. Once set, it is not overwritten by later exceptions.
        ''' </summary>
        Private _reason As String

        Private _dataSource As DataSources.DMSDocumentDataSourceBase

        Private _logger As log4net.ILog

        ''' <summary>
        ''' Created at the start of each Invoke, so the log helpers below can only be used once a
        ''' run has begun.
        ''' </summary>
        Private _tracer As clsTraceNet

        Friend Const _NAME As String = "FinalDeleteDocuments"

        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

        Public Event Progress As ProgressEventHandler Implements IProgress.Progress

        ''' <summary>
        ''' Holds the flag behind Cancel, which the event handlers write while the job runs.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)

        Public Sub New(ds As DataSources.DMSDocumentDataSourceBase)
            _dataSource = ds
        End Sub

        ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                ' Because this is always True, WhyCannotExecute only carries text after a failed
                ' run.
                Return True
            End Get
        End Property

        ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Zum Löschen markierte Dokumente unwiderruflich löschen"
            End Get
        End Property

        Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return Invoke()
        End Function

        ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property

        ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            ' The job has no configurable properties, so every name yields Nothing and SetProperty
            ' ignores its input.
            Return Nothing
        End Function

        Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property

        ReadOnly Property DataSource As DataSources.DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

        Private Function Invoke() As Boolean
            _tracer = New clsTraceNet(_NAME)
            ' Removed in Finally, so the handler does not stay attached to the data source's lock
            ' after a run, even when the run throws.
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            Try
                Return DoWork()
            Catch ex As Exception
                Me.LogError(ex)
                ' Keeps an earlier reason rather than replacing it with this exception's messages.
                If String.IsNullOrEmpty(_reason) Then
                    _reason = Tools.GetMessegesFromException(ex)
                End If
                Return False
            Finally
                RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            End Try
        End Function
        Private Sub CancelEventHandler(sender As Object, e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            ' Mirrors the listener's decision both ways: a wait that is not cancelled sets Cancel
            ' back to False.
            Cancel = e.Cancel
        End Sub
        Private Function DoWork() As Boolean
            Dim ecCls As New ExternCalls
            AddHandler ecCls.Progress, AddressOf ecCls_Progress
            ' Errors arrive as exceptions that Invoke catches, so reaching the next lines means
            ' success.
            ecCls.FinalDeleteMarkedDocuments()
            RemoveHandler ecCls.Progress, AddressOf ecCls_Progress
            Return True
        End Function


        Private Sub ecCls_Progress(sender As Object, e As ProgressEventArgs)
            RaiseEvent Progress(sender, e)
            ' Unlike the lock handler, this only ever raises Cancel and never clears it.
            If e.Cancel Then Cancel = True
        End Sub

        Private Sub LogInfo(message As String)
            ' With no logger the message still reaches the tracer, so tracing always happens.
            If Not _logger Is Nothing Then
                _logger.Info(message)
            End If
            _tracer.logInfo(message)
        End Sub

        Private Sub LogInfo(format As String, ParamArray parameters As Object())
            Dim message As String = String.Format(format, parameters)
            If Not _logger Is Nothing Then
                _logger.Info(message)
            End If
            _tracer.logInfo(message)
        End Sub

        Private Sub LogError(message As String)
            If Not _logger Is Nothing Then
                _logger.Error(message)
            End If
            _tracer.logErr(message)
        End Sub

        Private Sub LogError(ex As Exception)
            If Not _logger Is Nothing Then
                _logger.Error(ex)
            End If
            _tracer.logErr(ex)
        End Sub

    End Class
End Namespace
