' Defines two maintenance jobs: a placeholder that refuses to run and reports a stored reason, and
' a job that re-saves every document of every Akte that has documents. For the real job, Execute
' calls Invoke, which hooks the data source's SystemLock.WaitingForLock event and then runs
' DoWork. DoWork opens one write connection, raises Progress once per Akte and once per document,
' and saves documents in transactions of 20. Cancel is checked before each Akte and each document.
' An exception is logged and makes Execute return False.
Imports System.ComponentModel
Imports Selvolio.Data.Settings
Imports galvolin.bu.dms.Data.DataSources
Imports log4net
Imports galvolin.bu.dms.Interfaces

Namespace Data.Maintainance.General

    ''' <summary>
    ''' Placeholder job: CanExecute and Execute both return False, nothing is run, DisplayName is
    ''' Nothing, and only Name and WhyCannotExecute carry the constructor values.
    ''' </summary>
    Friend Class NonExecutableDummyJob
        Implements IMaintainanceJob

        Private _Name, _WhyCannotExecute As String

        Public Sub New(jobName As String, whyCannotExecute As String)
            _WhyCannotExecute = whyCannotExecute
            _Name = jobName
        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel

        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return Nothing
            End Get
        End Property

        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return False
        End Function

        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _Name
            End Get
        End Property

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _WhyCannotExecute
            End Get
        End Property
    End Class


    ''' <summary>
    ''' The attribute value equals _NAME, so the attribute and the Name property report the same job
    ''' name.
    ''' </summary>
    <JobName("ResaveDocuments")>
    Friend Class ResaveDocuments
        Implements IMaintainanceJob
        Implements IProgress

        Private _reason As String
        Private _dataSource As DMSDocumentDataSourceBase
        Private _logger As ILog
        ''' <summary>
        ''' Created anew at the start of each Invoke; the Log helpers below call it without a null
        ''' check.
        ''' </summary>
        Private _tracer As clsTraceNet

        Friend Const _NAME = "ResaveDocuments"


        ''' <summary>
        ''' Re-raised from CancelEventHandler with the lock's own arguments, so a listener that sets
        ''' e.Cancel also cancels this job.
        ''' </summary>
        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

        Public Event Progress As ProgressEventHandler Implements IProgress.Progress


        Public Sub New(ds As DMSDocumentDataSourceBase)
            _dataSource = ds
        End Sub

        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Dokumentdatensätze prüfen"
            End Get
        End Property

        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return Invoke()
        End Function

        Public ReadOnly Property Name As String Implements IMaintainanceJob.Name
            Get
                Return _NAME
            End Get
        End Property

        Public ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        ''' <summary>
        ''' Backs Cancel, which is read and written only through Value; DoWork and
        ''' CancelEventHandler both assign it.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)
        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property


        Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

        Private Function Invoke() As Boolean
            _tracer = New clsTraceNet(_NAME)

            ' The handler is added before DoWork and removed in Finally, so repeated Execute calls
            ' do not stack handlers, even when DoWork throws.
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            Try
                Return DoWork()
            Catch ex As Exception
                LogError(ex)
                Return False
            Finally
                RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            End Try
        End Function


        ''' <summary>
        ''' Forwards the lock wait to this job's listeners, then copies their decision into Cancel,
        ''' overwriting any earlier value.
        ''' </summary>
        Private Sub CancelEventHandler(sender As Object, e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Cancel = e.Cancel
        End Sub


        Private Function DoWork() As Boolean
            Dim e As New ProgressEventArgs
            Dim allRows = _dataSource.GetAktenWithDocuments
            ' With no Akten the job succeeds at once and raises no Progress event.
            If allRows.IsNullOrEmpty Then Return True


            ' The maximum is the index of the last Akte: for 5 Akten it is 4. The same args object
            ' is reused for every event, so a Cancel set by a listener stays set.
            e.ProgressMax = allRows.Count - 1
            ' One write connection is held for the whole run, across all Akten and transactions.
            Using New WriteConnection(DataSource)
                For Each row In allRows
                    ' Cleared so the per-Akte event does not still carry the last document of the
                    ' previous Akte.
                    e.DMSDocumentFields = Nothing
                    e.InfoText = $"Prüfe Dokumente der Akte {row.Akte}"
                    RaiseEvent Progress(Me, e)
                    ' A cancel returns True, not False, so a cancelled run reports success to
                    ' Execute.
                    Cancel = e.Cancel
                    If e.Cancel Or Cancel Then Return True
                    Using l As New DMSDocumentList(DataSource)
                        If l.QueryDocuments(row) > 0 Then
                            ' Documents are split into groups of 20: 45 documents give
                            ' transactions of 20, 20 and 5.
                            Dim chunked = l.Chunked(20)
                            For Each chunk In chunked
                                ' Each chunk commits on its own; a failure rolls back only the
                                ' current chunk, earlier chunks stay saved, and the rethrow
                                ' reaches Invoke, which logs and returns False.
                                DataSource.BeginTransaction()
                                Try
                                    For Each doc In chunk
                                        ' Sets the current document on the shared args so the
                                        ' per-document event reports which one is about to be
                                        ' saved.
                                        e.DMSDocumentFields = doc
                                        RaiseEvent Progress(Me, e)
                                        Cancel = e.Cancel
                                        If e.Cancel Or Cancel Then Return True
                                        ' Each document gets its own DMSDocument, disposed right
                                        ' after its save.
                                        Using dms As New DMSDocument(DataSource, doc)
                                            dms.Save(False, False, True)
                                        End Using
                                    Next
                                    DataSource.Commit()
                                Catch ex As Exception
                                    DataSource.Rollback()
                                    Throw
                                End Try
                            Next
                        End If
                    End Using
                Next
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Each helper writes to the logger when one is set and always to the tracer, so they work
        ''' only after Invoke has created the tracer.
        ''' </summary>
        Private Sub LogInfo(message As String)
            If _logger IsNot Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub


        Private Sub LogInfo(format As String, ParamArray parameters() As Object)
            Dim message = String.Format(format, parameters)
            If _logger IsNot Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub

        Private Sub LogError(message As String)
            If _logger IsNot Nothing Then _logger.Error(message)
            _tracer.logErr(message)
        End Sub


        ''' <summary>
        ''' The overload Invoke uses to record any exception that escapes DoWork.
        ''' </summary>
        Private Sub LogError(ex As Exception)
            If _logger IsNot Nothing Then _logger.Error(ex)
            _tracer.logErr(ex)
        End Sub

    End Class

End Namespace
