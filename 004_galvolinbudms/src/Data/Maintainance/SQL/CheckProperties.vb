' Makes sure the table tblelo_AktenArchiv has an index on the single column Nr, and creates one
' named iNr if none exists. Execute hands off to Invoke, which hooks the lock's WaitingForLock
' event and tries to take the data source's multi-instance lock. Only once the lock is held does
' it run DoWork. Exceptions are logged and turned into a False result, with a reason that
' WhyCannotExecute can read. A cancel request raised while waiting for the lock reaches the Cancel
' property through CancelEventHandler.
Imports talrevik.business.documentmanager.Interfaces.Metadata
Imports Selvolio.Utilities.Comparer
Imports talrevik.business.starttextverarbeitung.adapter
Imports talrevik.business.starttextverarbeitung.adapter.client
Imports Selvolio.EAkte.WebAkte
Imports talrevik.business.windowsdatamanager

Imports talrevik.business.documentmanager.Interfaces
Imports talrevik.central.generic.output.fileconversion.pdf
Imports talrevik.business.webakteclient
Imports Selvolio.Central.User
Imports System.ServiceModel
Imports talrevik.business.starttextverarbeitung.adapter.World
Imports talrevik.central.global.definitions
Imports System.Globalization.CultureInfo
Imports Selvolio.Rmo.OnlineMandantenportal.Interface
Imports Selvolio.Rmo.OnlineMandantenportal.Client
Imports talrevik.central.generic.output
Imports talrevik.central.generic.output.Interfaces
Imports Selvolio.Communication.Base
Imports talrevik.business.textverarbeitung
Imports System.Drawing.Drawing2D
Imports Selvolio.Central.Ui
Imports Selvolio.EAkte.WebAkte.HelperServices
Imports talrevik.central.Compression.Sharpzip
Imports Selvolio.EAkte.Lucene.DocumentService
Imports Selvolio.EAkte.Fulltext.SQLServer
Imports Selvolio.Context
Imports Selvolio.EAkte.WebAkte.HelperServiceCOMWrapper
Imports Selvolio.Central.Audio.Interfaces
Imports Selvolio.Central.Audio
Imports talrevik.central.generic.output.Interfaces.Extensions
Imports Selvolio.Context.DI.Framework
Imports Selvolio.Context.Interface

