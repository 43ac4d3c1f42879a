' Reads and rebuilds SQL Server index definitions for a table, and copies a file's document, note
' and folder rows from this SQL source into another source of the same class, handing any other
' kind of target to the base class. Row copying runs through CopyDataTableTo: it counts the
' matching source rows, takes the target's multi-instance lock, streams rows through a reader, and
' raises RowToBeCopied for each row so an attached handler can skip it or cancel. Each surviving
' row is inserted with identity insert on, committing every 500 rows. The note and folder copies
' attach their own RowToBeCopied handler only for their run and always detach it in Finally. The
' folder copy stores its id list in _folderTextIDs before copying and passes the same list to the
' text table copy afterwards.
Imports System.Data.Common
Imports System.Dynamic
Imports System.Text
Imports System.Text.RegularExpressions
Imports talrevik.central.global.definitions.Audit
Imports talrevik.central.global.definitions.RAFileSystem
Imports talrevik.central.routines
Imports galvolin.bu.dms.Exceptions

Namespace Data.DataSources

    Partial Friend Class DMSDocumentSource_SQL
        Inherits DMSDocumentDataSourceBase
        Implements Protocol.IProtocolEvents
        Implements IDataSourceVB6Bridge
        Implements IAkteChangeInfo


        ''' <summary>
        ''' Builds index definitions in two steps: column membership comes from the provider's
        ''' IndexColumns schema, and the primary key, unique and clustered flags come from
        ''' sys.indexes, matched by index name. An index with no matching sys.indexes row keeps the
        ''' default flag values of SQL.Index.
        ''' </summary>
        Protected Friend Overridable Function GetTableIndexes(tableName As String) As IEnumerable(Of SQL.Index)
            Using creator = CreatConnectionCreator()
                ' The restriction array is catalog, schema, table; the Nothing entries leave
                ' catalog and schema unfiltered, so only the table name narrows the result.
                Dim colInfos = creator.Connection.GetSchema("IndexColumns", New String() {Nothing, Nothing, tableName})
                ' Groups column rows by constraint name, so rows (IX_A, col1), (IX_A, col2),
                ' (PK_T, id) become two entries: IX_A with col1 and col2, and PK_T with id.
                Dim idxTuples = From row In colInfos Select ColumnName = row.Field(Of String)("column_name"), row Order By row.Field(Of String)("constraint_name") Group By IndexName = row.Field(Of String)("constraint_name") Into Columns = Group

                Dim uuu As New DataTable
                Using cmdText = creator.CreateCommand()

                    ' Each index name is wrapped in single quotes with embedded quotes doubled,
                    ' and the database name has ] doubled inside its brackets, so names containing
                    ' these characters still form valid SQL.
                    cmdText.CommandText = String.Format("SELECT [name], [index_id], [is_unique] ,[is_primary_key] FROM [{1}].[sys].[indexes] where name in ({0})", String.Join(","c, idxTuples.Select(Function(item) "'" & If(item.IndexName, "").Replace("'", "''") & "'").ToArray), If(DatabaseName, "").Replace("]", "]]"))

                    cmdText.CommandType = CommandType.Text
                    cmdText.CommandTimeout = Main.Settings.iCommandTimeout


                    Using da = DBProviderFactory.CreateDataAdapter
                        da.SelectCommand = cmdText
                        da.Fill(uuu)
                    End Using

                    Dim result As New HashSet(Of SQL.Index)
                    For Each oldIndexInfo In idxTuples
                        Dim newIndex As New SQL.Index With {.Name = oldIndexInfo.IndexName}
                        newIndex.Columns = From a In oldIndexInfo.Columns Select New SQL.IndexColumn With {.Name = a.ColumnName}
                        ' Takes the first sys.indexes row whose name equals the grouped constraint
                        ' name.
                        Dim IndexInfoWithTypeInfo = (From row In uuu Where row.Field(Of String)("name") = newIndex.Name).FirstOrDefault
                        If IndexInfoWithTypeInfo IsNot Nothing Then
                            newIndex.PrimaryKey = IndexInfoWithTypeInfo.Field(Of Boolean)("is_primary_key")
                            newIndex.Unique = IndexInfoWithTypeInfo.Field(Of Boolean)("is_unique")
                            ' In SQL Server the clustered index of a table always has index_id 1,
                            ' so that id alone decides Clustered.
                            newIndex.Clustered = IndexInfoWithTypeInfo.Field(Of Integer)("index_id").Equals(1)
                        End If
                        result.Add(newIndex)
                    Next
                    Return result
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Drops the named index inside its own transaction on an exclusive write connection. Any
        ''' failure rolls the transaction back and rethrows, and the Finally disconnects in every
        ''' case.
        ''' </summary>
        Protected Friend Overridable Sub DeleteTableIndex(tablename As String, index As SQL.Index)
            Using conn = OpenConnection(Nothing, ConnectionOpenMode.ExclusiveWrite)
                Try
                    Using tran = conn.BeginTransaction()
                        Try

                            Using cmd = conn.CreateCommand()

                                ' Index and table names are bracketed with ] doubled, so a name
                                ' such as a]b becomes [a]]b].
                                cmd.CommandText = String.Format("DROP INDEX [{0}] ON [{1}];", If(index.Name, "").Replace("]", "]]"), If(tablename, "").Replace("]", "]]"))
                                cmd.CommandTimeout = _LONG_OPERATION_COMMAND_TIMEOUT_
                                cmd.CommandType = CommandType.Text
                                cmd.Transaction = tran
                                cmd.ExecuteNonQuery()

                            End Using
                            tran.Commit()
                        Catch ex As Exception
                            tran.Rollback()
                            Throw
                        End Try
                    End Using
                Finally
                    Disconnect(conn)
                End Try

            End Using
        End Sub


        ''' <summary>
        ''' Turns a SQL.Index into one DDL statement and runs it on an exclusive write connection
        ''' without a transaction. The connection is disconnected in Finally. Column text comes from
        ''' each column's ToString.
        ''' </summary>
        Protected Friend Overridable Sub CreateTableIndex(tablename As String, index As SQL.Index)

            Using conn = OpenConnection(Nothing, ConnectionOpenMode.ExclusiveWrite)
                Try
                    Using cmd = conn.CreateCommand()
                        Dim CreateIndexCommand As New Text.StringBuilder
                        Dim Clustered = If(index.Clustered, "CLUSTERED ", "NONCLUSTERED ")
                        Dim ColumnNames = String.Join(","c, index.Columns.Select(Function(item) item.ToString()).ToArray)
                        ' A primary key becomes an ALTER TABLE ... ADD CONSTRAINT, and its Unique
                        ' flag is not used. Every other index becomes CREATE [UNIQUE] INDEX.
                        If index.PrimaryKey Then
                            'nur primary key

                            CreateIndexCommand.AppendFormat("ALTER TABLE {0} ADD CONSTRAINT [{1}] PRIMARY KEY {2} ({3})", tablename, If(index.Name, "").Replace("]", "]]"), Clustered, ColumnNames)
                        Else
                            CreateIndexCommand.Append("CREATE ")

                            If index.Unique Then
                                CreateIndexCommand.Append("UNIQUE ")
                            End If

                            ' Placeholder {3} comes first, so index IX_A, unique and not
                            ' clustered, on table T with columns a,b yields "CREATE UNIQUE
                            ' NONCLUSTERED  INDEX IX_A ON T (a,b);". The double space comes from
                            ' the trailing space in Clustered.
                            CreateIndexCommand.AppendFormat("{3} INDEX {0} ON {1} ({2});", index.Name, tablename, ColumnNames, Clustered)
                        End If

                        cmd.CommandText = CreateIndexCommand.ToString()
                        cmd.CommandTimeout = _LONG_OPERATION_COMMAND_TIMEOUT_
                        cmd.CommandType = CommandType.Text

                        cmd.ExecuteNonQuery()
                    End Using

                Finally
                    Disconnect(conn)
                End Try

            End Using

        End Sub


        ''' <summary>
        ''' Only a DMSDocumentSource_SQL target gets the direct record copy followed by file
        ''' verification. Any other target uses the base implementation.
        ''' </summary>
        Protected Overrides Function CopyDocumentsToTargetDataSource_CopyDocumentsTo(targetDataSource As DMSDocumentDataSourceBase, akte As Aktennummer, copyDocumentFilesToo As Boolean, FilesNotFound As LinkedList(Of String)) As IEnumerable(Of DMSDocumentFields)
            Dim target = TryCast(targetDataSource, DMSDocumentSource_SQL)

            If target IsNot Nothing Then
                Dim docs = _CopyDocumentsToTargetDataSource_CopyDocumentRecordsOnly(akte, target)
                _CopyDocumentsToTargetDataSource_VerifyDocumentFiles(targetDataSource, copyDocumentFilesToo, FilesNotFound, docs)
                Return docs
            Else
                Return MyBase.CopyDocumentsToTargetDataSource_CopyDocumentsTo(targetDataSource, akte, copyDocumentFilesToo, FilesNotFound)
            End If
        End Function

        Friend Overrides Sub CopyDocumentsToTargetDataSource_CopyVerfNotizTo(targetDataSource As DMSDocumentDataSourceBase, documents As IEnumerable(Of DMSDocumentFields), FilesNotFound As LinkedList(Of String))
            Dim target = TryCast(targetDataSource, DMSDocumentSource_SQL)

            If target IsNot Nothing Then
                ' OnRowToBeCopied_ForVerfNote sees every row that CopyDataTableTo reads until the
                ' Finally removes it, even if the copy throws.
                AddHandler RowToBeCopied, AddressOf OnRowToBeCopied_ForVerfNote


                Try
                    Dim e2 As ProgressEventArgs
                    ' Inside the initializer, .ProgressMin refers to the new object's own
                    ' property, so the count starts there and rises by one per document up to the
                    ' document count.
                    e2 = New ProgressEventArgs With {.InfoText = "Verfügungen und Notizen werden kopiert", .ProgressCurrent = .ProgressMin, .ProgressMax = documents.Count}
                    For Each doc In documents
                        e2.ProgressCurrent += 1
                        e2.DMSDocumentFields = doc


                        OnProgress(e2)
                        ' Progress is raised before each document's copy, so a cancel stops before
                        ' that document. Earlier documents stay committed because each one has its
                        ' own transaction.
                        If e2.Cancel Then Throw New OperationCanceledException("Kopieren der Verfügungen und Notizen wurde unterbrochen")

                        ' One parameter object is reused, and only its value changes to the
                        ' current document's RecordID.
                        Dim p = New CommandBuilder.CommandParameter("DokumentID", 0)

                        Using New WriteConnection(target)
                            target.BeginTransaction()
                            Try
                                p.Value = doc.RecordID
                                CopyDataTableTo(target, "tblElo_Verfuegt", {p})
                                target.Commit()
                            Catch ex As Exception
                                ' A failing rollback is only logged, so the original copy
                                ' exception is what gets rethrown.
                                Try
                                    target.Rollback()
                                Catch inner As Exception
                                    Tracer.logErr(inner)
                                End Try
                                Tracer.logErr(ex)
                                Throw
                            End Try
                        End Using

                    Next
                Finally
                    RemoveHandler RowToBeCopied, AddressOf OnRowToBeCopied_ForVerfNote
                End Try
            Else
                Call MyBase.CopyDocumentsToTargetDataSource_CopyVerfNotizTo(targetDataSource, documents, FilesNotFound)
            End If

        End Sub

        ''' <summary>
        ''' Copies every folder row below the file's root into the target, then copies the text
        ''' table entries for the ids collected in lVerwendeteFields.
        ''' </summary>
        Friend Overrides Sub CopyDocumentsToTargetDataSource_CopyFoldersTo(targetDataSource As DMSDocumentDataSourceBase, akte As Aktennummer)
            Dim targetDB = TryCast(targetDataSource, DMSDocumentSource_SQL)
            Dim chunk = 0
            If targetDB IsNot Nothing Then

                Dim ePro As New ProgressEventArgs With {.InfoText = "Unterordnerdatensätze werden kopiert", .DMSDocumentFields = New DMSDocumentFields With {.Akte = akte}}
                Dim idNode As DMSDocumentFolder
                idNode = New DMSDocumentFolder(akte)
                ' Flattens the folder tree depth-wise. Returning Nothing for a folder without
                ' children ends recursion there, and the Where drops those Nothing entries. The
                ' query is lazy, so it is evaluated again for Count and again for the loop.
                Dim loTargetNodes As IEnumerable(Of DMSDocumentFolder) = idNode.GetChildren(Me).Flatten(Function(a) As IEnumerable(Of DMSDocumentFolder)
                                                                                                             Return If(a?.GetChildren(Me).IsNullOrEmpty(), Nothing, a?.GetChildren(Me))
                                                                                                         End Function).Where(Function(item) item IsNot Nothing)
                Dim lVerwendeteFields As New List(Of Integer)
                ' The field and the local list are the same object, so entries added through
                ' _folderTextIDs during the copy are what the text table copy receives.
                _folderTextIDs = lVerwendeteFields
                Dim paramIDNode As New CommandBuilder.CommandParameter("IDNode", 0)

                AddHandler RowToBeCopied, AddressOf OnRowToBeCopied_ForFolders

                ePro.ProgressMax = loTargetNodes.Count
                ePro.ProgressCurrent = 0
                Try
                    chunk = 0
                    Using New WriteConnection(targetDB)

                        targetDB.BeginTransaction()
                        ' Reuses the idNode variable declared above as the loop variable.
                        For Each idNode In loTargetNodes
                            ePro.ProgressCurrent += 1
                            OnProgress(ePro)
                            If ePro.Cancel Then Throw New OperationCanceledException("Kopieren der Unterordnerdatensätze wurde unterbrochen")
                            paramIDNode.Value = idNode.ID

                            ' CopyDataTableTo returns the number of rows it tried to insert for
                            ' this folder, so chunk counts rows, not folders.
                            Dim subTotal = CopyDataTableTo(targetDB, "tblElo_TreeNodes", {paramIDNode})
                            chunk += subTotal


                            ' Commits once more than 500 rows have built up. Folders yielding 300
                            ' and then 250 rows reach 550, which commits and resets chunk to 0.
                            If chunk > 500 Then
                                chunk = 0
                                targetDB.Commit()
                                targetDB.BeginTransaction()
                            End If


                        Next
                        ' Commits whatever remains after the last chunk.
                        targetDB.Commit()

                    End Using

                Finally
                    RemoveHandler RowToBeCopied, AddressOf OnRowToBeCopied_ForFolders
                End Try
                ' Unterordner wurden kopiert.
                _CopyDocumentsToTargetDataSource_CopyTexttableTo(targetDB, akte, lVerwendeteFields)

            Else

                MyBase.CopyDocumentsToTargetDataSource_CopyFoldersTo(targetDataSource, akte)
            End If

        End Sub


        ''' <summary>
        ''' Copies the rows of one table that match all where parameters into dsTarget and returns
        ''' how many were not skipped by a RowToBeCopied handler. A row whose insert fails is still
        ''' counted: the error is reported through FireOnInternalException and logged, and copying
        ''' continues.
        ''' </summary>
        Friend Function CopyDataTableTo(dsTarget As DMSDocumentSource_SQL, tablename As String, ParamArray whereparameters() As CommandBuilder.CommandParameter) As Integer
            Tracer.funcIn("{0} WHERE {1}", New Object() {tablename, String.Join(" AND ", whereparameters.Select(Function(item) item.ToString()).ToArray)})

            Dim Count As Integer = 0
            Using RC = CreatConnectionCreator()

                Dim re As New ReaderEventArgs
                Using selFieldsSource = CommandBuilder.CreateSelectCommand(RC.Connection, tablename, {"COUNT(*)"}, whereparameters, 0, "", False)
                    ' The COUNT(*) result becomes ProgressMax, so handlers can report progress
                    ' against the total.
                    re.ProgressMax = CType(selFieldsSource.ExecuteScalar(), Integer)
                End Using

                Tracer.logInfo(String.Format("Count records={0}", re.ProgressMax))

                ' Forwards the target lock's waiting notifications to this source's
                ' OnWaitingForLock only while this copy runs.
                AddHandler dsTarget.SystemLock.WaitingForLock, AddressOf Me.OnWaitingForLock
                Try


                    ' If the multi-instance lock cannot be set, nothing is copied and a
                    ' RADMSException is thrown.
                    If dsTarget.SystemLock.SetMultiInstanceLock Then

                        Using selFieldsSource = CommandBuilder.CreateSelectCommand(RC.Connection, tablename, Nothing, whereparameters, 0, "", False) '<= im sinne einer guten Performance!
                            Using r = selFieldsSource.ExecuteReader()
                                re.Reader = r

                                Using New WriteConnection(dsTarget)
                                    ' Identity insert stays on for the whole copy so source
                                    ' identity values are written as-is. The Finally turns it off
                                    ' again whether the copy succeeds or fails.
                                    dsTarget.SetIdentityInsert(tablename, True)

                                    dsTarget.BeginTransaction()
                                    Try
                                        While r.Read
                                            re.ProgressCurrent += 1

                                            ' Reset before each event so a skip set for one row
                                            ' does not carry over to the next.
                                            re.SkipCurrentItem = False
                                            RaiseEvent RowToBeCopied(Me, re)
                                            If re.Cancel Then Throw New OperationCanceledException(String.Format("Kopieren der Tabelle ""{0}"" wurde unterbrochen", tablename))
                                            If Not re.SkipCurrentItem Then

                                                Count += 1
                                                ' Parameter values are taken from the current reader
                                                ' row for this table in the target.
                                                Dim parms = DataReaderValuesToParameter(dsTarget, tablename, r).ToArray
                                                Using insert = dsTarget.CreateInsertCommand(tablename, parms)

                                                    Try
                                                        insert.ExecuteNonQuery()
                                                    Catch oce As OperationCanceledException
                                                        Throw
                                                    Catch ex As Exception
                                                        Dim allParams = String.Join(", ", parms.Select(Function(item) item.ToString()).ToArray)

                                                        FireOnInternalException(New ExceptionEventArgs(New galvolin.common.contracts.Exceptions.RADMSException(String.Format("Fehler beim Einfügen eines Datensatzes in die Tabelle {0} Parameter: {1}", tablename, allParams), ex)))
                                                        Tracer.logErr(ex)
                                                    End Try


                                                End Using
                                                ' Commits after every 500th counted row. With 1200
                                                ' rows and none skipped, commits fall after rows 500
                                                ' and 1000, and the final commit covers the last
                                                ' 200.
                                                If Count Mod 500 = 0 Then
                                                    dsTarget.Commit()
                                                    dsTarget.BeginTransaction()
                                                End If
                                            End If

                                        End While
                                        dsTarget.Commit()

                                    Catch ex As Exception
                                        Try
                                            dsTarget.Rollback()
                                        Catch inner As Exception
                                            Tracer.logErr(inner)
                                        End Try
                                        Tracer.logErr(ex)
                                        Throw
                                    Finally
                                        dsTarget.SetIdentityInsert(tablename, False)
                                    End Try
                                End Using
                                r.Close()
                            End Using
                        End Using

                    Else
                        Throw New galvolin.common.contracts.Exceptions.RADMSException("Die Exklusivsperre konnte nicht gesetzt werden")
                    End If


                Finally
                    RemoveHandler dsTarget.SystemLock.WaitingForLock, AddressOf Me.OnWaitingForLock
                End Try

            End Using
            Return Count
        End Function

        ''' <summary>
        ''' Returns the number of rows in the table that match all where parameters, using its own
        ''' connection.
        ''' </summary>
        Friend Function GetRowCount(tablename As String, whereparameters() As CommandBuilder.CommandParameter) As Integer
            Tracer.funcIn(tablename, New Object() {String.Join(" AND ", whereparameters.Select(Function(item) item.ToString()).ToArray)})

            Dim Count As Integer = 0
            Using RC = CreatConnectionCreator()
                Using selFieldsSource = CommandBuilder.CreateSelectCommand(RC.Connection, tablename, {"COUNT(*)"}, whereparameters, 0, "", False)

                    Return CType(selFieldsSource.ExecuteScalar(), Integer)
                End Using
            End Using
        End Function


    End Class

End Namespace
