' Two maintenance jobs for the SQL database. ConvertSqlDbToSqlDb copies a fixed list of tables, in
' array order, from a source to a target SQL data source. It forwards the source's progress and
' lock-wait events and stops after any table once Cancel is set; derived classes supply name,
' logger and tracer. UpdateSqlDB instead asks a conversion service to update the EAKTE module and
' observes the service's push notifications itself, polling once a second until OnCompleted or
' OnError flags completion or the job is cancelled. Both jobs keep their failure text in _reason,
' which WhyCannotExecute returns.
Imports System.Threading
Imports galvolin.common.contracts
Imports galvolin.common.out.Logging
Imports galvolin.common.ramain
Imports System.ComponentModel

Namespace Data.Maintainance.SQL

    ''' <summary>
    ''' Abstract base for a table-by-table copy; both Execute and Convert end in Invoke.
    ''' </summary>
    Friend MustInherit Class ConvertSqlDbToSqlDb
        Implements IConvert
        Implements IMaintainanceJob
        Implements IProgressEx

        Protected _reason As String

        Protected _source As DataSources.DMSDocumentSource_SQL

        Protected _Cancel As New SyncValue(Of Boolean)

        Protected _target As DataSources.DMSDocumentSource_SQL

        ''' <summary>
        ''' -1 marks row counts as not yet gathered; ProgressCount fills this and _TableRowsCount on
        ''' first read.
        ''' </summary>
        Protected _totalRows As Integer = -1

        Protected _TableRowsCount As IDictionary(Of String, Integer)

        Private _progress As Integer

        ''' <summary>
        ''' Pairs of table name and German display name, the latter used only in log messages;
        ''' Invoke copies the tables in this order.
        ''' </summary>
        Protected _tables As Tuple(Of String, String)() = New Tuple(Of String, String)() {
                New Tuple(Of String, String)("tblElo_Text", "Ordnerbezeichnungen"),
                New Tuple(Of String, String)("tblElo_TreeNodes", "Ordnerstruktur"),
                New Tuple(Of String, String)("tblElo_AktenArchiv", "Dokumente"),
                New Tuple(Of String, String)("tblElo_Verfuegt", "Verfügungen"),
                New Tuple(Of String, String)("tblElo__WebOfficeAkten", "WebAkten"),
                New Tuple(Of String, String)("tblElo__WebOffice", "WebAkten Benutzer"),
                New Tuple(Of String, String)("tblElo__WebAccess", "WebAkten Berechtigungen"),
                New Tuple(Of String, String)("tblElo__Knoten", "WebAkten Dokumente"),
                New Tuple(Of String, String)("tblElo__Attachments", "WebAkten Anlagen"),
                New Tuple(Of String, String)("VERSION", "Versionstabelle")
            }

        Public MustOverride ReadOnly Property Name As String Implements IMaintainanceJob.Name
        Public MustOverride ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
        Public MustOverride ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute

        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            Return Me.Invoke
        End Function

        ReadOnly Property WhyCannotExecute As String Implements IMaintainanceJob.WhyCannotExecute
            Get
                Return _reason
            End Get
        End Property

        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property

        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

        Public Event Progress As ProgressEventHandler Implements IProgressEx.Progress

        Public Sub New(ByVal source As DataSources.DMSDocumentSource_SQL, ByVal target As DataSources.DMSDocumentSource_SQL)
            _source = source
            _target = target
        End Sub

        ''' <summary>
        ''' Reads every table's row count from the source once and caches the total, so later reads
        ''' return the cached value even if rows change. For example, counts 10, 5 and 0 give 15.
        ''' Enumerable.Sum over Integer is checked, so a total above Integer.MaxValue throws
        ''' OverflowException.
        ''' </summary>
        Public ReadOnly Property ProgressCount As Integer Implements IProgressEx.ProgressCount
            Get
                If _totalRows < 0 Then
                    Dim sqlParameters As CommandBuilder.CommandParameter() = New CommandBuilder.CommandParameter() {}
                    _TableRowsCount = Enumerable.ToDictionary(Of Tuple(Of String, String), String, Integer)(Me._tables, Function(tbl As Tuple(Of String, String))
                                                                                                                            Return tbl.Item1
                                                                                                                        End Function, Function(tbl As Tuple(Of String, String))
                                                                                                                                          Return _source.GetRowCount(tbl.Item1, sqlParameters)
                                                                                                                                      End Function)
                    _totalRows = Enumerable.Sum(Of Integer)(Me._TableRowsCount.Values, Function(item As Integer)
                                                                                           Return item
                                                                                       End Function)
                End If
                Return _totalRows
            End Get
        End Property

        ''' <summary>
        ''' Runs the copy only when the target state is non-negative and the current state is at
        ''' most zero. Example: Convert(3, 0) copies and returns 3 on success or -1 on failure;
        ''' Convert(3, 2) returns 2 without copying.
        ''' </summary>
        Public Function Convert(ByVal iKonvertierungsstandSoll As Integer, ByVal iKonvertierungsstandIst As Integer) As Integer Implements IConvert.Convert
            If iKonvertierungsstandSoll >= 0 AndAlso iKonvertierungsstandIst <= 0 Then
                If Me.Invoke Then
                    Return iKonvertierungsstandSoll
                End If
                Return -1
            End If
            Return iKonvertierungsstandIst
        End Function

        ''' <summary>
        ''' Each progress event from the source counts one step; since Invoke sets _progress to -1,
        ''' the first event reports 0. Reading ProgressCount here may query every table's row count
        ''' on the first event. Cancel is assigned from e.Cancel rather than combined with it, so a
        ''' subscriber leaving e.Cancel False clears an earlier cancel request.
        ''' </summary>
        Private Sub _progressEventHandler(ByVal Sender As Object, ByVal e As ProgressEventArgs)
            _progress += 1
            e.ProgressCurrent = Me._progress
            e.ProgressMax = Me.ProgressCount
            e.ProgressMin = 0
            RaiseEvent Progress(Me, e)
            Me.Cancel = e.Cancel
        End Sub


        ''' <summary>
        ''' Forwards the source lock's wait notification to this job's subscribers and takes their
        ''' answer as the job's Cancel.
        ''' </summary>
        Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Me.Cancel = e.Cancel
        End Sub

        Protected MustOverride ReadOnly Property Logger As ILogger

        Protected MustOverride ReadOnly Property Tracer As clsTraceNet

        ''' <summary>
        ''' Handlers are attached for the duration of the copy and removed in Finally, so repeated
        ''' runs do not stack subscriptions.
        ''' </summary>
        Protected Overridable Function Invoke() As Boolean
            AddHandler _source.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            AddHandler _source.Progress, AddressOf _progressEventHandler
            _progress = -1
            Dim errorTable As Tuple(Of String, String) = Nothing
            Dim sqlParameters As CommandBuilder.CommandParameter() = New CommandBuilder.CommandParameter() {}
            Try
                Logger?.LogInfo("***** Tabellendaten werden kopiert")
                ' errorTable tracks the table in progress so the Catch can name it.
                For Each tbl In _tables
                    errorTable = tbl
                    Logger?.LogInfo("Kopiere Daten der Tabelle {0} ({1})", tbl.Item1, tbl.Item2)

                    Dim iRows As Integer = _source.CopyDataTableTo(_target, tbl.Item1, sqlParameters)
                    ' Cancel is only checked after CopyDataTableTo returns, so a request during a
                    ' table takes effect when that table's copy ends; iRows is what was copied by
                    ' then.
                    If Cancel Then
                        Logger?.LogInfo("Kopiervorgang der Tabelle {0} ({1}) wurde durch den Benutzer abgebrochen. Es wurden {2}/{3} Datensätze kopiert", tbl.Item1, tbl.Item2, iRows, Me._TableRowsCount(tbl.Item1))
                        _reason = "Abbruch durch Benutzer"
                        Return False
                    End If
                    ' The ?( indexing yields Nothing when _TableRowsCount was never filled, which
                    ' happens if no progress event read ProgressCount.
                    Logger?.LogInfo("Daten der Tabelle {0} ({1}) wurden erfolgreichn kopiert ({2}/{3} Datensätze)", tbl.Item1, tbl.Item2, iRows, Me._TableRowsCount?(tbl.Item1))
                Next
                Logger?.LogInfo("***** Tabellendaten wurden erfolgreich kopiert")
                Return True
            Catch ex As Exception
                Logger?.LogError(ex, $"Beim Kopieren der Daten der Tabelle {errorTable.Item1} ({errorTable.Item2}) ist ein Fehler aufgetreten")
                _reason = ex.Message
                Return False
            Finally
                RemoveHandler _source.SystemLock.WaitingForLock, AddressOf CancelEventHandler
                RemoveHandler _source.Progress, AddressOf _progressEventHandler
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Job that delegates the database update to the conversion service and waits for its
    ''' completion notice.
    ''' </summary>
    <JobName(UpdateSqlDB._NAME)>
    Friend Class UpdateSqlDB
        Implements IMaintainanceJob
        Implements IObserver(Of Selvolio.Conversion.Interface.Events.ConversionProgress)

        Private _reason As String
        Private _dataSource As DataSources.DMSDocumentDataSourceBase
        Private _logger As LoggerEx
        Private _tracer As clsTraceNet
        Private _Cancel As New SyncValue(Of Boolean)
        ''' <summary>
        ''' File name only; Execute places it under Tools.LogfilePath.
        ''' </summary>
        Private _Logfile As String
        ''' <summary>
        ''' Set by OnCompleted or OnError and polled by DoWork; reset at the start of each DoWork.
        ''' </summary>
        Private _completed As Boolean
        Public Const _NAME As String = "UpdateSqlDB"

        Public Sub New(ds As DataSources.DMSDocumentDataSourceBase)
            _dataSource = ds
            _Logfile = "EAUpdateSqlDB.log"
        End Sub

        ''' <summary>
        ''' Checks the connection and, as a side effect, sets or clears _reason, so WhyCannotExecute
        ''' reports the outcome of the last check or run.
        ''' </summary>
        ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Dim result As Boolean
                result = DataSource.CanConnect
                _reason = If(result, Nothing, "Verbindung zur Datenbank nicht möglich")
                Return result
            End Get
        End Property

        ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return "Aktualisierung der SQL Server Datenbank der E-Akte"
            End Get
        End Property

        ''' <summary>
        ''' Creates the tracer and file logger for this run; if the logger cannot be created, the
        ''' error is traced and messages go to the tracer only. Exceptions from DoWork become a
        ''' False result with their message in _reason.
        ''' </summary>
        Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
            _tracer = New clsTraceNet(_NAME)
            Dim sLogFilePath As String = StringExtensions.CombinePath(Tools.LogfilePath, _Logfile)
            Try
                _logger = New LoggerEx(sLogFilePath)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
            Try
                LogInfo("Start update")
                Try
                    Return DoWork()

                Catch ex As Exception
                    LogError(ex)
                    _reason = ex.Message
                    Return False
                End Try

            Finally
                RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
                LogInfo("End update")
            End Try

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

        Public Event WaitingForLock As System.ComponentModel.CancelEventHandler

        Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
            Return Nothing
        End Function

        Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

        End Sub

        Public Property Cancel As Boolean Implements IMaintainanceJob.Cancel
            Get
                Return _Cancel.Value
            End Get
            Set(value As Boolean)
                _Cancel.Value = value
            End Set
        End Property

        Public ReadOnly Property DataSource As DataSources.DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

        Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Me.Cancel = e.Cancel
        End Sub

        ''' <summary>
        ''' Builds the service clients from the general user context and prepares the EAKTE update
        ''' to learn its progress event name. It then registers this object as observer and only
        ''' afterwards starts the update, so the notification channel exists before the update
        ''' begins.
        ''' </summary>
        Private Function DoWork() As Boolean
            _completed = False
            _reason = Nothing

            Dim userSettings As Selvolio.Communication.Base.UserSettings.IUserSettings = New Selvolio.Context.Implementation.StandardDataAccessor().GetGeneralContext(New Selvolio.Context.DI.Framework.NETFrameworkInjection)
            Dim pushServiceClient As New Selvolio.Push.Service.Client.PushServiceClient(userSettings)
            Dim ConversionService As New Selvolio.Conversion.Service.Client.SqlModuleConversionClient(userSettings)
            Dim ConversionStartInfo = ConversionService.PrepareUpdateModule("EAKTE")
            Using pushNotificationChannel =
                pushServiceClient.RegisterReceiveNotification(Of Selvolio.Conversion.Interface.Events.ConversionProgress)(
                    Selvolio.Context.Interface.Service.PushServiceHubDefinition.SqlBatchConversion,
                    ConversionStartInfo.ProgressReportInfo.EventName, Me)
                ConversionService.StartUpdateModule("EAKTE")
                ' Polls once per second; the loop ends on completion, on error, or on Cancel, for
                ' example when a lock-wait subscriber sets e.Cancel.
                While Not _completed AndAlso Not Cancel
                    Thread.Sleep(1000)
                End While

                ' True only when completion arrived with no error message; a cancelled wait
                ' returns False, and leaving the Using disposes the notification channel.
                Return _completed AndAlso String.IsNullOrEmpty(_reason)
            End Using
        End Function

        ''' <summary>
        ''' Progress notifications are received but ignored.
        ''' </summary>
        Private Sub IObserver_OnNext(value As Selvolio.Conversion.Interface.Events.ConversionProgress) Implements IObserver(Of Selvolio.Conversion.Interface.Events.ConversionProgress).OnNext
        End Sub

        ''' <summary>
        ''' Records the error as _reason and flags completion, so DoWork stops waiting and returns
        ''' False.
        ''' </summary>
        Private Sub IObserver_OnError([error] As Exception) Implements IObserver(Of Selvolio.Conversion.Interface.Events.ConversionProgress).OnError
            LogError([error])
            _reason = [error].Message

            _completed = True
        End Sub

        ''' <summary>
        ''' Flags completion without touching _reason, so DoWork returns True if no error was
        ''' recorded.
        ''' </summary>
        Private Sub IObserver_OnCompleted() Implements IObserver(Of Selvolio.Conversion.Interface.Events.ConversionProgress).OnCompleted
            LogInfo("Update executed with no errors")
            _completed = True
        End Sub

        ''' <summary>
        ''' Writes to the file logger when it exists and always to the tracer; _tracer is only
        ''' created in Execute, and every caller runs within it.
        ''' </summary>
        Private Sub LogInfo(message As String)
            If _logger IsNot Nothing Then
                _logger.LogInfo(message)
            End If

            _tracer.logInfo(message)
        End Sub

        ''' <summary>
        ''' Formats with String.Format before writing, so placeholders in format must match the
        ''' supplied parameters.
        ''' </summary>
        Private Sub LogInfo(format As String, ParamArray parameters() As Object)
            Dim message As String = String.Format(format, parameters)
            If _logger IsNot Nothing Then
                _logger.LogInfo(message)
            End If

            _tracer.logInfo(message)
        End Sub

        Private Sub LogError(message As String)
            If _logger IsNot Nothing Then
                _logger.LogError(message)
            End If

            _tracer.logErr(message)
        End Sub

        Private Sub LogError(ex As Exception)
            If _logger IsNot Nothing Then
                _logger.LogError(ex)
            End If

            _tracer.logErr(ex)
        End Sub

    End Class
End Namespace
