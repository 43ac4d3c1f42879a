' Runs a maintenance job that makes sure a fixed set of indexes exists on the document archive
' tables, creating missing ones and, when forced, dropping and recreating existing ones. The
' constructor builds an ordered list of actions, one per index, and sets ProgressCount to its
' length. Execute takes the data source's multi-instance lock, runs the actions in order while
' raising Progress before each, and releases the lock afterwards. Every action reaches
' RecreateTableIndex, which compares the wanted index with a per-table list of existing indexes
' cached on first read. Cancellation can come from Progress subscribers or from WaitingForLock
' subscribers while the lock is awaited.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports galvolin.bu.dms.Interfaces
Imports galvolin.common.velnolin
Imports galvolin.bu.dms.Data.DataSources.SQL

Namespace Data.Maintainance.SQL
<JobName("CheckIndexes")> Friend Class CheckIndexes
	Implements galvolin.bu.dms.Interfaces.IMaintainanceJob, IProgressEx

	''' <summary>
	''' Message exposed through WhyCannotExecute; set when the lock cannot be taken, or from an
	''' exception that escapes the run if no reason was recorded yet.
	''' </summary>
	Private _reason As String
	Private _dataSource As DataSources.DMSDocumentSource_SQL
	''' <summary>
	''' Friend so a caller can hand in its own logger before Execute; when it is still Nothing,
	''' Invoke creates one writing to a time-stamped file.
	''' </summary>
	Friend _logger As log4net.ILog
	''' <summary>
	''' Created anew by each Invoke; the logging helpers and CheckIndex use it without a null check,
	''' so they must only run after Invoke has started.
	''' </summary>
	Private _tracer As clsTraceNet
	''' <summary>
	''' Backing store of Cancel, written both by the lock-wait handler and by the action loop.
	''' </summary>
	Private _Cancel As New SyncValue(Of Boolean)

	Private Const c_tblElo_AktenArchiv As String = "tblElo_AktenArchiv"
	Private Const c_tblElo_Verfuegt As String = "tblElo_Verfuegt"
	Private Const c_tblElo_VT_IDX As String = "tblElo_VT_IDX"

	''' <summary>
	''' Per-instance cache of index lists keyed by table name, filled by GetTableIndexes and never
	''' cleared, so it also lives on between Execute calls on the same object.
	''' </summary>
	Private _Indexes As New Dictionary(Of String, List(Of DataSources.SQL.Index))
	Friend Const _NAME As String = "CheckIndexes"

	''' <summary>
	''' Work items built once in the constructor; the order they are added in is the order DoWork
	''' runs them.
	''' </summary>
	Private actions As LinkedList(Of Action)
	Public Event WaitingForLock(sender As Object, e As CancelEventArgs) Implements galvolin.bu.dms.Interfaces.IMaintainanceJob.WaitingForLock
	Public Event Progress(sender As Object, eventArgs As ProgressEventArgs) Implements galvolin.bu.dms.Interfaces.IProgressEx.Progress
	Private _ForceIndexNewCreation As Boolean
	Private _bApplyPrimaryKey As Boolean = False
	Private _bApplyUnique As Boolean = False
	Private _IsInternalUse As Boolean = False

	''' <summary>
	''' depricated nicht benutzen; nur zur rückwärtskompatibilität
	''' </summary>
	Public Property IsInternalUse() As Boolean
		Get
			' Read when the key-column action runs, choosing between the explicit primary key
			' settings and a plain nullable index on Nr.
			Return _IsInternalUse
		End Get
		Set(value As Boolean)
			_IsInternalUse = value
		End Set
	End Property

	Public ReadOnly Property DataSource As galvolin.bu.dms.Data.DataSources.DMSDocumentDataSourceBase
		Get
			Return _dataSource
		End Get
	End Property

	''' <summary>
	''' Bei False wird geprüft und ggf. angepasst, bei True wird der Index gelöscht und neu angelegt
	''' </summary>
	Public Property ForceIndexNewCreation() As Boolean
		Get
			' Read by each action at the moment it runs, not when the actions are built, so
			' setting it any time before Execute takes effect.
			Return _ForceIndexNewCreation
		End Get
		Set(ByVal Value As Boolean)
			_ForceIndexNewCreation = Value
		End Set
	End Property

	''' <summary>
	''' Used only by the key-column action when IsInternalUse is True.
	''' </summary>
	Public Property ApplyPrimaryKey As Boolean
		Get
			Return _bApplyPrimaryKey
		End Get
		Set(value As Boolean)
			_bApplyPrimaryKey = value
		End Set
	End Property

	Public Property ApplyUniqueEntry() As Boolean
		Get
			Return _bApplyUnique
		End Get
		Set(ByVal Value As Boolean)
			_bApplyUnique = Value
		End Set
	End Property

