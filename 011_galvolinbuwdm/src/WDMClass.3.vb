' Holds the WDMClass operations that change mask records, delete masks, and create pool databases
' and supplement databases. Each operation has a file-based path and an SQL path, chosen by mbSQL.
' In file mode a mask row is stored in both the root database and its pool's database, so both
' copies are changed under two separate transactions that commit together. In SQL mode only the
' root connection is used. Throughout, msDBName names the database in use and is reset to empty
' afterwards, vLastWrite is refreshed after a successful write, and the cached mask list is either
' patched or reloaded.
Imports System.IO
Imports galvolin.bu.stammdaten
Imports System.Data.SqlClient
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.out.General
Imports galvolin.common.ramain

Partial Public Class WDMClass

#Region "Vars"
#End Region
#Region "Classes"
#End Region

#Region "Stammdaten"
#End Region

#Region "Events"
#End Region


    ''' <summary>
    ''' Writes only the mask fields whose arguments are not Nothing, into both the root and the pool
    ''' copy of the mask row, and then copies the same values into the cached WDMMaskenClass.
    ''' Returns True only after both commits have run. If the row is missing in either database, or
    ''' any step inside the inner Try fails, both transactions are rolled back and False is
    ''' returned. Example: passing only lStatus = 3 sets lStatus in both rows and leaves MaskenGUID,
    ''' sPublisher and LastChanged unchanged.
    ''' </summary>
    Friend Function WriteMaskenFields(ByVal lMaskenId As Integer, Optional ByVal MaskenGUID As Object = Nothing, Optional ByVal lStatus As Object = Nothing, Optional ByVal sPublisher As Object = Nothing, Optional ByVal LastChanged As Object = Nothing) As Boolean
        If Not IsNothing(MaskenGUID) Then
            ' Converts MaskenGUID to a Guid before any database work, so both paths receive a real
            ' Guid. Any object whose text parses as a GUID is accepted. The later
            ' CType(MaskenGUID, Guid) for the cache depends on this conversion. Because this line
            ' sits outside the Try, a value that cannot be parsed throws straight to the caller.
            MaskenGUID = New Guid(MaskenGUID.ToString)
        End If
        ' In SQL mode the whole update is handed to the single-database variant.
        If mbSQL Then
            Return WriteMaskenFields_SQL(lMaskenId, MaskenGUID, lStatus, sPublisher, LastChanged)
        End If
        '----- <DoNotTrace>
        Try
            Dim nPoolId As Integer
            msDBName = String.Empty
            ' Stays False unless both commits below are reached.
            WriteMaskenFields = False
            CheckInit()
            msDBName = RootDBName
            Using dbMasken As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                ' Loads the root copy of the mask row. The helper exposes a Transaction that this
                ' method must commit or roll back itself on every path.
                Using RS As New WDMClass._DataTableHelper(_DataProvider, dbMasken, "SELECT * FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & lMaskenId)
                    If RS.DataTable.Rows.Count > 0 Then
                        ' The pool id stored on the root row decides which pool database holds the
                        ' second copy of the mask.
                        nPoolId = CInt(RS.DataTable.Rows(0)("lPoolId"))
                        ' msDBName is switched to the pool database's name from the default
                        ' indexer while the pool copy is being read and written.
                        msDBName = Me(nPoolId, 0)
                        Using dbPool As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(nPoolId), False)
                            ' Loads the pool copy of the same mask id, using the pool's own
                            ' connection string.
                            Using RSMasken As New WDMClass._DataTableHelper(_DataProvider, dbPool, "SELECT * FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & lMaskenId)
                                If RSMasken.DataTable.Rows.Count > 0 Then

                                    Try
                                        If Not IsNothing(MaskenGUID) Then
                                            RS.DataTable.Rows(0)("MaskenGUID") = MaskenGUID
                                            RSMasken.DataTable.Rows(0)("MaskenGUID") = MaskenGUID
                                        End If

                                        If Not IsNothing(lStatus) Then
                                            ' The status is written to both copies as Long. The
                                            ' cache below takes it as Integer.
                                            RS.DataTable.Rows(0)("lStatus") = CLng(lStatus)
                                            RSMasken.DataTable.Rows(0)("lStatus") = CLng(lStatus)
                                        End If

                                        If Not IsNothing(sPublisher) Then
                                            RS.DataTable.Rows(0)("sPublisher") = CStr(sPublisher)
                                            RSMasken.DataTable.Rows(0)("sPublisher") = CStr(sPublisher)
                                        End If

                                        If Not IsNothing(LastChanged) Then
                                            RS.DataTable.Rows(0)("LastChanged") = LastChanged
                                            RSMasken.DataTable.Rows(0)("LastChanged") = LastChanged
                                        End If

                                        ' The pool row is saved first. msDBName is then set back
                                        ' to the root name before the root row is saved.
                                        RSMasken.UpdateDataTable()

                                        msDBName = RootDBName
                                        RS.UpdateDataTable()

                                        ' Each database gets its info-table timestamp inside its
                                        ' own transaction, so the stamp commits or rolls back
                                        ' together with the changed row.
                                        _DataProvider.WriteInfoTable(dbPool, RSMasken.Transaction, Nothing, Now(), Nothing)
                                        _DataProvider.WriteInfoTable(dbMasken, RS.Transaction, Nothing, Now(), Nothing)
                                        ' Commit order is pool first, then root.
                                        RSMasken.Transaction.Commit()
                                        RS.Transaction.Commit()

                                        msDBName = String.Empty

                                        WriteMaskenFields = True

                                        ' If the mask is already cached, it is patched in place.
                                        ' The GUID is stored in "B" format, which is the
                                        ' hyphenated form wrapped in curly braces. If the mask is
                                        ' not cached, the whole list is reloaded instead.
                                        Dim WMasken As WDMMaskenClass = Masken(lMaskenId)

                                        If Not WMasken Is Nothing Then
                                            If Not IsNothing(MaskenGUID) Then
                                                WMasken.MaskenGUID = CType(MaskenGUID, Guid).ToString("B")
                                            End If
                                            If Not IsNothing(lStatus) Then
                                                WMasken.Status = CInt(lStatus)
                                            End If
                                            If Not IsNothing(sPublisher) Then
                                                WMasken.Publisher = CStr(sPublisher)
                                            End If
                                            If Not IsNothing(LastChanged) Then
                                                WMasken.LastChanged = LastChanged
                                            End If
                                        Else
                                            RefreshMaskenList(True)
                                        End If
                                    Catch ex As Exception
                                        ' Rolls back both sides when an update inside the inner
                                        ' Try fails. The function then returns False without
                                        ' rethrowing.
                                        RSMasken.Transaction.Rollback()
                                        RS.Transaction.Rollback()
                                    End Try
                                Else
                                    ' The mask exists in root but not in its pool database, so
                                    ' neither copy is changed and False is returned.
                                    RSMasken.Transaction.Rollback()
                                    RS.Transaction.Rollback()
                                End If
                            End Using
                        End Using
                        ' vLastWrite is reloaded from the root database whenever the root row was
                        ' found, whether the pool write succeeded or not.
                        vLastWrite = _DataProvider.GetLastWrite(RootDBName)

                    Else
                        ' The mask id is not in the root table. Only the root helper's transaction
                        ' exists at this point, so only that one is rolled back.
                        RS.Transaction.Rollback()
                    End If
                End Using
            End Using

        Catch ex As Exception
            ' Errors outside the inner Try, such as a failed connection or lookup, are logged and
            ' passed to ThrowException. The Finally block then clears msDBName.
            _Tracer.LogErr(ex)
            ThrowException(ex, NameOf(WriteMaskenFields), Nothing)
        Finally
            msDBName = String.Empty
        End Try
        '----- </DoNotTrace>
    End Function

    ''' <summary>
    ''' SQL-mode counterpart that changes only the root Masken table under one transaction, then
    ''' patches the cache in the same way. If no row matches lMaskenId, nothing is written and False
    ''' is returned.
    ''' </summary>
    Private Function WriteMaskenFields_SQL(ByVal lMaskenId As Integer, Optional ByVal MaskenGUID As Object = Nothing, Optional ByVal lStatus As Object = Nothing, Optional ByVal sPublisher As Object = Nothing, Optional ByVal LastChanged As Object = Nothing) As Boolean

        msDBName = String.Empty
        WriteMaskenFields_SQL = False
        Try
            CheckInit()
            msDBName = RootDBName
            Using dbMasken As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                Using RS As New WDMClass._DataTableHelper(_DataProvider, dbMasken, "SELECT * FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & lMaskenId)
                    If RS.DataTable.Rows.Count > 0 Then
                        Try
                            Dim nPoolId As Integer = CInt(RS.DataTable.Rows(0)("lPoolId"))

                            If Not IsNothing(MaskenGUID) Then
                                RS.DataTable.Rows(0)("MaskenGUID") = MaskenGUID
                            End If
                            If Not IsNothing(lStatus) Then
                                ' In this mode the status is written as Integer.
                                RS.DataTable.Rows(0)("lStatus") = CInt(lStatus)
                            End If
                            If Not IsNothing(sPublisher) Then
                                RS.DataTable.Rows(0)("sPublisher") = CStr(sPublisher)
                            End If
                            If Not IsNothing(LastChanged) Then
                                RS.DataTable.Rows(0)("LastChanged") = LastChanged
                            End If

                            RS.UpdateDataTable()

                            ' The info-table timestamp is written in the same transaction as the
                            ' row change, right before the commit.
                            _DataProvider.WriteInfoTable(dbMasken, RS.Transaction, Nothing, Now(), Nothing)
                            RS.Transaction.Commit()
                            msDBName = String.Empty
                            WriteMaskenFields_SQL = True
                            Dim WMasken As WDMMaskenClass = Masken(lMaskenId)
                            If Not WMasken Is Nothing Then
                                If Not IsNothing(MaskenGUID) Then
                                    WMasken.MaskenGUID = CType(MaskenGUID, Guid).ToString("B")
                                End If
                                If Not IsNothing(lStatus) Then
                                    WMasken.Status = CInt(lStatus)
                                End If
                                If Not IsNothing(sPublisher) Then
                                    WMasken.Publisher = CStr(sPublisher)
                                End If
                                If Not IsNothing(LastChanged) Then
                                    WMasken.LastChanged = LastChanged
                                End If
                            Else
                                RefreshMaskenList(True)
                            End If
                            ' The last-write time is taken from the local clock here, not read
                            ' back from the database.
                            vLastWrite = Now
                            msDBName = String.Empty
                        Catch ex As Exception
                            ' The root transaction is rolled back before the error is passed on.
                            ' The outer handler then logs it.
                            RS.Transaction.Rollback()
                            ThrowException(ex, NameOf(WriteMaskenFields_SQL), Nothing)
                        Finally
                            msDBName = String.Empty
                        End Try
                    End If
                End Using
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, NameOf(WriteMaskenFields_SQL), Nothing)
        End Try
    End Function

#Region "AdminDeleteMaske()"
    ''' <summary>
    ''' Only available in administration mode; otherwise Err.Raise throws error 416. Without a
    ''' licence it returns False and deletes nothing.
    ''' </summary>
    Public Function AdminDeleteMaske(ByVal lMaskenId As Integer) As Boolean
        If Not gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminDeleteMaske steht nur im Administrationsmodus zur Verfügung.")
            Return False
        ElseIf Not mbLicence Then
            Return False
        End If

        Return DeleteMaske(lMaskenId)
    End Function
#End Region

#Region "DeleteMaske(ByVal lMaskenId As Integer) As Boolean"
    ''' <summary>
    ''' Deletes a mask from the root database and from its pool database, and removes its id from
    ''' the variable usage strings in the pool. Subscribers to QueryDeleteMaske may set Cancel to
    ''' True to stop the deletion. An unknown id shows a message box and returns False.
    ''' </summary>
    Friend Function DeleteMaske(ByVal lMaskenId As Integer) As Boolean

        If mbSQL Then
            Return DeleteMaske_SQL(lMaskenId)
        End If
        '----- <DoNotTrace>
        msDBName = String.Empty
        Try
            CheckInit()
            DeleteMaske = False
            ' These flags record which transactions are still open. The Catch block then rolls
            ' back only transactions that have not yet committed. For example, if the pool commit
            ' succeeds and the root commit fails, only root is rolled back.
            Dim bTLcl = False
            Dim bTRoot = False

            ' The mask list is reloaded first so that the lookup by id sees masks other sessions
            ' may have added.
            RefreshMaskenList(False)

            Dim Maske As WDMMaskenClass = Masken(lMaskenId)
            If Maske Is Nothing Then
                MsgBox("Eine Maske mit der MaskenId " & lMaskenId & " existiert nicht.")
            Else
                Dim Cancel As Boolean = False
                RaiseEvent QueryDeleteMaske(Maske.Name, Cancel)
                If Cancel Then
                    Return False
                End If
                msDBName = RootDBName
                Using dbRoot As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    ' Both connections and both transactions are opened before any delete, so
                    ' either side can still be rolled back if the other fails.
                    Using dbLocal As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(Maske.PoolId), False)
                        Using trnRoot = dbRoot.BeginTransaction()
                            bTRoot = True

                            Using trnLocal = dbLocal.BeginTransaction()
                                bTLcl = True

                                Try
                                    ' Aus Root-DB-Masken löschen
                                    _DeleteMaske_DeleteMaske(lMaskenId, dbRoot, trnRoot)

                                    ' Aus DB des zuständigen Pools löschen
                                    msDBName = Me(Maske.PoolId, 0)

                                    ' The second delete runs against the pool database, with
                                    ' msDBName already pointing at it.
                                    _DeleteMaske_DeleteMaske(lMaskenId, dbLocal, trnLocal)

                                    ' Variable usage is rewritten only in the pool database, where
                                    ' the variables table for this pool is changed.
                                    _DeleteMaske_UpdateVars(lMaskenId, dbLocal, trnLocal)

                                    _DataProvider.WriteInfoTable(dbLocal, trnLocal, Nothing, Now(), Nothing)

                                    msDBName = RootDBName

                                    _DataProvider.WriteInfoTable(dbRoot, trnRoot, Nothing, Now(), Nothing)

                                    ' The pool commits before root, matching the order used by
                                    ' WriteMaskenFields.
                                    trnLocal.Commit()
                                    bTLcl = False

                                    trnRoot.Commit()
                                    bTRoot = False

                                    msDBName = String.Empty

                                    ' The cache is reloaded rather than patched, so the deleted
                                    ' mask disappears from it.
                                    RefreshMaskenList(True)
                                    vLastWrite = _DataProvider.GetLastWrite(RootDBName)

                                    DeleteMaske = True
                                Catch ex As Exception
                                    If bTLcl Then
                                        bTLcl = False
                                        trnLocal.Rollback()
                                    End If
                                    If bTRoot Then
                                        bTRoot = False
                                        trnRoot.Rollback()
                                    End If
                                    ThrowException(ex, NameOf(DeleteMaske), Nothing)
                                Finally
                                    msDBName = String.Empty
                                End Try
                            End Using
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, NameOf(DeleteMaske), Nothing)
        End Try
        '----- </DoNotTrace>
    End Function
