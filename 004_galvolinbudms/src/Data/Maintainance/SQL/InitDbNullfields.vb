' Maintenance job that passes a fixed set of archive table columns, each with a default value, to
' the data source's InitField one at a time. getFieldListToInit copies the static table of table,
' column and SQL default literal, then adds four date columns. DoWork works through that list
' while raising Progress events. Execute runs this through Invoke under the multi-instance system
' lock, turning failures into a False result and a reason text. A listener can stop the run
' through the Progress or WaitingForLock arguments.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data.DataSources
Imports talrevik.central.[global].definitions
Imports talrevik.central.routines
Imports talrevik.central.user.[interface].components

Namespace Data.Maintainance.SQL
<JobName("InitDBNullFields")>
Friend Class InitDBNullFields
    Implements IMaintainanceJob
    Implements IProgress

#Region "Definitions"
    Friend Const _NAME As String = "InitDBNullFields"
    ''' <summary>
    ''' Each row is {table, column, default}. The default is an SQL literal, so text defaults carry
    ''' their own quotes ('' is an empty string) while numbers stay bare. There are 28 rows: 23 for
    ''' tblelo_Aktenarchiv and 5 for tblElo_Verfuegt.
    ''' </summary>
    Private Shared _tableFieldDefaultValueArray()() As String = {New String() {"tblelo_Aktenarchiv", "AktenNr", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "Jahrgang", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "Empfaenger", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Bemerkung", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Sachbearb", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Diktat", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Dateiname", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Orgdatei", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Rubrik", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Schlagwort", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "pool", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "Benutzer", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "Quelle", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "Status", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "DateiDruck", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "NotizBenutzer", "''"},
                                                    New String() {"tblelo_Aktenarchiv", "ArchivId", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "ParentDoc", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "Verfuegid", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "UAkte", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "UrQuell", "0"},
                                                    New String() {"tblelo_Aktenarchiv", "DDNr", "-1"},
                                                    New String() {"tblelo_Aktenarchiv", "IDNode", "0"},
                                                    New String() {"tblElo_Verfuegt", "Dateiname", "''"},
                                                    New String() {"tblElo_Verfuegt", "Text", "''"},
                                                    New String() {"tblElo_Verfuegt", "Art", "0"},
                                                    New String() {"tblElo_Verfuegt", "DokumentID", "0"},
                                                    New String() {"tblElo_Verfuegt", "vonBenutzer", "0"}}
#End Region

    ''' <summary>
    ''' Set only by Invoke, on failure or when the lock cannot be taken, since CanExecute never
    ''' refuses.
    ''' </summary>
    Private _reason As String
    Private _dataSource As DMSDocumentSource_SQL
    Private _logger As log4net.ILog

    Private _Cancel As New SyncValue(Of Boolean)
    Private _tracer As clsTraceNet
    Public Event WaitingForLock As System.ComponentModel.CancelEventHandler
    ''' <summary>
    ''' Raised once before each column and once after the last, carrying the running count and a
    ''' description. Setting Cancel on the arguments stops the run.
    ''' </summary>
    Public Event Progress As ProgressEventHandler Implements IProgress.Progress

    Public Sub New(ByVal ds As DMSDocumentSource_SQL)
        _dataSource = ds
    End Sub

    ''' <summary>
    ''' Always True, so this job never refuses up front.
    ''' </summary>
    Public ReadOnly Property CanExecute As Boolean Implements IMaintainanceJob.CanExecute
        Get
            Return True
        End Get
    End Property

    Public ReadOnly Property DisplayName As String Implements IMaintainanceJob.DisplayName
        Get
            Return "Nullfelder initialisieren"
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