#Region "Index-Namen in der tblElo_AktenArchive-Tabell"

	''' <summary>
	''' Overridable so a derived job can rename the indexes; the actions fetch these names at run
	''' time.
	''' </summary>
	Protected Friend Overridable ReadOnly Property IDX_Benutzer() As String
		Get
			Return "idx_AA_Benutzer"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_Dateiname() As String
		Get
			Return "idx_AA_Dateiname"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_DateiDruck() As String
		Get
			Return "idx_AA_DateiDruck"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_AktenNr() As String
		Get
			Return "idx_AA_AktenNr"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_Jahrgang() As String
		Get
			Return "idx_AA_Jahrgang"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_Quelle() As String
		Get
			Return "idx_AA_Quelle"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_Status() As String
		Get
			Return "idx_Status"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_UAkte() As String
		Get
			Return "idx_UAkte"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_Version() As String
		Get
			Return "idx_Version"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_WebAkte() As String
		Get
			Return "idx_WebAkte"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_ParentDoc() As String
		Get
			Return "idx_ParentDoc"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property IDX_Sachbearb() As String
		Get
			Return "idx_Sachbearb"
		End Get
	End Property

#End Region

#Region "Index-Namen in der tblElo_Verfuegt"

	Protected Friend Overridable ReadOnly Property VERFUEGT_IDX_DokumentID() As String
		Get
			Return "idx_DokumentID"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property VERFUEGT_IDX_Dateiname() As String
		Get
			Return "idx_Dateiname"
		End Get
	End Property

	Protected Friend Overridable ReadOnly Property VERFUEGT_IDX_Art() As String
		Get
			Return "idx_Art"
		End Get
	End Property