#End Region

    ''' <summary>
    ''' Removes one mask id from the sUsed column of every variable row in the current pool that
    ''' references it. With lMaskenId = 42, the filter matches any sUsed containing "&lt;42&gt;".
    ''' Each matching row's sUsed is replaced by GetUsedString(42, oldValue, False). All matching
    ''' rows are read into an array first, so the reader is finished before the updates run on the
    ''' same connection.
    ''' </summary>
    Private Sub _DeleteMaske_UpdateVars(ByVal lMaskenId As Integer, ByVal connection As System.Data.Common.DbConnection, ByVal transaction As System.Data.Common.DbTransaction)
        Dim query = "[sUsed] LIKE '%<{0}>%'"
        Dim filter = _CreateWhereCommandParameterList(Daten.PoolID, False)
        Dim selection = {"sUsed", "sName"}
        Dim rows As DataRow()
        ' Alle TabellenVariablen auflisten
        Using cmd = Helper.CommandBuilder.CreateSelectCommand(connection, _DataProvider.TBLVARS, selection, filter,
                                                              String.Format(query, lMaskenId), False)
            ' The select joins the caller's open transaction. It therefore runs on the same
            ' connection that holds the uncommitted delete.
            cmd.Transaction = transaction
            Using adp = _DataProvider.DBProviderFactory.CreateDataAdapter()
                adp.SelectCommand = cmd
                Dim tbl As New DataTable
                adp.Fill(tbl)
                rows = (From row As DataRow In tbl.Rows).ToArray
            End Using
        End Using

        ' TabellenVariablen updaten
        For Each row As DataRow In rows
            ' The filter is rebuilt on each pass because Add changes the list. Reusing one list
            ' would pile up an extra sName condition for every row.
            filter = _CreateWhereCommandParameterList(Daten.PoolID, False)
            filter.Add(New Helper.CommandParameter("sName", CStr(row("sName"))))
            ' Only sUsed is updated. sName together with the pool filter picks out the single
            ' variable row.
            Dim parameters = {New Helper.CommandParameter("sUsed", GetUsedString(lMaskenId, row("sUsed").ToString, False))}
            Using cmd = Helper.CommandBuilder.CreateUpdateCommand(connection, transaction, _DataProvider.TBLVARS, parameters, filter, "")
                cmd.ExecuteNonQuery()
            End Using
        Next

    End Sub

    ''' <summary>
    ''' Deletes every Masken row with this id on the given connection inside the given transaction.
    ''' Finding no matching row is not an error here.
    ''' </summary>
    Private Sub _DeleteMaske_DeleteMaske(ByVal lMaskenId As Integer, ByVal connection As System.Data.Common.DbConnection, ByVal transaction As System.Data.Common.DbTransaction)
        Using cmd = connection.CreateCommand()
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "DELETE FROM " & _DataProvider.TBLMASKEN & " WHERE [lMaskenId] = " & CStr(lMaskenId)
            cmd.Transaction = transaction
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' SQL-mode deletion: one root connection and one transaction cover the mask row, the variable
    ''' usage strings and the info stamp. The cache is then reloaded and vLastWrite is set from the
    ''' local clock.
    ''' </summary>
    Private Function DeleteMaske_SQL(ByVal lMaskenId As Integer) As Boolean

        msDBName = String.Empty
        Try
            CheckInit()
            DeleteMaske_SQL = False
            Dim bTRoot = False

            RefreshMaskenList(False)

            Dim Maske As WDMMaskenClass = Masken(lMaskenId)
            If Maske Is Nothing Then
                MsgBox("Eine Maske mit der MaskenId " & lMaskenId & " existiert nicht.")
            Else
                Dim Cancel As Boolean = False
                RaiseEvent QueryDeleteMaske(Maske.Name, Cancel)
                If Cancel Then
                    Return False
                End If
                msDBName = RootDBName
                Using dbRoot As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    Using trnRoot = dbRoot.BeginTransaction()
                        bTRoot = True
                        Try
                            ' Aus Root-DB-Masken löschen
                            _DeleteMaske_DeleteMaske(lMaskenId, dbRoot, trnRoot)

                            ' In SQL mode the variables are kept in the root database, so usage is
                            ' updated on the root connection.
                            _DeleteMaske_UpdateVars(lMaskenId, dbRoot, trnRoot)

                            _DataProvider.WriteInfoTable(dbRoot, trnRoot, Nothing, Now(), Nothing)

                            trnRoot.Commit()
                            bTRoot = False
                            vLastWrite = Now
                            msDBName = String.Empty
                            RefreshMaskenList(True)
                            DeleteMaske_SQL = True
                        Catch ex As Exception
                            If bTRoot Then
                                bTRoot = False
                                trnRoot.Rollback()
                            End If
                            ThrowException(ex, NameOf(DeleteMaske_SQL), Nothing)
                        Finally
                            msDBName = String.Empty
                        End Try
                    End Using
                End Using
            End If
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, NameOf(DeleteMaske_SQL), Nothing)
        End Try

    End Function

