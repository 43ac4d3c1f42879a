' Reads, writes and deletes per-case text variable rows in a pool's data table, and makes sure the
' backing database and its tables exist. Most public entry points follow one pattern: clear
' msDBName, return early when mbLicence is False, call CheckInit, then set msDBName to the pool
' database name while working and clear it again in Finally. Writes go through _SaveVarValue,
' which tries an UPDATE and inserts only when no row matched, inside the caller's transaction.
' CheckDatabase hands off to the SQL Server path when mbSQL is set; otherwise it creates a
' password-protected Access file if needed and adds any missing Pool and Masken tables. Failures
' are logged through _Tracer and passed to ThrowException.
Imports System.IO
Imports galvolin.bu.wdm.EventArgs
Imports galvolin.bu.wdm.Exceptions
Imports galvolin.bu.wdm.Helper
Imports galvolin.common
Imports galvolin.common.Core
Imports galvolin.common.Enums
Imports galvolin.common.Interfaces
Imports galvolin.common.Libs
Imports galvolin.data.common

Partial Public Class WDMClass
    ''' <summary>
    ''' Database password used in every Jet connection string in this file, and set on newly created
    ''' files by CreateMDB.
    ''' </summary>
    Private Const PWD As String = "RA"

    ''' <summary>
    ''' Entfernt alle zuvor gesetzten Textvariablen eines Falles.
    ''' </summary>
    ''' <param name="lPoolId">Pool</param>
    ''' <returns>Anzahl der gelöschten Einträge</returns>
    Public Function DeleteDaten(lPoolId As Integer, sAktenNrOderAdressNummer As IEnumerable(Of String)) As Integer
        _Tracer.funcIn("PoolId={0}, sAktenNrOderAdressNummer={1}", lPoolId, String.Join(";", sAktenNrOderAdressNummer))

        ' Cleared on entry and again in Finally, so it holds a database name only while
        ' _DeleteDaten runs.
        msDBName = String.Empty

        Dim cntTarget As Integer
        ' Without a licence, or for a pool id of zero or less, the method returns 0 without
        ' raising the event or touching the database; GoTo done keeps the single trace exit.
        If Not mbLicence OrElse lPoolId <= 0 Then GoTo done

        CheckInit()

        Dim cancel As Boolean
        ' Null and empty numbers are dropped before the event and the delete, e.g. {"12", "",
        ' "15"} becomes {"12", "15"}, and handlers receive "12;15".
        Dim items = sAktenNrOderAdressNummer.Where(Function(item) Not String.IsNullOrEmpty(item)).ToArray()
        RaiseEvent QueryDeleteDaten(lPoolId, String.Join(";", items), cancel)
        ' cancel is read after the event is raised; when it comes back True nothing is deleted and
        ' 0 is returned.
        If cancel Then _Tracer.funcOut("Canceled") : GoTo done

        Try
            cntTarget = _DeleteDaten(lPoolId, items)
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ' If ThrowException returns instead of throwing, cntTarget keeps its default of 0.
            ThrowException(ex, NameOf(DeleteDaten), Nothing)
        Finally
            msDBName = String.Empty
        End Try

done:
        _Tracer.funcOut()
        Return cntTarget
    End Function

    ''' <summary>
    ''' Deletes the data rows that match the pool's where list from _CreateWhereCommandParameterList
    ''' and whose AktenNr is one of items, and returns the affected row count.
    ''' </summary>
    Private Function _DeleteDaten(lPoolId As Integer, items As IEnumerable(Of String)) As Integer
        Dim cntTarget As Integer

        msDBName = PoolDBName(lPoolId)

        Using dbConn = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
            Dim params = _CreateWhereCommandParameterList(lPoolId, True)

            ' Each number is embedded as a quoted literal with single quotes doubled, so O'Brien
            ' becomes 'O''Brien' and the clause reads [AktenNr] IN ('12','O''Brien').
            Using cmd = CommandBuilder.CreateDeleteCommand(dbConn, Nothing, _DataProvider.TBLDATEN, params, $"[AktenNr] IN ({String.Join(",", items.Select(Function(item) "'" & item.Replace("'", "''") & "'"))})")
                cntTarget = cmd.ExecuteNonQuery()
            End Using
        End Using

        Return cntTarget
    End Function

    ''' <summary>
    ''' retrieves all akten for a pool id, where a specific variable is set
    ''' </summary>
    ''' <param name="valuePattern">Pattern to test the value against by using LIKE.</param>
    ''' <param name="variableName">optional variavle name to limit the result by this name</param>
    Public Function GetAllAkten(lPoolId As Integer, Optional valuePattern As String = "", Optional variableName As String = "") As IEnumerable(Of String)
        msDBName = String.Empty

        Dim lstTarget As New List(Of String)

        ' Without a licence an empty list is returned and no database is opened.
        If Not mbLicence Then Return lstTarget

        CheckInit()
        ' This name is also the base for finding supplement files further down; unlike the other
        ' entry points, it is not cleared when the method ends.
        msDBName = PoolDBName(lPoolId)

        Using dbConn = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
            Dim params = _CreateWhereCommandParameterList(lPoolId, True)
            If Not String.IsNullOrEmpty(variableName) Then
                ' Variable names are stored with VARPREFIX, so the caller passes the bare name and
                ' the prefix is added here.
                params.Add(New CommandParameter("sName", $"{VARPREFIX}{variableName}"))
            End If

            ' With a pattern, Value is matched with LIKE. Without one, any row whose Value is not
            ' an empty string counts as a set variable.
            If Not String.IsNullOrEmpty(valuePattern) Then
                params.Add(New CommandParameter("Value", valuePattern) With {.ComparsionOperator = CommandComparsionOperator.[Like]})
            Else
                params.Add(New CommandParameter("Value", String.Empty) With {.ComparsionOperator = CommandComparsionOperator.[NotEquals]})
            End If

            Using cmd = CommandBuilder.CreateSelectCommand(dbConn, _DataProvider.TBLDATEN, {"AktenNr"}, params, "", True)
                Using dr = cmd.ExecuteReader()
                    If dr.HasRows Then
                        While dr.Read()
                            ' Rows from the main database are added as read, with no duplicate
                            ' check.
                            lstTarget.Add(dr.Item("AktenNr").ToString())
                        End While
                    End If
                End Using

                ' Supplement databases are sibling files in the same folder whose names extend the
                ' main file name with a dash.
                If CanUseSupplementDBs() Then 'optionally search all akten in
                    Dim sCheckWDMDBName As String = Path.GetFileNameWithoutExtension(msDBName)
                    ' For a main file Pool1.mdb the search pattern becomes "Pool1-*.mdb".
                    sCheckWDMDBName = $"{sCheckWDMDBName}-*{Path.GetExtension(msDBName)}"

                    Dim files = Directory.GetFiles(Path.GetDirectoryName(msDBName), sCheckWDMDBName)
                    For Each checkFile In files
                        Using dbConnChkDB = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionStringFromDBName(checkFile), False)
                            ' The same command, with the same parameters, is pointed at each
                            ' supplement connection, so every file is filtered the same way.
                            cmd.Connection = dbConnChkDB
                            Using dr = cmd.ExecuteReader()
                                If dr.HasRows Then
                                    While dr.Read()
                                        Dim sAktenNr As String = dr.Item("AktenNr").ToString()
                                        ' Only numbers not already collected are added. The result
                                        ' keeps main-database rows first, then new numbers in the
                                        ' order GetFiles returns the files.
                                        If Not lstTarget.Contains(sAktenNr) Then
                                            lstTarget.Add(sAktenNr)
                                        End If
                                    End While
                                End If
                            End Using
                        End Using
                    Next
                End If
            End Using
        End Using

        Return lstTarget
    End Function

    ''' <summary>
    ''' Saves the loaded Daten. It returns False without a licence, and also falls through to the
    ''' default False when Daten is missing, has PoolID 0 or has no AktenNr.
    ''' </summary>
    Public Function SaveDaten() As Boolean
        msDBName = String.Empty

        If Not mbLicence Then Return False

        CheckInit()

        If Daten IsNot Nothing AndAlso
            Daten.PoolID <> 0 AndAlso
            Not String.IsNullOrEmpty(Daten.AktenNr) Then
            Try
                Return _Save()
            Catch ex As Exception
                _Tracer.LogErr(ex)
                ThrowException(ex, NameOf(SaveDaten), Nothing)
            Finally
                msDBName = String.Empty
            End Try
        End If
    End Function

    ''' <summary>
    ''' Replaces the stored variable set of one case within a single transaction: it deletes rows
    ''' whose names are no longer among the non-virtual values, then updates or inserts each
    ''' remaining value.
    ''' </summary>
    Private Function _Save() As Boolean

        ' Years below MINJAHRGANG, or any year when supplement databases are unavailable, are
        ' reset to 0. The same year goes to both PoolDBName and the connection string, so the name
        ' and the connection agree.
        If Daten.AktenJahrgang < MINJAHRGANG OrElse Not CanUseSupplementDBs() Then Daten.AktenJahrgang = 0
        msDBName = PoolDBName(Daten.PoolID, Daten.AktenJahrgang)

        Using dbConn = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(Daten.PoolID, Daten.AktenJahrgang), False)
            Using dbTrans = dbConn.BeginTransaction()

                Dim params = _CreateWhereCommandParameterList(Daten.PoolID, True)
                ' The where list now identifies all rows of this one case; it serves both the
                ' select and the delete.
                params.Add(New CommandParameter("AktenNr", Daten.AktenNr))

                '----------------------------------------------------------------
                'Gleich im Voraus alle Textvariablen löschen, die nicht mehr value: du annehmen dürfen

                Using dataTable = New DataTable()
                    ' Reads every stored sName for the case inside the transaction, so the delete
                    ' and the writes see the same state.
                    Using cmdSel = CommandBuilder.CreateSelectCommand(dbConn, _DataProvider.TBLDATEN, {"sName"}, params, "", False)
                        cmdSel.Transaction = dbTrans
                        Using adapter = _DataProvider.DBProviderFactory.CreateDataAdapter()
                            adapter.SelectCommand = cmdSel
                            adapter.Fill(dataTable)
                            Dim existingVariables As String() = dataTable.Rows.Cast(Of Object).Select(Function(row)
                                                                                                           ' Names are upper-cased here and below so that
                                                                                                           ' Except compares them without regard to case.
                                                                                                           Return CStr(CType(row, DataRow).Item(0)).ToUpper()
                                                                                                       End Function).ToArray()
                            ' Values flagged VARSTAT.VIRTUAL are never written. A stored row for
                            ' such a variable is deleted, because its name is missing from the
                            ' kept set.
                            Dim waterWalkerVariables = Daten.Values.Where(Function(item) Not item.Status.HasFlag(VARSTAT.VIRTUAL)).Select(Function(item) item).ToArray()
                            ' Example: stored names are VARPREFIX+A and VARPREFIX+B, and Daten
                            ' holds only A, so the result is {VARPREFIX+B}, which is deleted
                            ' before A is written.
                            Dim emtpyVariables() As String = existingVariables.Except(waterWalkerVariables.Select(Function(item) (VARPREFIX & item.Name).ToUpper())).ToArray()
                            If emtpyVariables.Any() Then
                                ' Names go into the IN list as quoted literals with single quotes
                                ' doubled, added after the case's where conditions.
                                Using cmdDel = CommandBuilder.CreateDeleteCommand(dbConn, dbTrans, _DataProvider.TBLDATEN, params, $" AND [sName] IN({String.Join(",", emtpyVariables.Select(Function(item) String.Format("'{0}'", item.Replace("'", "''"))))})")
                                    cmdDel.Transaction = dbTrans
                                    cmdDel.ExecuteNonQuery()
                                End Using
                            End If

                            '-----------------------------------------------------------------------
                            'Die Werte aktualisieren
                            For Each item In waterWalkerVariables
                                ' Each value is written as update-or-insert under the same
                                ' transaction, with VARPREFIX added to the name.
                                _SaveVarValue(dbTrans, Daten.PoolID, Daten.AktenNr, $"{VARPREFIX}{item.Name}", item.RawValue)
                            Next
                            '-----------------------------------------------------------------------
                        End Using
                    End Using
                End Using

                ' Commit happens only after the delete and all writes succeed. An exception before
                ' it leaves the Using and disposes the uncommitted transaction, so none of the
                ' changes are kept.
                dbTrans.Commit()
            End Using
        End Using

        Return True
    End Function

    ''' <summary>
    ''' Stored as an ordinary data row named "LastMaske", without VARPREFIX, with the number kept as
    ''' text.
    ''' </summary>
    Public Property LastMaske(sAktenNr As String, lPoolId As Integer) As Integer
        Get
            msDBName = String.Empty
            If Not mbLicence Then Return 0

            CheckInit()

            Dim nLastMaske As Integer = 0

            Try
                msDBName = PoolDBName(lPoolId)
                Using dbConn = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                    Dim params = _CreateWhereCommandParameterList(lPoolId, True)
                    params.Add(New CommandParameter("AktenNr", sAktenNr))
                    params.Add(New CommandParameter("sName", "LastMaske"))

                    Using cmd = CommandBuilder.CreateSelectCommand(dbConn, _DataProvider.TBLDATEN, {"Value"}, params, "", False)
                        ' A missing row makes ExecuteScalar return Nothing, which CInt turns into
                        ' 0; a stored "7" yields 7.
                        nLastMaske = CInt(cmd.ExecuteScalar())
                    End Using
                End Using
            Catch ex As Exception
                _Tracer.LogErr(ex)
                ThrowException(ex, "LastMaske", Nothing)
            Finally
                msDBName = String.Empty
            End Try

            Return nLastMaske
        End Get
        Set(value As Integer)
            msDBName = String.Empty
            If Not mbLicence Then Return

            CheckInit()

            Try
                msDBName = PoolDBName(lPoolId)
                Using dbConn = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                    Using dbTrans = dbConn.BeginTransaction()
                        ' Written through the same update-or-insert path as the text variables, in
                        ' its own transaction.
                        _SaveVarValue(dbTrans, lPoolId, sAktenNr, "LastMaske", value.ToString())
                        dbTrans.Commit()
                    End Using
                End Using
            Catch ex As Exception
                _Tracer.LogErr(ex)
                ThrowException(ex, "LastMaske", Nothing)
            Finally
                msDBName = String.Empty
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Update-or-insert for a single variable row. It uses transaction.Connection, so the caller
    ''' must pass a transaction that belongs to an open connection.
    ''' </summary>
    Private Sub _SaveVarValue(transaction As System.Data.Common.DbTransaction,
                                 lPoolId As Integer,
                                 sAktenNr As String,
                                 varname As String,
                                 value As String)
        Dim columns As New List(Of CommandParameter)
        Dim where As List(Of CommandParameter) = _CreateWhereCommandParameterList(lPoolId, True)
        where.AddRange(
            {
                New CommandParameter("AktenNr", sAktenNr),
                New CommandParameter("sName", varname)
            }
        )

        Dim paramsInsert As New List(Of CommandParameter)
        ' The insert list is the where columns plus Value, so a new row carries the pool columns,
        ' AktenNr, sName and Value.
        paramsInsert.AddRange(where)

        columns.Add(New CommandParameter("Value", value))

        paramsInsert.AddRange(columns)

        '----------------------------------------------------
        'Zuerst versuchen, die Variable zu aktualisieren
        Using cmdUpd = CommandBuilder.CreateUpdateCommand(transaction.Connection, transaction, _DataProvider.TBLDATEN, columns, where, "")
            Dim cnt As Integer = cmdUpd.ExecuteNonQuery()

            '----------------------------------------------------
            'Wenn es die Variable noch nicht gibt, wird sie mit Insert... angelegt
            If cnt = 0 Then
                Using cmdIns = CommandBuilder.CreateInsertCommand(transaction.Connection, transaction, _DataProvider.TBLDATEN, paramsInsert)
                    cmdIns.ExecuteNonQuery()
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' With mbSQL set, sDBName is ignored and the SQL Server check runs instead.
    ''' </summary>
    Private Function CheckDatabase(sDBName As String) As Boolean
        If mbSQL Then
            Return CheckDatabase_SQL()
        End If

        Dim bRet As Boolean = False
        Try
            If Not File.Exists(sDBName) Then
                ' A missing file is created together with its Pool, Masken and Info tables before
                ' the connection below is opened.
                CreateWDMDatabase(sDBName)
            End If

            Using dbConn = _DataProvider.GetConnection($"Provider={JETPROVIDER};Data Source={sDBName};Jet OLEDB:Database Password={PWD};", False)
                ' Without an open connection, a TVMNotInitializedException with a setup message is
                ' raised and then passed through the Catch to ThrowException.
                If dbConn Is Nothing OrElse dbConn.State <> ConnectionState.Open Then
                    Throw New TVMNotInitializedException("Der TVM Textvariablen-Manager ist nicht eingerichtet!\nDie Einrichtung erfolgt über den Start des\nTVM Textvariablen-Managers und die Übernahme\nder gewünschten Masken.")
                End If

                ' Only the Pool and Masken tables are added here when missing; the Access path
                ' does not check for the other tables.
                Using tables = dbConn.GetSchema("Tables")
                    If tables.Select($"[Table_Name] = '{_DataProvider.TBLPOOL}'").Length = 0 Then
                        CreateTablePool(dbConn, False)
                    End If

                    If tables.Select($"[Table_Name] = '{_DataProvider.TBLMASKEN}'").Length = 0 Then
                        CreateTableMasken(dbConn, False)
                    End If

                    bRet = True
                End Using
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CheckDatabase", Nothing)
        End Try

        Return bRet
    End Function

    ''' <summary>
    ''' Connects with the credentials and server from the runtime settings and checks five tables.
    ''' Each missing one is created and granted SELECT, INSERT, UPDATE and DELETE. It returns True
    ''' on success; if ThrowException does not throw, it returns False.
    ''' </summary>
    Private Function CheckDatabase_SQL() As Boolean
        Dim bRet As Boolean = False
        Dim sconn As System.Data.Common.DbConnection = Nothing
        Try
            Dim rar As RAMAIN.RARuntime = RAMAIN.RARuntime.Instance
            sconn = _DataProvider.GetConnection(String.Format("Password={0};Persist Security Info=True;User ID={1};Initial Catalog={2};Data Source={3}", rar.RAPlatz.sSQL_sa_PWD, rar.RAPlatz.sSQL_sa_Name, msSQLDB, rar.RAPlatz.sSQLServerName), False)
            rar = Nothing

            Using tables = sconn.GetSchema("Tables")
                If Not TableExists(tables.Rows, _DataProvider.TBLPOOL) Then
                    CreateTablePool_SQL(sconn, False)

                    Using command = sconn.CreateCommand()
                        command.CommandType = CommandType.Text
                        command.CommandText = "GRANT SELECT,INSERT,UPDATE,DELETE ON " & _DataProvider.TBLPOOL & " TO SELVOLIO"
                        command.ExecuteNonQuery()
                    End Using
                End If

                If Not TableExists(tables.Rows, _DataProvider.TBLMASKEN) Then
                    CreateTableMasken_SQL(sconn, False)

                    Using command = sconn.CreateCommand()
                        command.CommandType = CommandType.Text
                        command.CommandText = "GRANT SELECT,INSERT,UPDATE,DELETE ON " & _DataProvider.TBLMASKEN & " TO SELVOLIO"
                        command.ExecuteNonQuery()
                    End Using
                End If

                If Not TableExists(tables.Rows, _DataProvider.TBLDATEN) Then
                    CreateTableDaten_SQL(sconn)

                    Using command = sconn.CreateCommand()
                        command.CommandType = CommandType.Text
                        command.CommandText = "GRANT SELECT,INSERT,UPDATE,DELETE ON " & _DataProvider.TBLDATEN & " TO SELVOLIO"
                        command.ExecuteNonQuery()
                    End Using
                End If

                If Not TableExists(tables.Rows, _DataProvider.TBLVARS) Then
                    CreateTableVars_SQL(sconn, False)

                    Using command = sconn.CreateCommand()
                        command.CommandType = CommandType.Text
                        command.CommandText = "GRANT SELECT,INSERT,UPDATE,DELETE ON " & _DataProvider.TBLVARS & " TO SELVOLIO"
                        command.ExecuteNonQuery()
                    End Using
                End If

                If Not TableExists(tables.Rows, _DataProvider.TBLINFO) Then
                    CreateTableInfo_SQL(sconn)

                    Using command = sconn.CreateCommand()
                        command.CommandType = CommandType.Text
                        command.CommandText = "GRANT SELECT,INSERT,UPDATE,DELETE ON " & _DataProvider.TBLINFO & " TO SELVOLIO"
                        command.ExecuteNonQuery()

                        'InfoTabelle schreiben
                        _DataProvider.WriteInfoTable(sconn, Nothing, 3, Now, Now)
                    End Using
                End If
            End Using

            Return True
        Catch ex As Exception
            ThrowException(ex, "CheckDatabase_SQL", Nothing)
        Finally
            ' The connection is not in a Using block, so it is disposed here on both success and
            ' failure.
            If Not sconn Is Nothing Then
                sconn.Dispose()
            End If
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Column index 2 of the schema "Tables" collection holds the table name. The comparison is
    ''' exact and case-sensitive.
    ''' </summary>
    Private Function TableExists(Rows As DataRowCollection, TabellenName As String) As Boolean
        Dim bRet As Boolean = False
        For Each row As DataRow In Rows
            If row(2).ToString = TabellenName Then
                bRet = True
                Exit For
            End If
        Next
        Return bRet
    End Function

    ''' <summary>
    ''' Returns True once the file, tables and info row exist. When CreateMDB fails it falls through
    ''' to the default False.
    ''' </summary>
    Private Function CreateWDMDatabase(sDBName As String) As Boolean
        If CreateMDB(sDBName) Then
            ' The password is required here because CreateMDB has just set it on the new file.
            Using dbConn = New System.Data.OleDb.OleDbConnection($"Provider={JETPROVIDER};Data Source={sDBName};Jet OLEDB:Database Password={PWD};")
                Try
                    dbConn.Open()
                    CreateTablePool(dbConn, False)
                    CreateTableMasken(dbConn, False)
                    CreateTableInfo(dbConn)

                    'InfoTabelle schreiben
                    _DataProvider.WriteInfoTable(dbConn, Nothing, 3, Now, Now)

                    Return True
                Catch ex As Exception
                    _Tracer.LogErr(ex)
                    ThrowException(ex, "CreateWDMDatabase", Nothing)
                End Try
            End Using
        End If
    End Function

    ''' <summary>
    ''' Creates the folder if needed, writes the file through clsResource.CreateMDB, then sets the
    ''' password, which starts out empty.
    ''' </summary>
    Private Shared Function CreateMDB(sDBName As String) As Boolean
        System.IO.Directory.CreateDirectory(Path.GetDirectoryName(sDBName))

        If galvolin.common.resource.clsResource.CreateMDB(sDBName) Then
            ' Mode=12 opens the file exclusively, which ALTER DATABASE PASSWORD needs; no password
            ' is given because the file has none yet.
            Using dbConn = New System.Data.OleDb.OleDbConnection($"Provider={JETPROVIDER};Data Source={sDBName};Mode=12;")
                dbConn.Open()
                Using cmd = dbConn.CreateCommand()
                    cmd.CommandType = CommandType.Text
                    ' The new password comes first and the old, empty one second.
                    cmd.CommandText = $"ALTER DATABASE PASSWORD [{WDMClass.PWD}] [{String.Empty}]"
                    cmd.ExecuteNonQuery()
                End Using
            End Using

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Access DDL for the pool table, with an auto-increment key. The table name comes from
    ''' _DataProvider.
    ''' </summary>
    Private Sub CreateTablePool(connDB As System.Data.Common.DbConnection, bMsg As Boolean)
        Try
            Using cmd = connDB.CreateCommand()
                cmd.CommandType = CommandType.Text
                cmd.CommandText = $"CREATE TABLE [{_DataProvider.TBLPOOL}] 
                (
                    [lPoolId]  AUTOINCREMENT PRIMARY KEY,
	                [PoolGUID] GUID NULL,
	                [sPoolBeschreibung] TEXT({WDMCONSTS.WDM_LEN_POOLBESCHREIBUNG}) NOT NULL,
	                [lReferat] int NOT NULL
                )"

                cmd.ExecuteNonQuery()
            End Using

            ' The message appears only when bMsg is True; every caller in this file passes False.
            If bMsg Then RAMAIN.RARuntime.Instance.RAMsgBoxEx($"Die Tabelle {_DataProvider.TBLPOOL} wurde in der Datenbank {connDB.Database} neu angelegt.", MsgBoxStyle.Information, "", "", 0)
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTablePool", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' SQL Server version of the pool table, using an identity column and a nonclustered primary
    ''' key.
    ''' </summary>
    Private Sub CreateTablePool_SQL(connDB As System.Data.Common.DbConnection, bMsg As Boolean)
        Try
            Using cmd = connDB.CreateCommand()
                cmd.CommandType = CommandType.Text
                cmd.CommandText = $"CREATE TABLE [{_DataProvider.TBLPOOL}] 
                (
                    [lPoolId] [int] IDENTITY(1,1) NOT NULL,
	                [PoolGUID] [uniqueidentifier] NULL,
	                [sPoolBeschreibung] [nvarchar]({WDMCONSTS.WDM_LEN_POOLBESCHREIBUNG}) NOT NULL,
	                [lReferat] [int] NOT NULL,
                    CONSTRAINT [PK_{_DataProvider.TBLPOOL}] PRIMARY KEY NONCLUSTERED 
                    (
	                    [lPoolId] ASC
                    ) ON [PRIMARY]
                ) ON [PRIMARY]"
                cmd.ExecuteNonQuery()

                If bMsg Then RAMAIN.RARuntime.Instance.RAMsgBoxEx($"Die Tabelle {_DataProvider.TBLPOOL} wurde in der Datenbank {connDB.Database} neu angelegt.", MsgBoxStyle.Information, "", "", 0)
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTablePool_SQL", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' When bAutoIncrField is False the key becomes a plain LONG, so callers must supply lMaskenId
    ''' themselves.
    ''' </summary>
    Private Sub CreateTableMasken(connDB As System.Data.Common.DbConnection, bMsg As Boolean, Optional bAutoIncrField As Boolean = True)
        Try
            Using cmd = connDB.CreateCommand()
                cmd.CommandType = CommandType.Text
                cmd.CommandText = $"CREATE TABLE [{_DataProvider.TBLMASKEN}] 
                (
	                [lMaskenId] {If(bAutoIncrField, "AUTOINCREMENT", "LONG")} PRIMARY KEY,
	                [MaskenGUID] GUID NULL,
	                [sMaskenName] TEXT({WDMCONSTS.WDM_LEN_MASKENNAME}) NOT NULL,
	                [sMaskenBeschreibung] TEXT({WDMCONSTS.WDM_LEN_MASKENBESCHREIBUNG}) NOT NULL,
	                [lPoolId] int NOT NULL,
	                [sMaskenText] MEMO NULL,
	                [bMaskeIsText] YESNO NOT NULL,
	                [lStatus] int NULL,
	                [sPublisher] TEXT({WDMCONSTS.WDM_LEN_MASKENPUBLISHER}) NULL,
	                [LastChanged] datetime NOT NULL,
	                [lBenutzerNr] int NOT NULL
                )"
                cmd.ExecuteNonQuery()

                ' Adds an index on lPoolId to the table just created, reusing the same command
                ' object.
                cmd.CommandText = $"CREATE INDEX [IX_{_DataProvider.TBLMASKEN}_PoolId] ON [{_DataProvider.TBLMASKEN}] ([lPoolId] ASC)"
                cmd.ExecuteNonQuery()

                If bMsg Then RAMAIN.RARuntime.Instance.RAMsgBoxEx($"Die Tabelle {_DataProvider.TBLMASKEN} wurde in der Datenbank {connDB.Database} neu angelegt.", MsgBoxStyle.Information, "", "", 0)
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableMasken", Nothing)
        End Try
    End Sub

End Class
