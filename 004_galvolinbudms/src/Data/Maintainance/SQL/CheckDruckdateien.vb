' Runs a maintenance job that normalises the print-file columns of tblelo_AktenArchiv for the
' sources that belong to the printable-files mode. Execute goes through Invoke, which takes the
' data source's multi-instance lock for up to 60000 ms and then calls DoWork. DoWork streams the
' matching rows, works out the expected values for each row and collects the rows that differ.
' UpdateValues writes those rows back in batches, each batch in its own transaction on a cloned
' data source. A shared cancel flag stops the scan between rows; it is set by progress listeners
' or through the lock's waiting event.
Imports System.Data.Common
Imports System.ComponentModel
Imports System.Text

Imports log4net

Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.common.ramain

Imports Selvolio.Central.Dialogs

Namespace Data.Maintainance.SQL
    ''' <summary>
    ''' Registers the job under _NAME, the same value that Name returns.
    ''' </summary>
    <JobNameAttribute(CheckDruckdateien._NAME)>
    Friend Class CheckDruckdateien
        Implements IMaintainanceJob, IProgress
        ''' <summary>
        ''' Text returned by WhyCannotExecute. It is set when the lock cannot be taken, or from the
        ''' exception messages of a failed run if it is still empty then.
        ''' </summary>
        Private _reason As String

        Private _dataSource As DMSDocumentSource_SQL
        Private _logger As ILog
        Private _tracer As clsTraceNet

        ''' <summary>
        ''' Cancel flag shared by the Cancel property, the lock-wait handler and the row loop in
        ''' DoWork.
        ''' </summary>
        Private _Cancel As New SyncValue(Of Boolean)


        Friend Const _NAME As String = "CheckDruckdateien"

        Public Sub New(ds As DMSDocumentSource_SQL)
            _dataSource = ds
        End Sub

        ''' <summary>
        ''' Always True, so a reason for failure only shows up in WhyCannotExecute after Execute has
        ''' run.
        ''' </summary>
        Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
            Get
                Return Main.RM.GetString("dms_main_caption_checkdruckdateien", 350)
            End Get
        End Property

        ''' <summary>
        ''' Returns True when the scan finishes or is cancelled. Returns False when the lock is not
        ''' obtained or an exception escapes DoWork.
        ''' </summary>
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
        ''' The job keeps no settings: GetProperty always returns Nothing and SetProperty ignores
        ''' its input.
        ''' </summary>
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

        Public ReadOnly Property DataSource As DMSDocumentDataSourceBase
            Get
                Return _dataSource
            End Get
        End Property

        ''' <summary>
        ''' Order matters: tracer first, then the lock-wait handler, then the lock, then the work.
        ''' </summary>
        Private Function Invoke() As Boolean

            ' The tracer is created here, before any call to LogError, because the log helpers
            ' always write through it.
            _tracer = New clsTraceNet(_NAME)
            ' Attached before requesting the lock, so notifications sent while waiting reach this
            ' job's subscribers and the Cancel flag.
            AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

            If Me.DataSource.SystemLock.SetMultiInstanceLock(60000) Then
                Try
                    Return DoWork()
                Catch ex As Exception
                    LogError(ex)
                    ' A reason set earlier in the run is kept instead of being overwritten by the
                    ' exception text.
                    If String.IsNullOrEmpty(_reason) Then
                        _reason = Tools.GetMessegesFromException(ex)
                    End If
                    Return False
                Finally
                    ' Runs on both return and exception, so the lock is released and the handler
                    ' detached after every DoWork attempt.
                    Me.DataSource.SystemLock.ReleaseMultiInstanceLock()
                    RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
                End Try
            Else
                ' The lock was not obtained within 60000 ms, so DoWork never runs and Execute
                ' reports False.
                _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"
            End If

            Return False
        End Function

        Public Event WaitingForLock As CancelEventHandler
        ''' <summary>
        ''' Passes the lock-waiting notification on to this job's own WaitingForLock subscribers,
        ''' then copies their decision into Cancel. A listener that cancels therefore also stops the
        ''' row loop in DoWork.
        ''' </summary>
        Private Sub CancelEventHandler(sender As Object, e As CancelEventArgs)
            RaiseEvent WaitingForLock(sender, e)
            Me.Cancel = e.Cancel
        End Sub

        Private Function DoWork() As Boolean

            ' Maps the printable-files source list to the data source's own source values and
            ' sorts them.
            Dim dmsModeItems = _
                (From item In _dataSource.MapQuelleToDataSourceQuelle(
                                DMSDocumentFields.GetDMSModeQuelleList(DMSModes.DMS_PRINTABLE_FILES))
                 Order By item
                Select item).ToArray()

            ' Builds the IN list from the numeric enum values; for example, mapped values 3 and 7
            ' give "3,7" and so "QUELLE IN(3,7)".
            Dim quellen As String = String.Join(",", dmsModeItems.Select(Function(item As DMSDocumentFields.EnumQuelle) CInt(item).ToString))

            'Werte checken
            Dim SQLCommand As String = String.Format(
                "SELECT * FROM tblelo_AktenArchiv WHERE QUELLE IN({0});",
                quellen)
            ' The count query selects only Nr, and its count sets ProgressMax for the progress
            ' events.
            Dim SQLCommand_V As String = String.Format(
                "SELECT Nr FROM tblelo_AktenArchiv WHERE QUELLE IN({0});",
                quellen)

            Dim progressArgs As New ProgressEventArgs

            Using cc As IConnectionCreator = _dataSource.CreatConnectionCreator()
                ' With a count of zero the full query is never run, and DoWork returns True with
                ' nothing changed.
                Dim lCount% = DMSDocumentSource_SQL.GetCount(cc, SQLCommand_V)

                If lCount > 0 Then
                    progressArgs.ProgressMax = lCount

                    Using dbCommand As DbCommand = cc.CreateCommand()
                        dbCommand.CommandType = CommandType.Text
                        dbCommand.CommandTimeout = Main.Settings.iCommandTimeout
                        dbCommand.CommandText = SQLCommand

                        Dim items = New LinkedList(Of Object())()
                        Using dbDataReader As DbDataReader = dbCommand.ExecuteReader()
                            While (dbDataReader.Read())
                                ' Progress is raised before each row is handled. On cancel the
                                ' method returns True at once, so rows already collected into the
                                ' current batch are not written; batches flushed earlier stay
                                ' committed.
                                RaiseEvent Progress(Me, progressArgs)
                                If (progressArgs.Cancel Or Me.Cancel) Then
                                    Me.Cancel = True
                                    Return True
                                End If

                                Dim notiz As String = Nothing
                                ' DruckDatei is built from the stored Dateiname and supplies the
                                ' expected Jahrgang and Nummer.
                                Dim druckDatei As New DruckDatei(CStr(dbDataReader("Dateiname")))
                                ' The expected note is the two-digit Jahrgang, keeping a leading
                                ' "a" if the stored note has one. For example, Jahrgang 5 with
                                ' stored note "a12" gives "a05", and with stored note "12" gives
                                ' "05".
                                If Extensions.GetValue(dbDataReader, "NotizBenutzer", "").StartsWith("a") Then
                                    notiz = "a" & druckDatei.Jahrgang.ToString("00")
                                Else
                                    notiz = druckDatei.Jahrgang.ToString("00")
                                End If

                                Dim dateiName_1 As String = CStr(dbDataReader("Dateiname")).RANoNothing.ToLower()
                                Dim dateiDruck_1 As String = CStr(dbDataReader("DateiDruck")).RANoNothing.ToLower()
                                Dim OrgDateiName_1 As String = CStr(dbDataReader("OrgDatei")).RANoNothing.ToLower()

                                ' A row is queued when any of the three file names is not already
                                ' lowercase, or when DDNr or NotizBenutzer differs from the
                                ' derived value. Both comparisons are case-sensitive.
                                If Not String.Equals(dateiName_1, CStr(dbDataReader("Dateiname"))) _
                                OrElse Not String.Equals(dateiDruck_1, CStr(dbDataReader("DateiDruck"))) _
                                OrElse Not String.Equals(OrgDateiName_1, CStr(dbDataReader("OrgDatei"))) _
                                OrElse Not Equals(Extensions.GetValue(dbDataReader, "DDNr", 0), druckDatei.Nummer) _
                                OrElse Not Equals(Extensions.GetValue(dbDataReader, "NotizBenutzer", ""), notiz) Then

                                    ' Array layout read by UpdateValues: index 0 is Nr (the key),
                                    ' 1 to 3 are the lowercased Dateiname, DateiDruck and
                                    ' OrgDatei, 4 is the DDNr, 5 is the note.
                                    items.AddLast(New Object() {CInt(dbDataReader("Nr")), CStr(dbDataReader("Dateiname")).RANoNothing.ToLower(),
                                                                CStr(dbDataReader("DateiDruck")).RANoNothing.ToLower(),
                                                               CStr(dbDataReader("OrgDatei")).RANoNothing.ToLower(), druckDatei.Nummer, notiz})

                                    ' Flushes once 101 rows are pending, so each full batch holds
                                    ' 101 updates.
                                    If items.Count > 100 Then
                                        UpdateValues(items)
                                        items.Clear()
                                    End If
                                End If

                                progressArgs.ProgressCurrent += 1
                            End While
                            ' Writes the last partial batch after the reader runs out of rows.
                            If items.Any() Then
                                UpdateValues(items)
                                items.Clear()
                            End If

                            ' Final progress report, with ProgressCurrent equal to the number of
                            ' rows read.
                            RaiseEvent Progress(Me, progressArgs)
                            If progressArgs.Cancel Or Me.Cancel Then
                                Me.Cancel = True
                            End If

                            ' True is returned even after a cancel; callers learn of the cancel
                            ' through the Cancel property.
                            Return True
                        End Using
                    End Using
                End If

                Return True
            End Using

        End Function

        Private Sub UpdateValues(items As IEnumerable(Of Object()))
            ' Works through a clone of the data source rather than the one whose reader is still
            ' open in DoWork. All rows of one batch are updated in a single transaction, keyed by
            ' Nr.
            Using clonedSource As DMSDocumentSource_SQL = CType(DataSource.Clone(), DMSDocumentSource_SQL)
                Using cc As IConnectionCreator = clonedSource.CreatConnectionCreator()
                    clonedSource.BeginTransaction()
                    Try
                        For Each item As Object() In items
                            Using command = clonedSource.CreateUpdateCommand("tblElo_AktenArchiv",
                                                                           {
                                                                           New CommandBuilder.CommandParameter("Dateiname", CType(item(1), String)),
                                                                           New CommandBuilder.CommandParameter("DateiDruck", CType(item(2), String)),
                                                                           New CommandBuilder.CommandParameter("OrgDatei", CType(item(3), String)),
                                                                           New CommandBuilder.CommandParameter("DDNr", CType(item(4), Integer)),
                                                                           New CommandBuilder.CommandParameter("NotizBenutzer", CType(item(5), String))
                                                                           },
                                                                           {
                                                                           New CommandBuilder.CommandParameter("Nr", CType(item(0), Integer))
                                                                           })
                                command.ExecuteNonQuery()
                            End Using
                        Next

                        clonedSource.Commit()
                    Catch ex As Exception
                        ' A failed row rolls back only this batch and rethrows, so Invoke logs the
                        ' error and returns False.
                        clonedSource.Rollback()
                        Throw
                    End Try
                End Using
            End Using
        End Sub


        ''' <summary>
        ''' The log helpers write to _logger only when it is set, but always to _tracer, so they
        ''' depend on Invoke having created the tracer first.
        ''' </summary>
        Private Sub LogInfo(message As String)
            If Not _logger Is Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub
        Private Sub LogInfo(format As String, ParamArray parameters As Object())
            Dim message = String.Format(format, parameters)
            If Not _logger Is Nothing Then _logger.Info(message)
            _tracer.logInfo(message)
        End Sub
        Private Sub LogError(message As String)
            If Not _logger Is Nothing Then _logger.Error(message)
            _tracer.logErr(message)
        End Sub
        Private Sub LogError(ex As Exception)
            If Not _logger Is Nothing Then _logger.Error(ex)
            _tracer.logErr(ex)
        End Sub

#Region "IProgress"
        ''' <summary>
        ''' Raised by DoWork for every row and once at the end; a handler can set Cancel on the
        ''' arguments to stop the scan.
        ''' </summary>
        Public Event Progress As ProgressEventHandler Implements IProgress.Progress
#End Region
    End Class
End Namespace