#Region "InitDbNullFields"
    ''' <summary>
    ''' Returns True only when DoWork finishes, and a cancelled run also finishes that way. A lock
    ''' that cannot be taken or any exception gives False with _reason set.
    ''' </summary>
    Private Function Invoke() As Boolean

        _tracer = New clsTraceNet(_NAME)

        ' Subscribed before the lock is requested, so wait notifications raised during the request
        ' can be answered through WaitingForLock.
        AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

        Dim SystemLockWasSet As Boolean = DataSource.SystemLock.SetMultiInstanceLock(60000)

        If SystemLockWasSet Then

            Try
                Return DoWork()

            Catch EX As Exception
                LogError(EX)

                ' The exception message is used only if no reason text was recorded earlier.
                If String.IsNullOrEmpty(_reason) Then
                    _reason = GetMessegesFromException(EX)

                End If

                Return False

            Finally

                ' Runs after both success and failure, releasing the lock and detaching the
                ' handler once DoWork ends.
                DataSource.SystemLock.ReleaseMultiInstanceLock()
                RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

            End Try

        Else

            _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"

        End If

        Return False

    End Function

    ''' <summary>
    ''' Forwards the wait notification, then stores the listener's Cancel decision on the job.
    ''' </summary>
    Private Sub CancelEventHandler(sender As Object, e As System.ComponentModel.CancelEventArgs)
        RaiseEvent WaitingForLock(sender, e)
        ' Richtig wir hier den Status als Cancel entgegen genommen
        Me.Cancel = e.Cancel

    End Sub

    ''' <summary>
    ''' Works through 32 entries: ProgressMax becomes 28 static rows plus 4 date rows. The counter
    ''' advances after each InitField call, and a final event reports 32 of 32.
    ''' </summary>
    Private Function DoWork() As Boolean

        Dim progresArgs As New ProgressEventArgs
        Dim tableFieldDefaultValueList As List(Of String()) = getFieldListToInit()
        progresArgs.ProgressMax = tableFieldDefaultValueList.Count

        For Each tblFld In tableFieldDefaultValueList
            ' Announces the column that is about to be processed, before InitField runs for it.
            progresArgs.InfoText = $"Initialisiere Feld '{tblFld(1)}' aus Tabelle '{tblFld(0)}'"
            RaiseEvent Progress(Me, progresArgs)
            ' Cancel überprüfen
            Me.Cancel = progresArgs.Cancel
            ' A cancelled run still returns True. Columns processed before the stop keep whatever
            ' InitField did to them, and the rest are skipped.
            If progresArgs.Cancel Or Cancel Then
                ' Abbruch, wir verweilen
                Return True
            End If

            ' Passes the row positionally as table, column and default literal.
            _dataSource.InitField(tblFld(0), tblFld(1), tblFld(2))

            'Fortschrittbalken aktualisieren
            progresArgs.ProgressCurrent += 1

        Next ' ----- Tafeln und Felder ----- '

        ' Final report after the loop, with the counter at ProgressMax. A cancel set here is
        ' stored but no longer stops anything.
        RaiseEvent Progress(Me, progresArgs)
        ' Cancel überprüfen
        Me.Cancel = progresArgs.Cancel

        Return True
    End Function

    ''' <summary>
    ''' Builds a new list on each call, so the four added rows never enter the shared static array
    ''' and do not pile up over repeated runs.
    ''' </summary>
    Private Function getFieldListToInit() As List(Of String())
        Dim tableFieldDefaultValueList As New List(Of String())
        tableFieldDefaultValueList.AddRange(_tableFieldDefaultValueArray) ' ----- Tafeln und Felder ----- '
        Dim dateMin As Date
        ' Parsing uses the current culture. If the culture rejects this text, TryParse leaves
        ' dateMin at Date.MinValue, and that value is written instead.
        Date.TryParse("01.01.2000 01:01:01", dateMin)
        ' The formatted date is wrapped in single quotes to form an SQL literal, matching the
        ' quoted text defaults of the static table.
        tableFieldDefaultValueList.Add(makeInitFieldArray("tblElo_Verfuegt", "Erstellt", $"'{_dataSource.DateToSqlDBStringDate(dateMin)}'"))
        tableFieldDefaultValueList.Add(makeInitFieldArray("tblElo_AktenArchiv", "Version", $"'{_dataSource.DateToSqlDBStringDate(dateMin)}'"))
        tableFieldDefaultValueList.Add(makeInitFieldArray("tblElo_AktenArchiv", "Geaendert", $"'{_dataSource.DateToSqlDBStringDate(dateMin)}'"))
        tableFieldDefaultValueList.Add(makeInitFieldArray("tblElo_AktenArchiv", "EinfDatum", $"'{_dataSource.DateToSqlDBStringDate(dateMin)}'"))
        Return tableFieldDefaultValueList
    End Function
    ''' <summary>
    ''' Dim result(2) declares indices 0 to 2, giving a three-element row in the same table, column,
    ''' default order as the static rows.
    ''' </summary>
    Private Shared Function makeInitFieldArray(tbl As String, field As String, value As String) As String()
        Dim result(2) As String
        result(0) = tbl
        result(1) = field
        result(2) = value
        Return result
    End Function
#End Region

#Region "logging"
    ''' <summary>
    ''' These helpers need _tracer, which Invoke creates; _logger is optional and is skipped when it
    ''' is Nothing.
    ''' </summary>
    Private Sub LogInfo(ByVal message As String)
        If _logger IsNot Nothing Then
            _logger.Info(message)
        End If
        _tracer.logInfo(message)
    End Sub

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

End Class
End Namespace
