' Implements the document data source for a Jet/Access database file. It reuses the shared SQL
' data source logic and supplies the Jet-specific parts: SQL dialect details, date literals,
' identity retrieval, index schema reading and DDL, and counter-based nested transactions. The
' database file path comes from DatabaseName, and GetDatabaseFullpath feeds it to the connection
' string. ReindexFulltext switches that name to a compacted copy kept for full-text work, and
' ResetFulltext deletes that copy. The maintenance job list is built lazily on first read. The
' health-check methods combine a compact-error check with an inspection of the primary key on the
' document table.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text

Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.VisualBasic
Imports galvolin.bu.dms.Data.DataSources.SQL
Imports galvolin.bu.dms.Data.Maintainance
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace Data.DataSources

    ''' <summary>
    ''' Jet/Access data source. The database file name is held per instance, while column properties
    ''' and the tracer are shared by all instances.
    ''' </summary>
    Friend Class DMSDocumentSource_MDB
        Inherits DMSDocumentSource_SQL
        Implements IDBHealthInfo

        ''' <summary>
        ''' One dictionary shared by every instance and handed out through ColumnProperties, so
        ''' changes made through any instance are seen by all.
        ''' </summary>
        Private Shared _TableColumnProperties As New Dictionary(Of String, TableColumnProperties)
        Private Shared _tracer As New clsTraceNet("DMSDocumentSource_MDB")

        ''' <summary>
        ''' File name or absolute path of the Access database; GetDatabaseFullpath resolves it.
        ''' </summary>
        Private _DatabaseName As String


        ''' <summary>
        ''' External pools are always served by this source. Other pools use it only while the SQL
        ''' Server setting is off.
        ''' </summary>
        Friend Shared Function DataSourceIsActive(poolpath As String) As Boolean

            If Tools.IsExternalPool(poolpath) Then

                Return True

            ElseIf Main.Settings.bSQLServer Then

                Return False

            Else
                Return True

            End If

        End Function

        ''' <summary>
        ''' Jet has no built-in full-text engine, so full-text search is reported as Lucene.
        ''' </summary>
        Public Overrides ReadOnly Property SupportedFulltextEngine As DMSSettings.VollTextsuche
            Get
                Return DMSSettings.VollTextsuche.Lucene
            End Get
        End Property


        Friend Overrides Function SupportsPool(poolpath As String) As Boolean

            If Tools.IsExternalPool(poolpath) And RARuntime.Instance.RAAddBackSlash(PoolPath).Equals(RARuntime.Instance.RAAddBackSlash(poolpath), StringComparison.CurrentCultureIgnoreCase) Then
                Return True
            ElseIf Tools.IsExternalPool(PoolPath) Then
                Return False
            Else
                Return True
            End If
        End Function

        Friend Sub New()

            ' Relative name, resolved under the archive data subdirectory by GetDatabaseFullpath.
            DatabaseName = "aarchiv.mdb"

            ' Left as Nothing so the job list is built on the first read of
            ' AvailableMaintainanceJobs, not while the instance is being constructed.
            _AvailableMaintainanceJobs = Nothing

        End Sub

        Private Sub InitAvailableMaintainanceJobs()

            ' When DeleteFulltext is not available for this source, the If expression puts Nothing
            ' at its position in the array, so the array length stays the same either way.
            Dim jobList = New Object() {
                GetType(Maintainance.MDB.SaveAndCompactDatabase),
                GetType(Maintainance.MDB.JetCompactDatabase),
                GetType(Maintainance.MDB.SaveDatabase),
                GetType(Maintainance.MDB.RepairDuplicateDocs),
                GetType(Maintainance.MDB.RepairDBAndPrimaryKeys),
                GetType(Maintainance.SQL.InitDBNullFields),
                GetType(Maintainance.MDB.CheckIndexes),
                GetType(Maintainance.MDB.CreateIndexes),
                GetType(Maintainance.SQL.CollectLostFiles),
                GetType(Maintainance.MDB.CollectAndHandleLostFiles),
                GetType(Maintainance.General.CheckFilesInDatabase),
                GetType(Maintainance.General.CreateDmsPdfFiles),
                GetType(Maintainance.SQL.CheckDruckdateien),
                GetType(Maintainance.General.RepairFileFremdVerweis),
                GetType(Maintainance.SQL.CheckWebAkte),
                GetType(Maintainance.SQL.CheckVerfügungen),
                GetType(Maintainance.SQL.CheckPostkorb),
                GetType(Maintainance.General.PostkorbReset),
               If(Maintainance.SQL.DeleteFulltext.IsAvailable(Me), GetType(Maintainance.SQL.DeleteFulltext), Nothing),
                GetType(Maintainance.General.FinalDeleteDocuments),
                GetType(Maintainance.General.ResaveDocuments),
                GetType(Maintainance.MDB.RestoreDatabase),
                GetType(Maintainance.General.clsKorrigiereFileAusErsatzPDF),
                GetType(Maintainance.General.clsRepairTreeNodeTable)
            }

            ' Appends the signature check as the last entry after the fixed list.
            jobList = jobList.Concat(Enumerable.Repeat(GetType(Maintainance.SQL.CheckSignatures), 1)).ToArray()

            AvailableMaintainanceJobs = MaintainanceService.InitJobs(Me, jobList)
        End Sub

        Public Overrides Property AvailableMaintainanceJobs As Dictionary(Of String, IMaintainanceJob)
            Get
                ' Lazy initialisation: the list is built once while the backing field is still
                ' Nothing, then read through the base property.
                If _AvailableMaintainanceJobs Is Nothing Then
                    InitAvailableMaintainanceJobs()
                End If
                Return MyBase.AvailableMaintainanceJobs
            End Get
            Set(value As Dictionary(Of String, IMaintainanceJob))
                MyBase.AvailableMaintainanceJobs = value
            End Set
        End Property

        Friend Overrides ReadOnly Property DivOP As String
            Get
                ' In Jet SQL, a backslash is the integer-division operator.
                Return "\"
            End Get
        End Property

        Friend Overrides ReadOnly Property ModOP As String
            Get
                ' Jet uses the keyword MOD for the remainder operator.
                Return "MOD"
            End Get
        End Property

        Public Overrides Property DatabaseName() As String
            Get
                Return _DatabaseName
            End Get
            Set(value As String)
                _DatabaseName = value
            End Set
        End Property

        Protected Overrides Function _GetConnectionString(cm As ConnectionOpenMode) As String
            ' The connection string targets the resolved .mdb path, so a change to DatabaseName
            ' takes effect on the next connection that is opened.
            Return JetEngine.GetConnectionString(GetDatabaseFullpath, cm, SecurityToken)
        End Function

        Protected Overrides ReadOnly Property DBProvider As String
            Get
                Return "System.Data.OleDb"
            End Get
        End Property

        ''' <summary>
        ''' Builds a Version range filter. Each part opens a parenthesis that the literal from
        ''' FormatSQLDate closes. The upper bound is exclusive at midnight of the day after
        ''' Search_DateTo, so the whole end day is included. With only DateTo set for the 5th, the
        ''' filter is "(Version &lt; #MM-dd-yyyy#)" for the 6th.
        ''' </summary>
        Protected Overrides Function GetDateFilter(cmd As Global.System.Data.Common.DbCommand, options As DocumentsSearchOptions) As String

            Dim sDateFrom As String = String.Empty
            Dim sDateTo As String = String.Empty
            Dim sDate As String = String.Empty

            With options
                If .Search_DateFrom.HasValue Then
                    sDateFrom = "(Version >= " & FormatSQLDate(.Search_DateFrom.Value)
                End If
                If .Search_DateTo.HasValue Then
                    sDateTo = "(Version < " & FormatSQLDate(.Search_DateTo.Value.AddDays(1))
                End If
            End With
            Return SQLANDJoinStrings(sDateFrom, sDateTo)

        End Function

        Protected Overrides Function CreateNewInstance() As DMSDocumentDataSourceBase
            Return CreateNewDataSource(DataSourceModel.MSAccess)
        End Function

        Friend Overrides Function Clone() As DMSDocumentDataSourceBase

            Dim ds As DMSDocumentSource_MDB = MyBase.Clone
            ds.DatabaseName = DatabaseName

            Return ds

        End Function

        ''' <summary>
        ''' Produces a Jet date literal in month-day-year order between hash marks, plus the closing
        ''' parenthesis that GetDateFilter relies on. The hyphens are literal characters in a .NET
        ''' custom format.
        ''' </summary>
        Protected Overrides Function FormatSQLDate([date] As Date) As String
            Return [date].ToString("\#MM-dd-yyyy\#)")
        End Function

        ''' <summary>
        ''' In a .NET custom format, "/" and ":" are replaced by the current culture's date and time
        ''' separators, so the result depends on the thread culture.
        ''' </summary>
        Friend Overrides Function DateToSqlDBStringDate(dt As Date) As String

            Return dt.ToString("yyyy/MM/dd HH:mm:ss")
        End Function

        Protected Overrides Function ConvertDateForCommandParameter(dtDate As DateTime) As Object
            ' Passes the date as text in the current culture's default format and leaves the
            ' conversion to the OLE DB provider.
            Return dtDate.ToString
        End Function

        ''' <summary>
        ''' Full-text reindexing runs against a separate database copy, so the working database is
        ''' not used for the rebuild.
        ''' </summary>
        Friend Overrides Sub ReindexFulltext(ProgressHandler As ProgressEventHandler)

            Dim sDBName As String = "aarchiv_ft.mdb"

            ' Creates the copy only when it is missing; an existing copy is reused as it is.
            If Not File.Exists(DMSArchivPath.CombinePath(DataArchivRelativeSubDir).CombinePath(sDBName)) Then
                GetMDBCopy(GetDatabaseFullpath,
                       DMSArchivPath.CombinePath(DataArchivRelativeSubDir).CombinePath(sDBName))
            End If
            ' Checked again because GetMDBCopy can return without producing the file.
            If File.Exists(DMSArchivPath.CombinePath(DataArchivRelativeSubDir).CombinePath(sDBName)) Then
                '
                ' change dbname
                '
                DatabaseName = sDBName
                '
                ' start reorganisation
                '
                MyBase.ReindexFulltext(ProgressHandler)
            Else
                Exit Sub
            End If

        End Sub

        ''' <summary>
        ''' Copies the database, retrying up to iConnectionTimeout times, and then compacts the
        ''' copy. If iConnectionTimeout is zero or less, no attempt is made, and the SaveDatabase
        ''' reason is raised if it is not empty.
        ''' </summary>
        Private Sub GetMDBCopy(ByVal sourceDBaseFile As String, ByVal destinationFileName As String)

            Dim sError As String = ""
            Dim jobSaveDatabase As galvolin.bu.dms.Data.Maintainance.MDB.SaveDatabase = _
                                                New galvolin.bu.dms.Data.Maintainance.MDB.SaveDatabase(sourceDBaseFile, destinationFileName)
            Dim bIsCancelled As Boolean = False
            Dim bResult As Boolean = False
            Dim x As Integer

            With Main.Settings
                For x = 1 To .iConnectionTimeout
                    If oTrace.RADebugFlag Then
                        oTrace.Monitor("GetMDBCopy", "Datenbank wird kopiert", "i=" & x)
                    End If
                    Try
                        ' A False result without an exception leads to another attempt, unless a
                        ' stop of the current operation is requested.
                        bResult = jobSaveDatabase.Execute
                        If oTrace.RADebugFlag Then
                            oTrace.Monitor("GetMDBCopy", "jobSaveDatabase:", bResult.ToString)
                        End If
                        If bResult Or
                          (ExternCalls.ShouldStopCurrentOperation(1000)) Then
                            Exit For
                        End If
                    Catch ioEx As IOException
                        ' An IOException is only rethrown on the last attempt or when a stop is
                        ' requested; otherwise the loop retries. Other exception types are not
                        ' caught and leave the method at once.
                        oTrace.Trace(XPtraceSysDebug.Debug, "GetMDBCopy", ioEx.Message)
                        If x.Equals(.iConnectionTimeout) OrElse
                            ExternCalls.ShouldStopCurrentOperation(1000) Then
                            Throw New Global.galvolin.common.contracts.Exceptions.RADMSException("Fehler beim Versuch eine Datenbankkopie zu erstellen", ioEx)
                        End If
                    End Try
                Next
            End With
            '========================================================
            '= Schritt 2: Reorganisiere Datenbankkopie             =
            '========================================================
            If bResult Then
                ' Compacting is done only on a successful copy. Failures of the compaction are
                ' traced and not raised, and the copy is kept.
                Dim jobJetCompact As galvolin.bu.dms.Data.Maintainance.MDB.JetCompactDatabase = New galvolin.bu.dms.Data.Maintainance.MDB.JetCompactDatabase(destinationFileName)
                Try
                    If (jobJetCompact.CanExecute) Then
                        If oTrace.RADebugFlag Then
                            oTrace.Monitor("GetMDBCopy", "Datenbank wird reorganisiert")
                        End If
                        ' An unsuccessful compaction returns quietly, and the copy file stays in
                        ' place.
                        If Not jobJetCompact.Execute Then
                            Exit Sub
                        End If
                    Else
                        sError = jobJetCompact.WhyCannotExecute
                    End If
                Catch ex As Exception
                    oTrace.Monitor("GetMDBCopy", "Datenbank konnte nicht reorganisiert werden.")
                End Try
            Else
                sError = jobSaveDatabase.WhyCannotExecute
            End If

            ' An error is raised only when a job supplied a reason. A failed copy with an empty
            ' reason returns silently.
            If Not String.IsNullOrEmpty(sError) Then
                Throw New Global.galvolin.common.contracts.Exceptions.RADMSException(String.Concat("Beim Versuch eine Kopie der Datenbank zu erstellen ist ein Fehler aufgetreten: ", sError))
            End If

        End Sub


        ''' <summary>
        ''' Returns False for read-only users or when the database file cannot be provided.
        ''' Otherwise it opens a write-mode connection and stores it in Connection only if one was
        ''' obtained.
        ''' </summary>
        Public Overrides Function WriteConnectionConnect() As Boolean

            Dim conWrite As Global.System.Data.Common.DbConnection

            If Not Main.Settings.IsReadOnlyUser Then
                If (EnsureDatabaseFileExists()) Then
                    conWrite = OpenConnection(Me.Connection, ConnectionOpenMode.WriteOnly)
                    ' On failure the previous Connection value is kept and not overwritten with
                    ' Nothing.
                    If Not conWrite Is Nothing Then
                        Me.Connection = conWrite
                    End If
                    Return Not conWrite Is Nothing
                Else
                    Return False
                End If
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Creates a missing database file from the template under the network program path. The
        ''' template is always aarchiv.mdb, whatever DatabaseName holds. Returns False and reports
        ''' the error when the directory or the copy cannot be created.
        ''' </summary>
        Protected Function EnsureDatabaseFileExists() As Boolean
            Dim sDatabaseFile As String = GetDatabaseFullpath()


            If Not File.Exists(sDatabaseFile) Then

                Dim sTemplatePath As String = RARuntime.Instance.RAPlatz.sNetRAPath.CombinePath("mdb").CombinePath("aarchiv.mdb")

                Try
                    'Schablone die Datei kopieren
                    'Datenbankverzeichnis anlegen
                    'kopieren

                    RARuntime.Instance.RACreatePath(Path.GetDirectoryName(sDatabaseFile))
                    File.Copy(sTemplatePath, sDatabaseFile)

                Catch ex As Exception
                    Tools.ErrorMessage(ex, True)
                    Return False
                End Try
            End If
            Return True
        End Function

        Protected Overrides Sub SetDBLockingTimeout(con As Global.System.Data.Common.DbConnection)
            '' Nothing to do, Jet DB does not support this feature
        End Sub

        ''' <summary>
        ''' Returns documents whose EinfDatum falls on any day from dateFrom to dateTo inclusive, by
        ''' comparing with half-open day bounds.
        ''' </summary>
        Friend Overrides Function QueryDocumentsByCreationDate(dateFrom As DateTime, dateTo As DateTime, RetList As DMSDocumentListBase) As Integer

            With RetList

                oTrace.Trace(XPtraceSysDebug.FuncIn, _
                             "QueryDocumentsByCreationDate", _
                             String.Format("Von: {0} bis: {1}", dateFrom.Date, dateTo.Date))

                Try
                    Using sqlConn As IConnectionCreator = CreatConnectionCreator()
                        Using cmd As Global.System.Data.Common.DbCommand = sqlConn.CreateCommand

                            dateFrom = dateFrom.Date
                            ' The upper bound becomes the next midnight; for example, dateTo on
                            ' the 5th at 14:00 becomes the 6th at 00:00, so the whole 5th matches.
                            dateTo = dateTo.Date + TimeSpan.FromDays(1)

                            Dim sSQL As String = "SELECT * " & _
                                           "FROM tblElo_Aktenarchiv " & _
                                           "WHERE (EinfDatum>=@Von) AND (EinfDatum<@Bis);"

                            cmd.CommandText = sSQL
                            With cmd
                                ' OLE DB binds parameters by position, not by name, so they must
                                ' be added in the same order as @Von and @Bis appear in the SQL.
                                AddNewParameter(cmd.Parameters, "@Von", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, dateFrom.ToString)
                                AddNewParameter(cmd.Parameters, "@Bis", DbType.DateTime, -1, ParameterDirection.Input, "", DataRowVersion.Default, dateTo.ToString)
                                .CommandType = CommandType.Text
                            End With

                            Return tblElo_Aktenarchiv_GetData(cmd, RetList)

                        End Using
                    End Using

                Finally
                    oTrace.Trace(XPtraceSysDebug.FuncOut, "QueryDocumentsByCreationDate")
                End Try
            End With

        End Function

        Protected Overrides Function SelectIdentityCommandString() As String
            ' Jet returns the last AutoNumber value generated on the same connection, so it must
            ' run on the connection that performed the insert.
            Return "SELECT @@IDENTITY;"
        End Function

        ''' <summary>
        ''' Intentionally empty for Jet; no identity-insert switch is issued.
        ''' </summary>
        Protected Overrides Sub SetIdentityInsert(tblname As String, bOn As Boolean)
        End Sub

        ''' <summary>
        ''' Executes an insert with up to 10 attempts on OleDbException, such as lock conflicts,
        ''' waiting a random 500 to 1500 ms between attempts. Any other exception is rethrown at
        ''' once. The returned value is the new identity, not a row count.
        ''' </summary>
        Protected Overrides Function PerformInsertion(cmd As Global.System.Data.Common.DbCommand) As Integer
            Dim recAffected As Integer = 0
            Const iTimeout As Integer = 10
            For nAnzahl As Integer = 1 To iTimeout
                Try
                    recAffected = cmd.ExecuteNonQuery()
                Catch oleDbExcept As OleDb.OleDbException
                    ' On the tenth failure the original exception propagates.
                    If nAnzahl = iTimeout Then
                        Throw
                    End If
                    TraceLogger.LogWarning("PerformInsertion: {0}", oleDbExcept.Message)
                    System.Threading.Thread.Sleep(New System.Random().Next(500, 1500))
                    ' Try again
                    Continue For
                Catch
                    Throw
                End Try
                Exit For
            Next
            ' Exactly one affected row means a single insert succeeded, so its identity is read
            ' back. Any other count returns 0.
            If recAffected = 1 Then
                recAffected = SelectIDentity(cmd)
            Else
                recAffected = 0
            End If
            Return recAffected
        End Function