Namespace Data.Maintainance.SQL

    <Obsolete("")>
    <JobName("CheckProperties")>
  Friend Class CheckProperties
    Implements IMaintainanceJob

    Private _reason As String
    Private _dataSource As galvolin.bu.dms.Data.DataSources.DMSDocumentSource_SQL
    Private _logger As log4net.ILog
    Private _tracer As clsTraceNet
    ''' <summary>
    ''' Holds the cancel flag behind the Cancel property, so the lock-waiting handler and outside
    ''' callers read and write the same value.
    ''' </summary>
    Private _Cancel As New SyncValue(Of Boolean)
    Friend Const _NAME As String = "CheckProperties"
    Public Sub New(ds As DataSources.DMSDocumentSource_SQL)
      _dataSource = ds
    End Sub

    ''' <summary>
    ''' Always True, so _reason is filled only after Invoke fails, never before a run.
    ''' </summary>
    Public ReadOnly Property CanExecute() As Boolean Implements IMaintainanceJob.CanExecute
      Get
        Return True
      End Get
    End Property
    Public ReadOnly Property DisplayName() As String Implements IMaintainanceJob.DisplayName
      Get
        Return "DB-Feldformat prüfen"
      End Get
    End Property

    Public Function Execute() As Boolean Implements IMaintainanceJob.Execute
      Return Invoke()
    End Function
    Public ReadOnly Property Name() As String Implements IMaintainanceJob.Name
      Get
        Return _NAME
      End Get
    End Property

    Public ReadOnly Property WhyCannotExecute() As String Implements IMaintainanceJob.WhyCannotExecute
      Get
        Return _reason
      End Get
    End Property

    ''' <summary>
    ''' No properties are supported: any name yields Nothing, and SetProperty discards every value.
    ''' </summary>
    Public Function GetProperty(propertyName As String) As Object Implements IMaintainanceJob.GetProperty
      Return Nothing
    End Function
    Public Sub SetProperty(propertyName As String, value As Object) Implements IMaintainanceJob.SetProperty

    End Sub
    Public Event WaitingForLock As System.ComponentModel.CancelEventHandler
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

    Private Function Invoke() As Boolean
      _tracer = New clsTraceNet(_NAME)
      ' Subscribed before the lock attempt so that waiting notifications raised during
      ' SetMultiInstanceLock already reach CancelEventHandler.
      AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

      ' When the lock cannot be obtained, DoWork never runs; the job returns False with the
      ' locked-database reason.
      If DataSource.SystemLock.SetMultiInstanceLock(60000) Then
        Try
          Return DoWork()
        Catch ex As Exception
          LogError(ex)
          ' Overwrites _reason only when it is still empty, so a reason set earlier survives the
          ' generic exception text.
          If String.IsNullOrEmpty(_reason) Then _reason = Tools.GetMessegesFromException(ex)
          Return False
        Finally
          ' Finally runs on both the success and the exception path, so the lock is released
          ' whether DoWork returns or throws.
          DataSource.SystemLock.ReleaseMultiInstanceLock()
          RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
        End Try
      Else
        _reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"
        Return False
      End If
    End Function

    Private Sub CancelEventHandler(sender As Object, e As System.ComponentModel.CancelEventArgs)
      RaiseEvent WaitingForLock(sender, e)
      ' Read after RaiseEvent, so an outside subscriber that sets e.Cancel to True also marks this
      ' job as cancelled.
      Cancel = e.Cancel
    End Sub
    Private Function DoWork() As Boolean
      CreatePrimaryKeys()

      Return True
    End Function
    Protected Overridable Sub CreatePrimaryKeys()
      Dim tblName = "tblelo_AktenArchiv"
      Dim aek = "Nr"

      ' Accepts only an index with exactly one column named Nr, compared case-insensitively. An
      ' index on "NR" matches, but a composite index on (Nr, another column) does not and leads to
      ' a new index.
      Dim idx = _dataSource.GetTableIndexes(tblName).FirstOrDefault(Function(idx1) idx1.Columns.Count = 1 AndAlso String.Equals(idx1.Columns.First.Name, aek, StringComparison.InvariantCultureIgnoreCase))

      If idx Is Nothing Then
        ' Builds a single-column index iNr on Nr, the same shape the search above looks for, so a
        ' later run finds it and creates nothing.
        idx = New DataSources.SQL.Index
        idx.Name = "iNr"
        idx.Columns = {New DataSources.SQL.IndexColumn With {.Name = "Nr"}}
        _dataSource.CreateTableIndex(tblName, idx)
      End If

    End Sub
    Protected Overridable Sub SetNullableFields()
    End Sub
    ''' <summary>
    ''' Writes to _logger only when it is set, but always to _tracer. _tracer is created in Invoke,
    ''' so these helpers must not be called before Invoke.
    ''' </summary>
    Private Sub LogInfo(message As String)
      If Not _logger Is Nothing Then _logger.Info(message)
      Me._tracer.logInfo(message)
    End Sub
    Private Sub LogInfo(format As String, ParamArray parameters As Object())
      ' String.Format throws FormatException if the format refers to more placeholders than
      ' parameters are supplied.
      Dim msg = String.Format(format, parameters)
      If Not _logger Is Nothing Then _logger.Info(msg)
      Me._tracer.logInfo(msg)
    End Sub
    Private Sub LogError(message As String)
      If Not _logger Is Nothing Then _logger.Error(message)
      Me._tracer.logErr(message)
    End Sub
    Private Sub LogError(ex As Exception)
      If Not _logger Is Nothing Then _logger.Error(ex)
      Me._tracer.logErr(ex)
    End Sub

  End Class
End Namespace
