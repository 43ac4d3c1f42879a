' Maintenance job that realigns the source flags in tblElo_AktenArchiv.ArchivID for archive rows
' linked to a node. Execute runs Invoke, which subscribes to the data source's lock-wait event,
' takes the multi-instance system lock and calls DoWork, then releases the lock and the
' subscription in Finally. DoWork reads the rows, derives the expected flag combination from each
' row's Quelle and queues the rows whose value differs. UpdateValues writes each queue on a cloned
' data source inside its own transaction. Progress and Cancel let a caller follow the scan and
' stop it between rows.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports System.Data.Common
Imports log4net

Namespace Data.Maintainance.SQL

  <JobNameAttribute("CheckWebAkte")>
  Class CheckWebAkte
    Implements IMaintainanceJob
    Implements IProgress

    ''' <summary>
    ''' Failure text returned by WhyCannotExecute. It is only set when the lock is refused or DoWork
    ''' throws, and a text already present is kept in place of the exception's.
    ''' </summary>
    Private _reason As String

    Private _dataSource As DMSDocumentSource_SQL

    Private _logger As ILog
    Private _tracer As clsTraceNet
    ''' <summary>
    ''' Held in a SyncValue so another thread can set it while DoWork runs; the scan checks it
    ''' before each row.
    ''' </summary>
    Private _Cancel As New SyncValue(Of Boolean)

    Friend Const _NAME As String = "CheckWebAkte"

    Event WaitingForLock As System.ComponentModel.CancelEventHandler

    Public Sub New(ds As DMSDocumentSource_SQL)
      _dataSource = ds
    End Sub

    Public ReadOnly Property CanExecute As Boolean Implements Maintainance.IMaintainanceJob.CanExecute
      Get
        Return True
      End Get
    End Property

    Public ReadOnly Property DisplayName As String Implements Maintainance.IMaintainanceJob.DisplayName
      Get
        Return "WebAkte prüfen"
      End Get
    End Property

    Public Function Execute() As Boolean Implements Maintainance.IMaintainanceJob.Execute
      Return Invoke()
    End Function

    Public ReadOnly Property Name As String Implements Maintainance.IMaintainanceJob.Name
      Get
        Return _NAME
      End Get
    End Property

    Public ReadOnly Property WhyCannotExecute As String Implements Maintainance.IMaintainanceJob.WhyCannotExecute
      Get
        Return _reason
      End Get
    End Property


    Public Function GetProperty(propertyName As String) As Object Implements Maintainance.IMaintainanceJob.GetProperty
      Return Nothing
    End Function

    Public Sub SetProperty(propertyName As String, value As Object) Implements Maintainance.IMaintainanceJob.SetProperty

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

    Private Function Invoke() As Boolean
      _tracer = New clsTraceNet(_NAME)
      ' Subscribed before the lock request so a caller can react while the request waits; Finally
      ' removes the handler after the work.
      AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

      If DataSource.SystemLock.SetMultiInstanceLock(60000) Then
        Try
          Return DoWork()
        Catch ex As Exception
          LogError(ex)
          If String.IsNullOrEmpty(_reason) Then
            _reason = Tools.GetMessegesFromException(ex)
          End If
          Return False
        Finally
          DataSource.SystemLock.ReleaseMultiInstanceLock()
          RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
        End Try
      Else
        _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"
        Return False
      End If
    End Function


    ''' <summary>
    ''' Passes the data source's lock-wait notification on to this job's WaitingForLock subscribers,
    ''' then copies their decision into Cancel, so cancelling the wait also marks the job as
    ''' cancelled.
    ''' </summary>
    Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
      RaiseEvent WaitingForLock(sender, e)
      Me.Cancel = e.Cancel
    End Sub


    Private Function DoWork() As Boolean
      ' The inner join limits the scan to archive rows whose Nr appears as a DokumentID in the
      ' node table, and rows with Nr of 0 or below are excluded. The same text serves both the
      ' count and the reader.
      Dim sql As String = "SELECT tblElo_AktenArchiv.Quelle, tblElo_AktenArchiv.ArchivID, tblElo_AktenArchiv.Nr " &
                          "FROM tblELO__Knoten INNER JOIN tblElo_AktenArchiv ON tblELO__Knoten.DokumentID = tblElo_AktenArchiv.Nr " &
                          "WHERE (tblElo_AktenArchiv.Nr>0);"
      Dim args As New ProgressEventArgs()

      Using cc = _dataSource.CreatConnectionCreator
        Dim MaxCount As Integer = DMSDocumentSource_SQL.GetCount(cc, sql)
        ' An empty result counts as success with nothing to change.
        If MaxCount <= 0 Then
          Return True
        End If
        args.ProgressMax = MaxCount
        Using dbCmd As DbCommand = cc.CreateCommand()
          dbCmd.CommandType = CommandType.Text
          dbCmd.CommandTimeout = Main.Settings.iCommandTimeout
          dbCmd.CommandText = sql

          Dim items As New LinkedList(Of Object())

          Using dbReader As DbDataReader = dbCmd.ExecuteReader()
            Dim quelle As Integer
            Dim archivID, rechtID As DMSDocumentSource_SQL.EnumArchivID

            Do While dbReader.Read
              RaiseEvent Progress(Me, args)
              ' Cancelling returns True at once, and changes queued since the last flush are not
              ' written.
              If args.Cancel Or Me.Cancel Then
                Me.Cancel = True
                Return True
              End If

              ' Only the last two digits of Quelle decide the source. For example, a Quelle of 135
              ' gives 35 and selects the WebAkte-sent flag.
              quelle = CInt(dbReader("Quelle")) Mod 100
              archivID = CType(CInt(dbReader("ArchivID")), DMSDocumentSource_SQL.EnumArchivID)
              ' rechtID starts as archivID with all four send and receive flags cleared, so each
              ' case below adds its flag to a clean base.
              rechtID = archivID And DirectCast(Not (DMSDocumentSource_SQL.EnumArchivID.GesendetAn_WebAkte Or
                                                     DMSDocumentSource_SQL.EnumArchivID.EmpfangenVon_WebAkte Or
                                                     DMSDocumentSource_SQL.EnumArchivID.GesendetAn_Schadenmanager Or
                                                     DMSDocumentSource_SQL.EnumArchivID.GesendetAn_RechtsschutzManager), DMSDocumentSource_SQL.EnumArchivID)
              Select Case quelle
                Case 35 'Webakte
                  rechtID = rechtID Or DMSDocumentSource_SQL.EnumArchivID.GesendetAn_WebAkte
                Case 36
                  rechtID = rechtID Or DMSDocumentSource_SQL.EnumArchivID.EmpfangenVon_WebAkte
                Case 38
                  rechtID = rechtID Or DMSDocumentSource_SQL.EnumArchivID.GesendetAn_Schadenmanager
                Case 39
                  rechtID = rechtID Or DMSDocumentSource_SQL.EnumArchivID.GesendetAn_RechtsschutzManager
                ' For any other source, a row that carries none of the three sent flags is treated
                ' as received from WebAkte. A row that carries any of them keeps its original
                ' value and is not queued. For example, a row with only EmpfangenVon_WebAkte set
                ' has that flag cleared and set again, so the values match and nothing is queued.
                Case Else
                  If (archivID And (DMSDocumentSource_SQL.EnumArchivID.GesendetAn_WebAkte Or
                                                     DMSDocumentSource_SQL.EnumArchivID.GesendetAn_Schadenmanager Or
                                                     DMSDocumentSource_SQL.EnumArchivID.GesendetAn_RechtsschutzManager)) = 0 Then
                    'Dokument wurde nicht WB,SM oder RM zugeordnet => Quelle ist WebAkte
                    rechtID = rechtID Or DMSDocumentSource_SQL.EnumArchivID.EmpfangenVon_WebAkte
                  Else
                    rechtID = archivID
                  End If
              End Select
              ' Only rows whose derived value differs are queued, as {Nr, new ArchivID}. The queue
              ' is written once it holds 101 entries, which keeps each transaction small while the
              ' reader stays open.
              If archivID <> rechtID Then 'Anzupassendes Dokument?
                items.AddLast(New Object() {CInt(dbReader("Nr")), rechtID})
                If items.Count > 100 Then
                  UpdateValues(items)
                  items.Clear()
                End If
              End If
              args.ProgressCurrent += 1
            Loop
            ' Writes the rest of the last, incomplete batch.
            If items.Any Then
              UpdateValues(items)
              items.Clear()
            End If

            ' A final Progress call reports the finished count. A cancel at this point only sets
            ' Cancel, because all changes are already written.
            RaiseEvent Progress(Me, args)
            If args.Cancel Or Me.Cancel Then
              Me.Cancel = True
            End If
          End Using
        End Using
      End Using
      Return True
    End Function

    ''' <summary>
    ''' Works on a clone of the data source with its own connection creator, so the writes do not
    ''' share the caller's open reader. Each batch is one transaction: a failing update rolls back
    ''' the whole batch and rethrows to Invoke, which returns False, while batches committed earlier
    ''' stay in place.
    ''' </summary>
    Private Sub UpdateValues(ByVal items As IEnumerable(Of Object()))
      Using ds As DMSDocumentSource_SQL = DirectCast(DataSource.Clone, DMSDocumentSource_SQL)
        Using ds.CreatConnectionCreator
          ds.BeginTransaction()
          Try
            For Each values As Object() In items
              ' Builds an UPDATE of ArchivID keyed by Nr; values(0) holds Nr and values(1) holds
              ' the derived ArchivID.
              Using dbCmd As DbCommand = ds.CreateUpdateCommand(
                      "tblElo_AktenArchiv",
                      New CommandBuilder.CommandParameter() {New CommandBuilder.CommandParameter("ArchivID", CStr(values(1)))},
                      New CommandBuilder.CommandParameter() {New CommandBuilder.CommandParameter("Nr", CInt(values(0)))})
                dbCmd.ExecuteNonQuery()
              End Using
            Next
            ds.Commit()
          Catch ex As Exception
            ds.Rollback()
            Throw
          End Try
        End Using
      End Using
    End Sub


    ''' <summary>
    ''' Each log helper writes to log4net when a logger is set and always writes to the tracer,
    ''' which Invoke creates.
    ''' </summary>
    Private Sub LogInfo(ByVal message As String)
      If _logger IsNot Nothing Then
        _logger.Info(message)
      End If
      _tracer.logInfo(message)
    End Sub

    Private Sub LogInfo(ByVal format As String, ByVal ParamArray parameters() As Object)
      Dim msg As String = String.Format(format, parameters)
      If _logger IsNot Nothing Then
        _logger.Info(msg)
      End If
      _tracer.logInfo(msg)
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

    ''' <summary>
    ''' Raised before every row and once more after the scan; subscribers set args.Cancel to stop
    ''' the job.
    ''' </summary>
    Public Event Progress As ProgressEventHandler Implements IProgress.Progress
  End Class
End Namespace