#Region "AdminCreatePool"
    ''' <summary>
    ''' Administration-only wrapper; outside that mode Err.Raise throws error 416. Without a licence
    ''' it returns Nothing, which converts to 0 for an Integer result.
    ''' </summary>
    Public Function AdminCreatePool(ByVal sPoolBeschreibung As String, Optional ByVal lReferat As Integer = 0) As Integer
        If Not gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminCreatePool steht nur im Administrationsmodus zur Verfügung.")
            Return Nothing
        ElseIf Not mbLicence Then
            Return Nothing
        End If

        Return CreatePool(sPoolBeschreibung, lReferat)
    End Function
#End Region

#Region "CreatePool(ByVal sPoolBeschreibung As String, Optional ByVal lReferat As Integer = 0) As Integer"
    ''' <summary>
    ''' Creates a pool in four steps. First, when lReferat is nonzero, it rejects a referat that
    ''' already has a pool. Next, it inserts the pool row in root and reads back its generated id.
    ''' Then it builds a new pool database file with its tables. Only after that does it commit the
    ''' root row and add the pool to PoolList. The new pool id is returned.
    ''' </summary>
    Friend Function CreatePool(ByVal sPoolBeschreibung As String, Optional ByVal lReferat As Integer = 0) As Integer

        If mbSQL Then
            Return CreatePool_SQL(sPoolBeschreibung, lReferat)
        End If
        '----- <DoNotTrace>
        Try
            msDBName = String.Empty
            CheckInit()
            Dim nPoolId As Integer = 0

            msDBName = RootDBName
            Using dbRoot As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)

                'prüfen, ob Referat schon vorhanden
                If lReferat Then
                    Using CMD As Data.Common.DbCommand = dbRoot.CreateCommand
                        CMD.CommandType = CommandType.Text
                        CMD.CommandText = "SELECT [lPoolId], [sPoolBeschreibung] FROM " & _DataProvider.TBLPOOL & " WHERE [lReferat] = " & lReferat
                        Using rs As Data.Common.DbDataReader = CMD.ExecuteReader

                            ' Only the first matching pool is reported. The exception carries that
                            ' pool's id and description.
                            If rs.HasRows AndAlso rs.Read() Then
                                nPoolId = CInt(rs.Item("lPoolId"))
                                Throw New TVMReferatAlreadyExistsException("CreatePool: Dem Referat " & lReferat & " ist bereits der Ordner " & nPoolId & " (" & rs.Item("sPoolBeschreibung").ToString & ") zugeordnet.")
                            End If
                        End Using
                    End Using
                End If
                'Wenn sich die Informationen auf mehr als einen Pool beziehen, muss aus den hier neu gewonnenen Informationen in einer Transaktion
                'allen betroffenen Tabellen zuerst die neue Pool mitgeteilt werden und es ist erst dann ein Commit abzuarbeiten.
                'Auch dann noch ist die Prozedur nicht ganz sicher, weil in den anderen Pools keine Transaktion zu fahren ist...

                If nPoolId = 0 Then
                    ' The root transaction stays open while the pool file is created. If file or
                    ' table creation fails, the new pool row is rolled back.
                    Using trnRoot As Data.Common.DbTransaction = dbRoot.BeginTransaction(Data.IsolationLevel.ReadUncommitted)
                        Try
                            'Eigentliches Anlegen des Pools
                            Using cmd = dbRoot.CreateCommand()
                                cmd.CommandType = CommandType.Text
                                cmd.CommandText = String.Format("INSERT INTO [{0}] ([sPoolBeschreibung], [lReferat], [PoolGUID]) VALUES (@sPoolBeschreibung, @lReferat, @PoolGUID)", _DataProvider.TBLPOOL)

                                ' Unlike the other statements in this file, the insert passes its
                                ' values as parameters. Each new pool gets a fresh GUID.
                                cmd.AddParameter("@sPoolBeschreibung", sPoolBeschreibung)
                                cmd.AddParameter("@lReferat", lReferat)
                                cmd.AddParameter("@PoolGUID", Guid.NewGuid())

                                cmd.Transaction = trnRoot
                                Dim nRows = cmd.ExecuteNonQuery()

                                If nRows = 1 Then
                                    Using cmd2 = cmd.Connection.CreateCommand()
                                        cmd2.CommandType = CommandType.Text
                                        ' The identity query runs on the same connection and
                                        ' transaction as the insert, so it returns the id
                                        ' generated by that insert.
                                        cmd2.CommandText = _DataProvider.SelectIdentityCommandString
                                        cmd2.Transaction = trnRoot

                                        nPoolId = CInt(cmd2.ExecuteScalar)
                                    End Using
                                End If
                            End Using
                            msDBName = String.Empty
                            ' The default indexer with pool id and 0 gives the file path of the
                            ' pool database. Any existing file at that path is deleted so
                            ' CreateMDB starts from nothing.
                            Dim myPoolServer As String = Me(nPoolId, 0)
                            If IO.File.Exists(myPoolServer) Then
                                FileSystem.KillFile(myPoolServer, True)
                            End If
                            ' Makes sure the base directory exists before the database file is
                            ' created.
                            RARuntime.Instance.RACreatePath(msDBBaseName)
                            msDBName = myPoolServer
                            'Wenn beim Anlegen der Datei ein Fehler passiert wird er nicht abgefangen, weil diese Prozedur in einer Transaktion eingebunden ist,
                            'deren Fehlverhalten nicht sicher vorhergesagt werden kann.
                            If CreateMDB(myPoolServer) Then
                                ' The pool tables are created on a separate connection without a
                                ' transaction. Rolling back the root transaction does not remove
                                ' them.
                                Using dbLocal As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(nPoolId), False)
                                    'Tabellen anlegen
                                    CreateTableMasken(dbLocal, False, False)
                                    CreateTableVars(dbLocal, False)
                                    CreateTableDaten(dbLocal)
                                    CreateTableInfo(dbLocal)
                                    _DataProvider.WriteInfoTable(dbLocal, Nothing, 4, Now(), Now())
                                End Using

                                ' The root info stamp is written in the root transaction, so it
                                ' commits together with the new pool row.
                                _DataProvider.WriteInfoTable(dbRoot, trnRoot, Nothing, Now(), Nothing)

                                trnRoot.Commit()

                            Else
                                Throw New RADatabaseException(String.Format("Datenbank '{0}' konnte nicht erstellt werden", _DataProvider.GetPoolConnectionString(nPoolId)))
                            End If

                            ' The in-memory pool list is only extended once the root commit has
                            ' succeeded.
                            PoolList.Add(nPoolId, "", sPoolBeschreibung, lReferat)

                            CreatePool = nPoolId

                            vLastWrite = _DataProvider.GetLastWrite(RootDBName)
                        Catch ex As Exception
                            ' Any failure after the insert rolls back the pool row before the
                            ' error is passed on.
                            trnRoot.Rollback()
                            ThrowException(ex, NameOf(CreatePool), Nothing)
                        End Try
                    End Using
                End If
            End Using

        Catch ex As TVMReferatAlreadyExistsException
            _Tracer.LogErr(ex)
            Throw
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, NameOf(CreatePool), Nothing)
        Finally
            msDBName = String.Empty
        End Try
        '----- </DoNotTrace>
    End Function
