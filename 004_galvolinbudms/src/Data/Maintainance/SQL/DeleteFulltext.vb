' Maintenance job that empties the full-text word and index tables of an SQL document source.
' CanExecute checks that full-text search is switched on and that the source has a full-text
' engine; otherwise it records the reason in _reason. Execute goes through Invoke, which takes the
' multi-instance system lock, runs DoWork inside one database transaction and releases the lock
' afterwards. Failures are logged and turned into a reason text that WhyCannotExecute returns.
' IsAvailable repeats the readiness check without an instance.
Imports System.ComponentModel
Imports System.Data.Common
Imports galvolin.bu.dms.Data.DataSources
Imports talrevik.central.[global].definitions
Imports talrevik.central.routines
Imports talrevik.central.user.[interface].components
Imports Selvolio.Data.Common

Namespace Data.Maintainance.SQL

    <JobName("DeleteFulltext")>
    Friend Class DeleteFulltext
        Implements IMaintainanceJob


        ''' <summary>
        ''' Holds the last refusal or failure text. CanExecute and Invoke set it and
        ''' WhyCannotExecute returns it, so it is only current after one of them has run.
        ''' </summary>
        Private _reason As String
        Private _dataSource As DMSDocumentSource_SQL
        ''' <summary>
        ''' Checked for Nothing before each use; the tracer receives every message either way.
        ''' </summary>
        Private _logger As log4net.ILog

        Friend Const _NAME As String = "DeleteFulltext"

        ''' <summary>
        ''' Backing store for Cancel; CancelEventHandler writes it while the job waits for the
        ''' system lock.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)
        Private _tracer As clsTraceNet
        ''' <summary>
        ''' Re-raises the system lock's wait notifications, so a subscriber can answer them by
        ''' setting Cancel on the event arguments.
        ''' </summary>
        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

        ''' <summary>
        ''' Requires the SQL data source type. InitJobs relies on this signature when it constructs
        ''' jobs by reflection.
        ''' </summary>
        Public Sub New(ByVal ds As DMSDocumentSource_SQL)
            _dataSource = ds
        End Sub
        ''' <summary>
        ''' Reading this property also rewrites _reason: it is emptied when the job can run and set
        ''' to a German explanation when it cannot.
        ''' </summary>
        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Dim Ergebnis As Boolean = False

                'prüfen ob die neue Volltestsuche zugeschaltet ist
                If DMSSettings.VolltextSucheAktiviert Then
                    If _dataSource.FullTextEngine Is Nothing Then '/TFS/Ticket/1075/
                        'sieht so aus als wird die alte FTE noch genutzt
                        _reason = "Alte Volltextsuche ist in Benutzung"
                    Else
                        _reason = ""
                        Ergebnis = True
                    End If
                Else
                    _reason = "Parameter der Volltextsuche ist nicht aktiviert"
                End If

                Return Ergebnis
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Volltextdaten löschen"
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

        ''' <summary>
        ''' There are no settable properties: every name returns Nothing, and SetProperty ignores
        ''' its input.
        ''' </summary>
        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
            Get
                Return _Cancel.Value
            End Get
        End Property

        Public ReadOnly Property DataSource() As DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