#Region "aufwendige-SQL-Statements"

        ''' <summary>
        ''' Returns all documents whose Dateiname does not match the Jet LIKE pattern in mask; the
        ''' query runs on a connection from CreatConnectionCreator.
        ''' </summary>
        Friend Function QueryDocumentsWithFilesNotLike(mask As String) As DMSDocumentList

            oTrace.Trace(XPtraceSysDebug.FuncIn, "QueryDocumentsWithErrors")

            Try
                Using sqlConn = CreatConnectionCreator()
                    Using cmd = sqlConn.CreateCommand
                        cmd.CommandText = "SELECT tblElo_AktenArchiv.* FROM(tblElo_AktenArchiv) WHERE (((tblElo_AktenArchiv.Dateiname) Not Like @mask));"
                        AddNewParameter(cmd.Parameters, "@mask", DbType.String, -1, ParameterDirection.Input, "", DataRowVersion.Default, mask)
                        cmd.CommandType = CommandType.Text
                        cmd.CommandTimeout = Main.Settings.iCommandTimeout

                        Dim retList As New DMSDocumentList
                        tblElo_Aktenarchiv_GetData(cmd, retList)
                        Return retList
                    End Using
                End Using
            Finally
                oTrace.Trace(XPtraceSysDebug.FuncOut, "QueryDocumentsWithErrors")
            End Try

        End Function