#End Region

	Public Sub New(ds As DataSources.DMSDocumentSource_SQL)
		_dataSource = ds
		' Must run before ProgressCount is set, since the count comes from the finished list: 16
		' actions, or 17 when the data source has no full-text engine.
		_initActions()
		ProgressCount = actions.Count
	End Sub

	Private Function Invoke() As Boolean
		_tracer = New clsTraceNet(_NAME)
		If _logger Is Nothing Then

			' Colons from the time text are replaced because Windows file names cannot contain
			' them; at 14:05 the file becomes CheckIndexes-14.05.log under LogfilePath.
			Dim logfile = CombinePath(LogfilePath, $"{_NAME}-{Now.ToShortTimeString.Replace(":", ".")}.log")
			_logger = Logger.CreateLogger(logfile)

		End If

		' Subscribed before asking for the lock so this job's subscribers can cancel while it
		' waits; removed again on both outcomes so repeated runs do not stack handlers.
		AddHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler

		' The actions run only when the lock is obtained; Finally releases it even when an action
		' throws.
		If DataSource.SystemLock.SetMultiInstanceLock(60000) = True Then
			Try
				Return DoWork()
			Catch ex As Exception
				LogError(ex)
				' Keeps a reason already set, otherwise turns the exception messages into the
				' WhyCannotExecute text.
				If String.IsNullOrEmpty(_reason) Then

					_reason = GetMessegesFromException(ex)

				End If
				Return False
			Finally
				DataSource.SystemLock.ReleaseMultiInstanceLock()
				RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
			End Try
		Else
			RemoveHandler _dataSource.SystemLock.WaitingForLock, AddressOf CancelEventHandler
			_reason = "Datenbank ist z.Z. durch einen Wartungsvorgang gesperrt"
			Return False
		End If
	End Function

	''' <summary>
	''' Forwards the lock-wait event to this job's own subscribers and copies their decision into
	''' Cancel.
	''' </summary>
	Private Sub CancelEventHandler(sender As Object, e As CancelEventArgs)
		RaiseEvent WaitingForLock(sender, e)
		Me.Cancel = e.Cancel
	End Sub

	Private Function DoWork() As Boolean
		' ProgressCurrent counts finished actions, so with 16 actions subscribers see 0 to 15
		' before each step and 16 at the end.
		Dim progressArgs As New ProgressEventArgs With {.ProgressMax = actions.Count, .ProgressMin = 0, .InfoText = "Indezies werden erstellt"}
		For Each action As Action In actions
			RaiseEvent Progress(Me, progressArgs)
			' Checked before each action so a cancel from a Progress subscriber or from the lock
			' wait stops the loop before the next index; finished actions are not undone.
			If progressArgs.Cancel Or Me.Cancel Then
				Me.Cancel = True
				Exit For
			End If
			action.Invoke
			progressArgs.ProgressCurrent += 1
		Next
		' One last event reports completion and gives subscribers a final chance to set Cancel.
		RaiseEvent Progress(Me, progressArgs)
		If progressArgs.Cancel Or Me.Cancel Then
			Me.Cancel = True
		End If
		' Returns True even after cancellation; a cancelled run shows only through Cancel.
		Return True
	End Function

	Private Sub _initActions()
		actions = New LinkedList(Of Action)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_Benutzer, "Benutzer", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_Dateiname, "Dateiname", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_DateiDruck, "DateiDruck", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_AktenNr, "AktenNr", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_Jahrgang, "Jahrgang", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												' Internal mode applies the PrimaryKey and Unique
												' settings with nulls disallowed; otherwise the
												' table is left alone when any primary key exists,
												' and else a plain nullable index iNr on Nr is
												' ensured.
												If IsInternalUse Then
													CheckIndex(c_tblElo_AktenArchiv, "iNr", "Nr", ForceIndexNewCreation, ApplyPrimaryKey, ApplyUniqueEntry, AllowNullsEnum.IndexNullsDisallow)
												Else
													' Called outside CheckIndex's catch, so a failure
													' reading the indexes here ends the whole run
													' through Invoke's handler.
													Dim idxs = GetTableIndexes(c_tblElo_AktenArchiv)
													If idxs IsNot Nothing Then
														Dim pkidx = idxs.Find(Function(item As DataSources.SQL.Index) item.PrimaryKey)
														If pkidx IsNot Nothing Then Exit Sub
													End If
													CheckIndex(c_tblElo_AktenArchiv, "iNr", "Nr", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
												End If
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_Quelle, "Quelle", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_Status, "Status", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_UAkte, "UAkte", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_Version, "Version", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		' WebAkte (WA)
		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_WebAkte, "WebAkte", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_ParentDoc, "ParentDoc", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_AktenArchiv, IDX_Sachbearb, "Sachbearb", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)


		' Tabelle tblElo_Verfuegt 
		actions.AddLast(Sub()
												CheckIndex(c_tblElo_Verfuegt, VERFUEGT_IDX_DokumentID, "DokumentID", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		actions.AddLast(Sub()
												CheckIndex(c_tblElo_Verfuegt, VERFUEGT_IDX_Dateiname, "DATEINAME", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)
		actions.AddLast(Sub()
												CheckIndex(c_tblElo_Verfuegt, VERFUEGT_IDX_Art, "Art", ForceIndexNewCreation, lIndexNulls:=AllowNullsEnum.IndexNullsAllow)
											End Sub)

		' Fulltext Objekte prüfen
		If DataSource.FullTextEngine Is Nothing Then

			' This two-column index goes straight to RecreateTableIndex, so its errors are not
			' caught per index but end the run with False.
			actions.AddLast(Sub()
													RecreateTableIndex(c_tblElo_VT_IDX, New DataSources.SQL.Index With {.Name = "idx_WortDokument",
																																						.Clustered = False,
																																						.Columns = New DataSources.SQL.IndexColumn() {
																																							New DataSources.SQL.IndexColumn With {.Name = "WortID"},
																																							New DataSources.SQL.IndexColumn With {.Name = "DokumentID"}}},
														ForceIndexNewCreation)
												End Sub)
		End If
	End Sub

	''' <summary>
	''' Stellt sicher, dass der Index definiert ist.
	''' </summary>
	Private Sub CheckIndex(sTable As String, sIndexName As String, sIndexColumn As String, bForceDelete As Boolean,
												 Optional bPrimaryKey As Boolean = False, Optional bUniqueEntries As Boolean = False, Optional lIndexNulls As AllowNullsEnum = AllowNullsEnum.IndexNullsDisallow,
												 Optional lSortOrder As SortOrder = SortOrder.Ascending)

		' Placeholder {7} holds the index name because it is passed last.
		LogInfo("Check index of Table={0}, index name={7}, column={1}, sort oder= {2}, index nulls={3}, primary key={4}, unique={5}, force delete={6}",
						sTable, sIndexColumn, lSortOrder, lIndexNulls, bPrimaryKey, bUniqueEntries, bForceDelete, sIndexName)

		' An error for one index is written only to the tracer and swallowed, so the remaining
		' actions still run and the job can still return True.
		Try
			RecreateTableIndex(sTable, New DataSources.SQL.Index With {.Name = sIndexName,
																																 .Columns = New DataSources.SQL.IndexColumn() {
																																		 New DataSources.SQL.IndexColumn With {
																																				 .Name = sIndexColumn,
																																				 .SortOrder = lSortOrder}},
																																	 .IndexNulls = lIndexNulls,
																																	 .PrimaryKey = bPrimaryKey,
																																	 .Unique = bUniqueEntries},
												 bForceDelete)
		Catch ex As Exception
			_tracer.logInfo(ex.Message)
			Exit Sub
		End Try
	End Sub

	Friend Sub RecreateTableIndex(tablename As String, index As DataSources.SQL.Index, forceDelete As Boolean)
		Dim indexes As List(Of DataSources.SQL.Index) = Nothing
		' Uses the cached list, so actions on the same table share one database read.
		indexes = GetTableIndexes(tablename)
		Dim dbIndex = indexes.FirstOrDefault(Function(index1) index1.Equals(index))
		Dim retry As New List(Of Pair(Of Action(Of String, DataSources.SQL.Index), DataSources.SQL.Index))
		' A found index that is not a primary key cannot satisfy a primary key request, so it is
		' dropped and rebuilt: internal mode with ApplyPrimaryKey over a plain iNr index queues a
		' delete and then a create.
		If dbIndex IsNot Nothing AndAlso index.PrimaryKey = True AndAlso dbIndex.PrimaryKey = False Then
			forceDelete = True
		End If
		If dbIndex IsNot Nothing And forceDelete Then
			' Removing it from the cache keeps later lookups from finding an index about to be
			' deleted.
			indexes.Remove(dbIndex)
			retry.Add(New Pair(Of Action(Of String, DataSources.SQL.Index), DataSources.SQL.Index)(AddressOf _dataSource.DeleteTableIndex, dbIndex))
			dbIndex = Nothing
		End If
		If dbIndex Is Nothing Then
			If index.PrimaryKey = True Then
				' Sets Unique on the caller's object, so a primary key created here is always
				' unique.
				index.Unique = True
			End If
			' Delete is queued before create, so the old index is gone before its replacement is
			' built; when the index exists and no deletion is needed, nothing is queued.
			retry.Add(New Pair(Of Action(Of String, DataSources.SQL.Index), DataSources.SQL.Index)(AddressOf _dataSource.CreateTableIndex, index))
		End If
		If retry.Any Then
			For Each pair As Pair(Of Action(Of String, DataSources.SQL.Index), DataSources.SQL.Index) In retry
				' Runs each queued call once in order; an exception stops the rest and propagates
				' to the caller.
				pair.First(tablename, pair.Second)
			Next
		End If
	End Sub

	Private Function GetTableIndexes(tablename As String) As List(Of DataSources.SQL.Index)
		Dim idxs As List(Of DataSources.SQL.Index) = Nothing
		If Not _Indexes.TryGetValue(tablename, idxs) Then
			' Copied into a new list so removals change only the cache; indexes created during the
			' run are not added.
			idxs = New List(Of Index)(_dataSource.GetTableIndexes(tablename))
			_Indexes.Add(tablename, idxs)
		End If
		Return idxs
	End Function

	''' <summary>
	''' Writes to the logger when one exists and always to the tracer.
	''' </summary>
	Private Sub LogInfo(message As String)
		If _logger IsNot Nothing Then
			_logger.Info(message)
		End If
		_tracer.logInfo(message)
	End Sub

	Private Sub LogInfo(format As String, ParamArray parameters As Object())
		Dim message As String = String.Format(format, parameters)
		If _logger IsNot Nothing Then
			_logger.Info(message)
		End If
		_tracer.logInfo(message)
	End Sub

	Private Sub LogError(message As String)
		If _logger IsNot Nothing Then
			_logger.Error(message)
		End If
		_tracer.logErr(message)
	End Sub

	Private Sub LogError(ex As Exception)
		If _logger IsNot Nothing Then
			_logger.Error(ex)
		End If
		_tracer.logErr(ex)
	End Sub

#Region " IMaintainanceJob Implementation "

	Public ReadOnly Property CanExecute As Boolean Implements Interfaces.IMaintainanceJob.CanExecute
		Get
			' Always True; problems show up only after Execute, through its result and
			' WhyCannotExecute.
			Return True
		End Get
	End Property

	Public Overridable ReadOnly Property DisplayName As String Implements Interfaces.IMaintainanceJob.DisplayName
		Get
			Return "Datenbank Indizes prüfen"
		End Get
	End Property

	Public Function Execute() As Boolean Implements Interfaces.IMaintainanceJob.Execute
		Return Invoke()
	End Function

	Public Overridable ReadOnly Property Name As String Implements Interfaces.IMaintainanceJob.Name
		Get
			Return _NAME
		End Get
	End Property

	Public ReadOnly Property WhyCannotExecute As String Implements Interfaces.IMaintainanceJob.WhyCannotExecute
		Get
			Return _reason
		End Get
	End Property
#End Region

#Region "IJob Implementation"

	Public Function GetProperty(ByVal propertyName As String) As Object Implements ILongRunningJob.GetProperty
		' Takes no properties: reads return Nothing and writes are ignored.
		Return Nothing
	End Function

	Public Sub SetProperty(ByVal propertyName As String, ByVal value As Object) Implements ILongRunningJob.SetProperty

	End Sub

#End Region
	Public Property Cancel() As Boolean Implements ILongRunningJob.Cancel
		Get
			Return _Cancel.Value
		End Get
		Set(ByVal Value As Boolean)
			_Cancel.Value = Value
		End Set
	End Property

	''' <summary>
	''' Set once in the constructor to the number of actions.
	''' </summary>
	Public Property ProgressCount As Integer Implements IProgressEx.ProgressCount
End Class
End Namespace
