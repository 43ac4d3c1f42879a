' Obsolete maintenance job that adds a nonclustered index over WortID and DokumentID to the
' full-text table tblElo_VT_IDX. CanExecute and the shared IsAvailable allow it only when the
' full-text setting is on and the data source has no FullTextEngine. Execute goes through Invoke,
' which takes the multi-instance system lock, runs DoWork, and releases the lock and the lock-wait
' subscription in Finally.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports log4net

Namespace Data.Maintainance.SQL
  <Obsolete>
  <JobNameAttribute("CreateFulltextIndex")>
  Class CreateFulltextIndex
    Implements IMaintainanceJob

    ''' <summary>
    ''' Reason text: CanExecute overwrites it on every read, and Invoke sets it on failure.
    ''' </summary>
    Private _reason As String

    Private _dataSource As DMSDocumentSource_SQL

    Private _logger As ILog
    Private _tracer As clsTraceNet
    Private _Cancel As New SyncValue(Of Boolean)

    Friend Const _NAME As String = "CreateFulltextIndex"

    Event WaitingForLock As System.ComponentModel.CancelEventHandler

    Public Sub New(ds As DMSDocumentSource_SQL)
      _dataSource = ds
    End Sub

    ''' <summary>
    ''' There are three outcomes: the setting is off, an engine is present so the newer full-text
    ''' search is in use, or the job can run with an empty reason. Reading this property changes
    ''' WhyCannotExecute.
    ''' </summary>
    Public ReadOnly Property CanExecute As Boolean Implements Maintainance.IMaintainanceJob.CanExecute
      Get
        Dim result As Boolean = False
        If DMSSettings.VolltextSucheAktiviert Then
          If DataSource.FullTextEngine Is Nothing Then
            _reason = ""
            result = True
          Else
            _reason = "Neue Volltextsuche ist aktiviert"
          End If
        Else
          _reason = "Parameter der Volltextsuche ist nicht aktiviert"
        End If

        Return result
      End Get
    End Property

    Public ReadOnly Property DisplayName As String Implements Maintainance.IMaintainanceJob.DisplayName
      Get
        Return "Volltexttabelle indizieren"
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
      AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

      ' Without the lock no work is done, and the reason reports the database as locked by another
      ' maintenance run.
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
    ''' Passes lock-wait notifications on to this job's WaitingForLock subscribers and adopts their
    ''' Cancel choice.
    ''' </summary>
    Private Sub CancelEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
      RaiseEvent WaitingForLock(sender, e)
      Me.Cancel = e.Cancel
    End Sub

    Private Function DoWork() As Boolean
      Dim IndexName As String = "idx_WortDokument"
      Dim idxTableName As String = "tblElo_VT_IDX"

      ' The index is matched by name only, so an existing idx_WortDokument is kept even if its
      ' columns differ, and repeated runs change nothing.
      Dim exists As Boolean = _dataSource.GetTableIndexes(idxTableName).FirstOrDefault(Function(idx) idx.Name = IndexName) IsNot Nothing

      If Not exists Then
        ' The index is created with WortID as the first column and DokumentID as the second.
        _dataSource.CreateTableIndex(idxTableName, New DataSources.SQL.Index() With {.Name = IndexName,
                                                                         .Clustered = False,
                                                                         .Columns = New DataSources.SQL.IndexColumn() {
                                                                           New DataSources.SQL.IndexColumn() With {.Name = "WortID"},
                                                                           New DataSources.SQL.IndexColumn() With {.Name = "DokumentID"}}})
      End If
      ' Returns True whether the index was just created or already existed.
      Return True
    End Function

    ''' <summary>
    ''' Logging writes to log4net when a logger is set and always writes to the tracer that Invoke
    ''' creates.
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
    ''' Checks the same condition as CanExecute, but needs no instance and leaves every reason text
    ''' unchanged.
    ''' </summary>
    Public Shared Function IsAvailable(ds As DMSDocumentDataSourceBase) As Boolean
      Dim result As Boolean = False
      If DMSSettings.VolltextSucheAktiviert AndAlso ds.FullTextEngine Is Nothing Then
        result = True
      End If
      Return result
    End Function

  End Class
End Namespace