#End Region

#Region "Indexverwaltung"
        Protected Friend Overrides Function GetTableIndexes(tableName As String) As IEnumerable(Of SQL.Index)

            ' Uses its own read-only OleDbConnection, separate from the instance's Connection, so
            ' reading the schema does not touch an open write transaction.
            Using con As New OleDbConnection(GetConnectionString(ConnectionOpenMode.ReadOnly))

                con.Open()
                Try
                    ' The fifth OLE DB index restriction is the table name; the earlier
                    ' restrictions are left open.
                    Dim restrictions() = New String() {Nothing, Nothing, Nothing, Nothing, tableName}
                    Dim schema As DataTable = con.GetOleDbSchemaTable(OleDbSchemaGuid.Indexes, restrictions)
                    Dim resultList As New HashSet(Of SQL.Index)

                    ' The schema returns one row per index column. Grouping by the index
                    ' properties gathers the columns of each index into one entry.
                    Dim indexQuery = _
                        From row As DataRow In schema.Rows
                        Select Indexname = row.Field(Of String)("INDEX_NAME"),
                               Nulls = CType(row.Field(Of Integer)("NULLS"), AllowNullsEnum),
                               Clustered = row.Field(Of Boolean)("CLUSTERED"),
                               PrimaryKey = row.Field(Of Boolean)("PRIMARY_KEY"),
                               Unique = row.Field(Of Boolean)("UNIQUE"),
                               ColumnName = row.Field(Of String)("COLUMN_NAME"),
                               Collation = row.Field(Of Short)("COLLATION")
                        Group ColumnName, Collation By Indexname, Nulls, Clustered, PrimaryKey, Unique
                        Into Columns = Group

                    For Each entry In indexQuery
                        Dim index As New SQL.Index

                        index.Name = entry.Indexname
                        index.IndexNulls = entry.Nulls
                        index.Clustered = entry.Clustered
                        index.PrimaryKey = entry.PrimaryKey
                        index.Unique = entry.Unique

                        resultList.Add(index)

                        Dim indexColumnList = New List(Of SQL.IndexColumn)(entry.Columns.Count())

                        For Each indexColumn In entry.Columns

                            Dim column = New SQL.IndexColumn With {
                                .Name = indexColumn.ColumnName
                            }

                            ' OLE DB collation value 1 is ascending and 2 is descending; any other
                            ' value is mapped to None.
                            Select Case indexColumn.Collation
                                Case 1
                                    column.SortOrder = SortOrder.Ascending
                                Case 2
                                    column.SortOrder = SortOrder.Descending
                                Case Else
                                    column.SortOrder = SortOrder.None
                            End Select
                            indexColumnList.Add(column)
                        Next

                        index.Columns = indexColumnList

                    Next

                    Return resultList

                Finally
                    con.Close()
                End Try
            End Using

        End Function

        ''' <summary>
        ''' Builds and runs Jet DDL in a transaction on the write connection, and rolls back and
        ''' rethrows on failure. For a unique, non-primary index on one column the statement is
        ''' "CREATE UNIQUE INDEX name ON table (column) ;".
        ''' </summary>
        Protected Friend Overrides Sub CreateTableIndex(tablename As String, index As SQL.Index)
            Using New WriteConnection(Me)
                Me.BeginTransaction()
                Try
                    Using cmd As Global.System.Data.Common.DbCommand = Me.Connection.CreateCommand
                        Dim stringBuilder As New StringBuilder()

                        stringBuilder.Append("CREATE ")

                        ' UNIQUE is left out for primary keys, because WITH PRIMARY already makes
                        ' the index unique.
                        If index.Unique AndAlso Not index.PrimaryKey Then
                            stringBuilder.Append("UNIQUE ")
                        End If

                        stringBuilder.AppendFormat(
                            "INDEX {0} ON {1} ({2}) ",
                            index.Name,
                            tablename,
                            String.Join(",", (From item In index.Columns Select s = item.ToString()).ToArray())
                        )

                        ' Primary takes precedence over the null options, because Jet accepts only
                        ' one WITH clause.
                        If index.PrimaryKey Then
                            stringBuilder.Append("WITH PRIMARY")
                        ElseIf index.IndexNulls.Contains(AllowNullsEnum.IndexNullsIgnore Or AllowNullsEnum.IndexNullsIgnoreAny) Then
                            stringBuilder.Append("WITH IGNORE NULL")
                        ElseIf index.IndexNulls = AllowNullsEnum.IndexNullsDisallow Then
                            stringBuilder.Append("WITH DISALLOW NULL")
                        End If

                        stringBuilder.Append(";")

                        cmd.CommandText = stringBuilder.ToString()
                        ' Index creation on a large table can take long, so the long-operation
                        ' timeout is used.
                        cmd.CommandTimeout = _LONG_OPERATION_COMMAND_TIMEOUT_
                        cmd.CommandType = CommandType.Text
                        cmd.Transaction = Me.m_Transaction

                        cmd.ExecuteNonQuery()
                    End Using

                    Me.Commit()

                Catch ex As Exception
                    Me.Rollback()
                    Throw
                End Try
            End Using
        End Sub
#End Region

#Region "Transaktionsverwaltung"
        ''' <summary>
        ''' Nested calls share one physical transaction. Only the call that finds no open
        ''' transaction starts one, at ReadUncommitted, and only if a connection exists.
        ''' </summary>
        Public Overrides Sub BeginTransaction()

            _IncrementTransactionCounter()
            If m_Transaction Is Nothing AndAlso Me.Connection IsNot Nothing Then
                m_Transaction = Me.Connection.BeginTransaction(IsolationLevel.ReadUncommitted)
            End If
            Me._BeginTransactions()

        End Sub

        ''' <summary>
        ''' Commits the physical transaction only when the nesting counter reaches zero; inner
        ''' commits just decrement it.
        ''' </summary>
        Public Overrides Sub Commit()
            _DecrementTransactionCounter()
            If m_Transaction IsNot Nothing And TrasactionCounter = 0 Then
                m_Transaction.Commit()
                m_Transaction = Nothing
            End If
            Me._CommitTransactions()
        End Sub

        ''' <summary>
        ''' Any rollback, nested or not, resets the counter and rolls back the whole physical
        ''' transaction.
        ''' </summary>
        Public Overrides Sub Rollback()
            _ResetTransactionCounter()
            If m_Transaction IsNot Nothing Then
                m_Transaction.Rollback()
                m_Transaction = Nothing
            End If
            Me._RollbackTransactions()
        End Sub

        Protected Overrides Sub SetTransactionIfNecessary(cmd As Global.System.Data.Common.DbCommand, bReadOP As Boolean)

            ' Commands on a different connection object, such as those from
            ' CreatConnectionCreator, are left without a transaction.
            If m_Transaction IsNot Nothing AndAlso Object.ReferenceEquals(cmd.Connection, m_Transaction.Connection) Then
                cmd.Transaction = m_Transaction
            End If

        End Sub
#End Region

        Protected Overrides ReadOnly Property ColumnProperties() As Dictionary(Of String, TableColumnProperties)
            Get
                Return _TableColumnProperties
            End Get
        End Property


        Protected Overrides Function HandleConnecionExceptions(ex As Exception) As Boolean

            ' The base handling runs first; the Jet-specific check applies only if the base did
            ' not handle the exception.
            Dim bRet As Boolean = MyBase.HandleConnecionExceptions(ex)

            If Not bRet Then

                Dim err As OleDbException = TryCast(ex, OleDbException)

                If err IsNot Nothing Then

                    If err.Errors IsNot Nothing AndAlso err.Errors.Count > 0 Then
                        ' Only the first entry of the OLE DB error collection is inspected.
                        If err.Errors(0).SQLState = "3343" Then
                            '
                            ' Database access denied or database need to be upgraded
                            ' wird benötigt für die Anmeldung von externen Pools (Client, siehe Hauptdatenbank)
                            '
                            ' kann in Zukunft entfernt werden, wenn Datenbank upgegraded

                            bRet = True

                        End If
                    End If

                End If

            End If

            Return bRet

        End Function

#Region "Health Info"
        ''' <summary>
        ''' Returns the result of the full health check, which includes the compact-error check.
        ''' Errors are logged and rethrown.
        ''' </summary>
        Public Function doctbl_isPrimaryKeyOK(token As Threading.CancellationToken) As Boolean Implements IDBHealthInfo.doctbl_isPrimaryKeyOK

            Dim bRet As Boolean = False

            _tracer.funcIn()

            Try
                bRet = doctbl_checkHealth(token)
            Catch ex As Exception
                _tracer.logErr(ex)
                Throw
            Finally
                _tracer.funcOut("PrimaryKey: {0}", bRet)
            End Try

            Return bRet

        End Function

        ''' <summary>
        ''' Maps each Nr that occurs more than once to its number of rows; for example, Nr 17 stored
        ''' three times yields 17 → 3 and adds 3 to the logged total. Errors are logged and not
        ''' rethrown, so callers may get an empty or partial dictionary.
        ''' </summary>
        Public Function doctbl_findDuplicates(token As Threading.CancellationToken) As Dictionary(Of Integer, Integer) Implements IDBHealthInfo.doctbl_findDuplicates

            Dim dret As New Dictionary(Of Integer, Integer)

            Try

                Dim bRet = False
                Dim recSum As Integer = 0
                _tracer.funcIn()

                Try

                    _tracer.logInfo("*** Start - Suchen nach Duplikaten...")

                    Dim sSQL As String = "SELECT Nr, COUNT(Nr) as Anzahl FROM tblelo_aktenarchiv GROUP BY Nr HAVING (COUNT(Nr) > 1)"

                    Using sqlConn As IConnectionCreator = CreatConnectionCreator()
                        Using cmd As IDbCommand = sqlConn.CreateCommand
                            cmd.CommandText = sSQL
                            cmd.CommandType = System.Data.CommandType.Text
                            cmd.CommandTimeout = Main.Settings.iCommandTimeout

                            Using rdr As IDataReader = cmd.ExecuteReader()

                                While rdr.Read()

                                    Dim recNr As Integer = rdr("Nr")
                                    Dim recAnzahl As Integer = rdr("Anzahl")

                                    dret.Add(recNr, recAnzahl)

                                    ' Total of all rows involved in duplicates; it is used only
                                    ' for the log message.
                                    recSum += recAnzahl

                                End While

                            End Using

                        End Using

                        _tracer.logInfo("{0} Duplikat/e (RecordIDs) mit insgesamt {1} Datensätzen gefunden.", dret.Count, recSum)

                    End Using
                Catch ex As Exception
                    Throw
                Finally
                    _tracer.logInfo("*** Ende - Suchen nach Duplikaten")
                End Try
                _tracer.funcOut("{0}", bRet)
            Catch ex As Exception
                _tracer.logErr(ex)
            End Try

            Return dret

        End Function

        ''' <summary>
        ''' Runs the compact-error check on the resolved database file first. The primary-key
        ''' inspection decides the result only when that check returns False.
        ''' </summary>
        Public Function doctbl_checkHealth(token As Threading.CancellationToken) As Boolean Implements IDBHealthInfo.doctbl_checkHealth

            Dim bRet As Boolean = False

            _tracer.funcIn()

            Try
                ' DB Name
                _tracer.logInfo("Active DB: {0}", Me.DatabaseName)

                Dim sFullDBPath As String = Me.GetDatabaseFullpath

                Dim jobCompact As New Maintainance.MDB.JetCompactDatabase(Me)

                bRet = jobCompact.checkMSysCompactError(sFullDBPath, SecurityToken, token, False)

                If Not bRet Then

                    bRet = isPrimaryKeyOK()

                Else
                    _tracer.logErr("MSysCompactError Table present!!!")
                End If

            Catch ex As Exception

                _tracer.logErr(ex)

                Throw

            Finally

                _tracer.funcOut("Result: {0}", bRet)

            End Try

            Return bRet

        End Function


        ''' <summary>
        ''' The first index of tblElo_AktenArchiv whose first column is "nr" (any case) decides the
        ''' result through its PrimaryKey flag. When no such index exists, or there are no indexes,
        ''' the result is False.
        ''' </summary>
        Friend Function isPrimaryKeyOK() As Boolean
            Dim bret As Boolean = False
            Dim indexes = GetTableIndexes("tblElo_AktenArchiv")
            If indexes Is Nothing OrElse indexes.Count = 0 Then
                bret = False
            Else
                For Each element As galvolin.bu.dms.Data.DataSources.SQL.Index In indexes
                    If element.Columns.FirstOrDefault().Name.ToLower().Equals("nr") Then
                        bret = element.PrimaryKey
                        Exit For
                    End If
                Next
            End If
            _tracer.logInfo("PrimaryKey: {0}", bret)
            Return bret
        End Function
#End Region

#Region "Fulltext Indexierung"
        ''' <summary>
        ''' Deletes the full-text database copy used by ReindexFulltext before the base reset, so
        ''' the next reindex builds a fresh copy.
        ''' </summary>
        Public Overrides Sub ResetFulltext()

            Dim sPath As String = System.IO.Path.Combine(DMSArchivPath, DataArchivRelativeSubDir)

            For Each dir As String In New String() {"aarchiv_ft.mdb"}
                galvolin.common.out.General.FileSystem.KillFile(System.IO.Path.Combine(sPath, dir), False)
            Next

            MyBase.ResetFulltext()

        End Sub
#End Region

        ''' <summary>
        ''' Jet connections here need no default credentials, so no token is supplied for normal or
        ''' admin use.
        ''' </summary>
        Friend Overrides Function GetDefaultSecurityToken() As Object
            Return Nothing
        End Function

        Friend Overrides Function GetDefaultAdminSecurityToken() As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds a Jet boolean expression that tests each set bit of lBitsMask. Bit n is isolated
        ''' by integer division by 2^n and then Mod 2. For example, mask 5 with field F and bIsSet
        ''' True gives "(IIf(F Mod 2=1,True,False)) AND (IIf((F\4) Mod 2=1,True,False))". A mask of
        ''' 0 yields an empty string.
        ''' </summary>
        Protected Overrides Function sSQL_CheckBit(sFieldName As String, lBitsMask As Integer, bIsSet As Boolean) As String

            Dim sb As New StringBuilder()
            Dim sField As String
            Dim lBit As Integer = 0
            Do While (Not lBitsMask = 0)
                If lBitsMask And 1 Then
                    If sb.Length > 0 Then sb.Append(" AND ")
                    ' Bit 0 needs no division, so the field is used directly.
                    If lBit = 0 Then
                        sField = sFieldName
                    Else
                        sField = "(" & sFieldName & "\" & CStr(2 ^ lBit) & ")"
                    End If
                    sb.Append("(IIf(" + sField + " Mod 2=" + If(bIsSet, "1", "0") + ",True,False))")
                End If
                lBit += 1
                ' Shifts the mask right by one bit; lBit keeps the matching bit position.
                lBitsMask \= 2
            Loop
            Return sb.ToString
        End Function

        Public Overrides Sub WriteConnectionDisconnect()

            MyBase.WriteConnectionDisconnect()

        End Sub
#Region "Datenbank arbeiten"

        ''' <summary>
        ''' An absolute DatabaseName is used as it is. A relative one is placed in the data
        ''' subdirectory of the archive path, which is how "aarchiv.mdb" and "aarchiv_ft.mdb" are
        ''' resolved.
        ''' </summary>
        Friend Overridable Function GetDatabaseFullpath() As String

            If IsPathAbsolute(Me.DatabaseName) Then
                Return DatabaseName
            Else
                Return DMSArchivPath.CombinePath(DataArchivRelativeSubDir).CombinePath(DatabaseName)
            End If

        End Function

        Public Overrides ReadOnly Property SupportsVertrauensStellung As Boolean
            Get
                Return False
            End Get
        End Property


#End Region

    End Class


End Namespace