#End Region

    ''' <summary>
    ''' Creates an extra database file for a pool and a year value. It holds only the Daten and Info
    ''' tables. As in CreatePool, an existing file at the target path is deleted first and the
    ''' directory is created before the file.
    ''' </summary>
    Private Function CreateSupplementDB(ByVal lPoolId As Integer, ByVal AktenJahrgang As Integer) As Boolean
        '----- <DoNotTrace>

        Try
            ' The path comes from the default indexer with the pool id and the year argument,
            ' instead of 0 as in CreatePool.
            Dim msg As String = Me(lPoolId, AktenJahrgang)
            If System.IO.File.Exists(msg) Then
                FileSystem.KillFile(msg, True)
            End If
            RARuntime.Instance.RACreatePath(msDBBaseName)
            msDBName = msg
            'Wenn beim Anlegen der Datei ein Fehler passiert wird er nicht abgefangen, weil diese Prozedur in einer Transaktion eingebunden ist,
            'deren Fehlverhalten nicht sicher vorhergesagt werden kann.
            If CreateMDB(msDBName) Then
                ' The tables are created through the pool connection string built from the pool id
                ' and Daten.AktenJahrgang.
                Using dbLocal As Data.Common.DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId, Daten.AktenJahrgang), False)
                    'Tabellen anlegen
                    CreateTableDaten(dbLocal)
                    CreateTableInfo(dbLocal)
                    _DataProvider.WriteInfoTable(dbLocal, Nothing, 4, Now(), Now())
                End Using
            End If
            CreateSupplementDB = True
            msDBName = String.Empty
        Catch ex As TVMReferatAlreadyExistsException
            _Tracer.LogErr(ex)
            Throw
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, NameOf(CreateSupplementDB), Nothing)
        Finally
            msDBName = String.Empty
        End Try
        '----- </DoNotTrace>
    End Function


End Class