#Region "Fulltext löschen"
        ''' <summary>
        ''' Returns True only when DoWork completes. If the lock cannot be taken or any exception
        ''' occurs, it returns False with _reason set.
        ''' </summary>
        Private Function Invoke() As Boolean

            _tracer = New clsTraceNet(_NAME)

            ' Subscribed before the lock is requested, so wait notifications raised while the
            ' request is pending reach CancelEventHandler.
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

            ' Passes 60000 to the lock request. A False result leads to the locked-database reason
            ' below.
            Dim SystemLockWasSet As Boolean = DataSource.SystemLock.SetMultiInstanceLock(60000)

            If SystemLockWasSet Then

                Try
                    'Es wird versucht die Volltextdaten zu löschen
                    Return DoWork()

                Catch EX As Exception
                    LogError(EX)

                    ' A reason recorded earlier takes precedence over the exception text.
                    If String.IsNullOrEmpty(_reason) Then
                        _reason = GetMessegesFromException(EX)

                    End If

                    Return False

                Finally

                    ' Runs after both success and failure, so the lock is held only while DoWork
                    ' runs and the handler is detached afterwards.
                    DataSource.SystemLock.ReleaseMultiInstanceLock()
                    RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

                End Try

            Else

                _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"

            End If

            Return False

        End Function

        ''' <summary>
        ''' Forwards the wait notification to this job's subscribers, then copies their decision
        ''' into Cancel.
        ''' </summary>
        Private Sub CancelEventHandler(sender As Object, e As System.ComponentModel.CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)

            ' Richtig wir hier den Status als Cancel entgegen genommen
            Me.Cancel = e.Cancel

        End Sub

        ''' <summary>
        ''' Clears both full-text tables in one transaction. Both deletes are committed together, or
        ''' on any error both are rolled back and the exception is passed on to Invoke.
        ''' </summary>
        Private Function DoWork() As Boolean

            Using conWrite As New WriteConnection(DataSource)
                Using cmd As DbCommand = _dataSource.Connection.CreateCommand

                    cmd.CommandType = CommandType.Text
                    ' The command timeout comes from the global settings rather than the provider
                    ' default.
                    cmd.CommandTimeout = Main.Settings.iCommandTimeout

                    DataSource.BeginTransaction()

                    Try

                        ' Read after BeginTransaction, so the command joins the transaction that
                        ' call opened.
                        cmd.Transaction = _dataSource.m_Transaction

                        cmd.CommandText = "DELETE FROM tblElo_VT_Wort;"
                        cmd.ExecuteNonQuery()

                        cmd.CommandText = "DELETE FROM tblElo_VT_IDX;"
                        cmd.ExecuteNonQuery()

                        DataSource.Commit()

                    Catch ex As Exception
                        'rollback
                        DataSource.Rollback()
                        ' Rethrown so that Invoke logs it and turns it into a False result with a
                        ' reason.
                        Throw
                    End Try

                End Using
            End Using

            Return True

        End Function
#End Region

#Region "logging"
        ''' <summary>
        ''' These logging helpers need _tracer, which Invoke creates first; calling them before
        ''' Invoke finds no tracer.
        ''' </summary>
        Private Sub LogInfo(ByVal message As String)
            If _logger IsNot Nothing Then
                _logger.Info(message)
            End If
            _tracer.logInfo(message)
        End Sub

        ''' <summary>
        ''' Follows String.Format rules, so a placeholder without a matching argument throws
        ''' FormatException.
        ''' </summary>
        Private Sub LogInfo(ByVal format As String, ByVal ParamArray parameters() As Object)
            Dim f As String = String.Format(format, parameters)
            If _logger IsNot Nothing Then
                _logger.Info(f)
            End If
            _tracer.logInfo(f)
        End Sub

        Private Sub LogError(ByVal message As String)
            If _logger IsNot Nothing Then
                _logger.Error(message)
            End If
            _tracer.logErr(message)
        End Sub

        Private Sub LogError(ByVal ex As Exception)
            If _logger IsNot Nothing Then
                _logger.Error(ex)
            End If
            _tracer.logErr(ex)
        End Sub

#End Region

        ''' <summary>
        ''' Same test as CanExecute, but shared and without touching _reason, so availability can be
        ''' checked before any job instance exists.
        ''' </summary>
        Public Shared Function IsAvailable(ds As DMSDocumentDataSourceBase) As Boolean
            Dim Ergebnis As Boolean = False

            'prüfen ob die neue Volltestsuche zugeschaltet ist
            If DMSSettings.VolltextSucheAktiviert Then
                If ds.FullTextEngine IsNot Nothing Then '/TFS/Ticket/1075/
                    Ergebnis = True
                End If
            End If

            Return Ergebnis
        End Function


    End Class

End Namespace
