' Manages the folders (pools) of the WDM root database and keeps the in-memory lists PoolList and
' Masken in step with it. It also loads the variable data of one pool and file number into Daten.
' Each public Admin* member checks admin mode and the licence flag, then hands off to a Friend
' worker. Each worker opens a root-DB connection, changes the pool table in a transaction, and
' writes the info table in that same transaction before committing. Afterwards the worker patches
' the cached pool or masks directly, or rebuilds both lists through RefreshMaskenList. Workers set
' msDBName while they work and clear it again in Finally.
Option Explicit On

Imports System.ComponentModel.Composition
Imports System.Data.Common
Imports System.IO
Imports log4net
Imports galvolin.bu.stammdaten
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Configuration
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.ramain
Imports galvolin.common.tracing
Imports galvolin.common.xptrace
Imports galvolin.common.out
Imports galvolin.common.win32
Imports galvolin.BusinessWindowsDatamanager.Resources
Imports System.Data.SqlClient
Imports System.IO.Path
Imports galvolin.common.Win32.Security
Imports galvolin.common.generic
Imports galvolin.common.routines
Imports galvolin.common.routines.Converter
Imports galvolin.common.[in]

Partial Public Class WDMClass

#Region "Creating / Deleting Pools"

    ''' <summary>
    ''' Creates a pool row and returns its new id. The call is refused when lReferat is nonzero and
    ''' that Referat already owns a pool. The lookup runs outside the transaction. A hit throws
    ''' TVMReferatAlreadyExistsException, which the outer handler logs and rethrows unchanged
    ''' instead of passing it through ThrowException. With lReferat 0 no lookup is made, so any
    ''' number of pools can be created with Referat 0.
    ''' </summary>
    Private Function CreatePool_SQL(ByVal sPoolBeschreibung As String, Optional ByVal lReferat As Int32 = 0) As Int32
        msDBName = String.Empty
        Try
            CheckInit()

            Dim lPoolId As Int32 = 0

            msDBName = RootDBName
            Using conn As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                '-- Referat verfügbar?
                If Not lReferat = 0 Then
                    Using cmd As DbCommand = conn.CreateCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "SELECT [lPoolId], [sPoolBeschreibung] FROM " & _DataProvider.TBLPOOL & " WHERE [lReferat] = " & lReferat
                        Using reader As DbDataReader = cmd.ExecuteReader()
                            ' Only the first matching row is read; its id and description go into
                            ' the exception message, e.g. "Dem Referat 12 ist bereits der Ordner 5
                            ' (...) zugeordnet".
                            If reader.HasRows AndAlso reader.Read() Then
                                lPoolId = CType(reader("lPoolId"), Integer)
                                Throw New TVMReferatAlreadyExistsException("CreatePool_SQL: Dem Referat " & lReferat & " ist bereits der Ordner " & lPoolId & " (" & reader("sPoolBeschreibung").ToString & ") zugeordnet.")
                            End If
                        End Using
                    End Using
                End If

                ' Always true when reached, because a matching row throws before this point.
                If lPoolId = 0 Then
                    Using objTrans As DbTransaction = conn.BeginTransaction(IsolationLevel.ReadUncommitted)
                        Try
                            Using objCommand As DbCommand = conn.CreateCommand()
                                'ReferatID wird nun auch mit angegeben,
                                'da jetzt nur noch ein Pool pro Referat vorhanden ist
                                objCommand.CommandType = CommandType.Text
                                ' The identity select that the provider appends after the INSERT
                                ' lets ExecuteScalar return the generated id, e.g. 17 for a new
                                ' row whose identity value is 17.
                                objCommand.CommandText = String.Format("INSERT INTO [{0}] ([sPoolBeschreibung], [lReferat], [PoolGUID]) VALUES (@sPoolBeschreibung, @lReferat, @PoolGUID);", _DataProvider.TBLPOOL) & _DataProvider.SelectIdentityCommandString
                                objCommand.AddParameter("@sPoolBeschreibung", sPoolBeschreibung)
                                objCommand.AddParameter("@lReferat", lReferat)
                                ' A fresh GUID is stored in the database, but the cached pool
                                ' added below gets an empty GUID string until ReadPoolList reads
                                ' the table again.
                                objCommand.AddParameter("@PoolGUID", Guid.NewGuid)
                                objCommand.Transaction = objTrans
                                lPoolId = CType(objCommand.ExecuteScalar, Integer)
                            End Using

                            msDBName = String.Empty
                            ' The info table is written inside the same transaction, so the new
                            ' row and the info entry commit or roll back together.
                            _DataProvider.WriteInfoTable(conn, objTrans, Nothing, Now, Nothing)
                            objTrans.Commit()

                            msDBName = String.Empty
                            ' PoolList is only changed after Commit, so a rollback leaves the
                            ' cached list as it was.
                            PoolList.Add(lPoolId,
                                         "",
                                         sPoolBeschreibung,
                                         lReferat)

                            CreatePool_SQL = lPoolId

                            vLastWrite = Now

                        Catch ex As Exception
                            objTrans.Rollback()
                            ThrowException(ex, "CreatePool_SQL", Nothing)
                        End Try
                    End Using 'objTrans As DbTransaction
                End If
            End Using 'conn() As DbConnection

        Catch ex As TVMReferatAlreadyExistsException
            _Tracer.LogErr(ex)
            Throw
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreatePool_SQL", Nothing)
        Finally
            ' Runs on every path, including the rethrow of the Referat exception, so msDBName is
            ' empty after the call.
            msDBName = String.Empty
        End Try
    End Function 'CreatePool_SQL

    ''' <summary>
    ''' Bennennt einen Ordner um
    ''' </summary>
    ''' <param name="lPoolId">ID des Ordners</param>
    ''' <param name="sPoolBeschreibung">Der neue Ordnername</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    Public Function AdminRenamePool(ByVal lPoolId As Integer, ByVal sPoolBeschreibung As String) As Boolean
        ' Outside admin mode error 416 is raised. Without a licence the call returns False without
        ' touching the database.
        If Not gbAdmin Then
            Err.Raise(416, ,
                      "Die Funktion AdminRenamePool steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If

        If Not mbLicence Then Return False
        Return RenamePool(lPoolId, sPoolBeschreibung)
    End Function 'AdminRenamePool

    ''' <summary>
    ''' Bennennt einen Ordner um
    ''' </summary>
    ''' <param name="lPoolId">ID des Ordners</param>
    ''' <param name="sPoolBeschreibung">Der neue Ordnername</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    Friend Function RenamePool(ByVal lPoolId As Integer, ByVal sPoolBeschreibung As String) As Boolean
        ' Loads the one pool row through _DataTableHelper, sets its description and writes it back
        ' in the helper's transaction together with the info table. Returns False and changes
        ' nothing when no row has that id. On success the whole pool and mask list is reloaded
        ' rather than the cached pool being patched.
        msDBName = String.Empty
        Try
            CheckInit()

            RenamePool = False

            msDBName = RootDBName
            Using conn As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                Using maindattab As WDMClass._DataTableHelper = New WDMClass._DataTableHelper(_DataProvider, conn, _
                                                                                            "SELECT [lPoolId], [sPoolBeschreibung] FROM " & _DataProvider.TBLPOOL & " WHERE [lPoolId] = " & lPoolId)
                    If maindattab.DataTable.Rows.Count > 0 Then
                        maindattab.DataTable.Rows(0)("sPoolBeschreibung") = sPoolBeschreibung
                        maindattab.UpdateDataTable()
                        _DataProvider.WriteInfoTable(conn, maindattab.Transaction, Nothing, Now, Nothing)
                        maindattab.Transaction.Commit()

                        RenamePool = True
                    End If
                End Using
            End Using

            ' Reload only after a real change; with the default argument it also raises
            ' MaskenListeChanged.
            If RenamePool Then RefreshMaskenList()

            ' vLastWrite is taken from the provider even when no row matched.
            vLastWrite = _DataProvider.GetLastWrite(RootDBName)
            msDBName = String.Empty

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "RenamePool", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' GUID eines Pool abfragen. Nur im Administrationsmodus möglich.
    ''' </summary>
    ''' <param name="lPoolId">ID des Pool</param>
    ''' <value>GUID als 38-stelliger String</value>
    Public Property AdminPoolGUID(ByVal lPoolId As Integer) As String
        Get
            ' Outside admin mode error 416 is raised. Without a licence the getter returns an
            ' empty string and the setter does nothing.
            If Not gbAdmin Then
                Err.Raise(416, ,
                          "Die Funktion AdminPoolGUID steht nur im Administrationsmodus zur Verfügung.")
                Return String.Empty
            End If

            If Not mbLicence Then Return String.Empty
            Return PoolGUID(lPoolId)
        End Get
        Set(ByVal Value As String)
            If Not gbAdmin Then
                Err.Raise(416, ,
                          "Die Funktion AdminPoolGUID steht nur im Administrationsmodus zur Verfügung.")
                Exit Property
            End If

            If Not mbLicence Then Exit Property
            PoolGUID(lPoolId) = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes the GUID of one pool directly in the root DB. Get returns the GUID in braced
    ''' form through ToString("B"), or an empty string when no row has that id. Set parses Value
    ''' with New Guid, so any string format that Guid accepts is stored.
    ''' </summary>
    Friend Property PoolGUID(ByVal lPoolId As Integer) As String
        Get
            Dim sResult As String = String.Empty

            Try
                msDBName = String.Empty
                CheckInit()

                msDBName = RootDBName
                Using conn As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    Using cmd As DbCommand = conn.CreateCommand()
                        cmd.CommandType = CommandType.Text
                        cmd.CommandText = "SELECT [PoolGUID] FROM " & _DataProvider.TBLPOOL & " WHERE [lPoolId] = " & lPoolId
                        Using reader As DbDataReader = cmd.ExecuteReader()
                            If reader.HasRows AndAlso reader.Read Then
                                sResult = CType(reader("PoolGUID"), Guid).ToString("B")
                            End If
                        End Using
                    End Using
                End Using

            Catch ex As Exception
                _Tracer.LogErr(ex)
                ThrowException(ex, "PoolGUID", Nothing)
            Finally
                msDBName = String.Empty
            End Try

            Return sResult
        End Get
        Set(ByVal Value As String)
            msDBName = String.Empty
            Try
                CheckInit()

                msDBName = RootDBName
                Using conn As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    Using data As New _DataTableHelper(_DataProvider, conn, "SELECT [lPoolID], [PoolGUID] FROM " & _DataProvider.TBLPOOL & " WHERE [lPoolId] = " & lPoolId)
                        If data.DataTable.Rows.Count > 0 Then
                            ' New Guid(Value) throws for a malformed string before UpdateDataTable
                            ' runs, so nothing is saved in that case.
                            data.DataTable.Rows(0)("PoolGUID") = New Guid(Value)
                            data.UpdateDataTable()
                            _DataProvider.WriteInfoTable(conn, data.Transaction, Nothing, Now, Nothing)
                            data.Transaction.Commit()

                            ' The cached pool is patched when PoolList has it. Otherwise the lists
                            ' are rebuilt from the database so the pool appears with its new GUID.
                            Dim oPool As WDMPoolClass = PoolList(lPoolId)
                            If oPool IsNot Nothing Then
                                oPool.PoolGUID = Value
                            Else
                                RefreshMaskenList()
                            End If
                        End If
                    End Using
                End Using

            Catch ex As Exception
                _Tracer.LogErr(ex)
                ThrowException(ex, "PoolGUID", Nothing)
            Finally
                msDBName = String.Empty
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Ändert das Referat eines Ordners. Nur im Administrationsmodus verfügbar.
    ''' </summary>
    ''' <param name="lPoolId">Bezug zu einem bestehenden Ordner</param>
    ''' <param name="lReferat">neues Referat</param>
    Public Function AdminChangePoolRef(ByVal lPoolId As Integer, ByVal lReferat As Integer) As Boolean
        ' Outside admin mode error 416 is raised. Without a licence the call returns False without
        ' a database access.
        If Not gbAdmin Then
            Err.Raise(416, ,
                      "Die Funktion AdminChangePoolRef steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If

        If Not mbLicence Then Return False
        Return ChangePoolRef(lPoolId, lReferat)
    End Function 'AdminChangePoolRef

    ''' <summary>
    ''' Moves a pool to another Referat in the root DB and keeps the caches consistent. Returns
    ''' False when no row has that id, and True after the commit. The cached pool and every cached
    ''' mask of that pool get the new Referat, because ReadMaskenList copies a mask's Referat from
    ''' its pool.
    ''' </summary>
    Friend Function ChangePoolRef(ByVal lPoolId As Int32, ByVal lReferat As Int32) As Boolean
        msDBName = String.Empty
        Try
            CheckInit()

            ChangePoolRef = False

            msDBName = RootDBName
            Using conn As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                Using maindattab As WDMClass._DataTableHelper = New WDMClass._DataTableHelper(_DataProvider, conn, _
                                                                                            "SELECT [lPoolId], [lReferat] FROM " & _DataProvider.TBLPOOL & " WHERE [lPoolId] = " & lPoolId)
                    If maindattab.DataTable.Rows.Count > 0 Then
                        maindattab.DataTable.Rows(0)("lReferat") = lReferat
                        maindattab.UpdateDataTable()
                        _DataProvider.WriteInfoTable(conn, maindattab.Transaction, Nothing, Now, Nothing)
                        maindattab.Transaction.Commit()

                        Dim oPool As WDMPoolClass = PoolList(lPoolId)
                        If oPool IsNot Nothing Then
                            oPool.Referat = lReferat
                            ' Without this loop the cached masks would keep the old Referat until
                            ' the next RefreshMaskenList.
                            For Each oMsk As WDMMaskenClass In Masken.Values
                                If oMsk.PoolId = lPoolId Then oMsk.Referat = lReferat
                            Next oMsk
                        Else
                            ' The pool is not cached, so both lists are reread from the database
                            ' instead.
                            RefreshMaskenList()
                        End If
                        ChangePoolRef = True
                    End If
                End Using
            End Using
            vLastWrite = _DataProvider.GetLastWrite(RootDBName)
            msDBName = String.Empty

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "ChangePoolRef", Nothing)
        Finally
            msDBName = String.Empty
        End Try
    End Function 'ChangePoolRef

    ''' <summary>
    ''' Löscht einen Ordner inklusive aller betroffenen Masken und Datensätze. Funktion steht nur im Administrationsmodus zur Verfügung.
    ''' </summary>
    ''' <param name="lPoolId">Ordner-ID</param>
    Public Function AdminDeletePool(ByVal lPoolId As Integer) As Boolean
        If Not gbAdmin Then
            Err.Raise(416, ,
                      "Die Funktion AdminDeletePool steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If

        If Not mbLicence Then Return False
        Return DeletePool(lPoolId)
    End Function 'AdminDeletePool

    ''' <summary>
    ''' Deletes a pool in one of two layouts chosen by mbSQL. With SQL, the rows with that lPoolId
    ''' are removed from the pool, mask, data and variable tables in one transaction. Otherwise only
    ''' the pool and mask rows are removed from the root DB, and the pool's own database file and
    ''' the directory msDBBaseName are deleted separately. The Boolean result does not tell whether
    ''' QueryDeletePool handlers cancelled the deletion.
    ''' </summary>
    Friend Function DeletePool(ByVal lPoolId As Integer) As Boolean
        If mbSQL Then
            _DeletePool(lPoolId, New String() {_DataProvider.TBLPOOL, _DataProvider.TBLMASKEN, _DataProvider.TBLDATEN, _DataProvider.TBLVARS})

        Else
            'kein DefaultData
            Dim sPoolFilePath As String
            Try
                _DeletePool(lPoolId, New String() {_DataProvider.TBLPOOL, _DataProvider.TBLMASKEN})
                ' With year 0 the default indexer yields the same name that GetDaten opens as the
                ' main pool database, as opposed to a per-year supplement database.
                sPoolFilePath = Me(lPoolId, 0)
                If File.Exists(sPoolFilePath) Then General.FileSystem.KillFile(sPoolFilePath, True)
                Try
                    ' A non-recursive delete only succeeds on an empty directory. Any error is
                    ' swallowed, so a directory still in use does not fail the call.
                    Directory.Delete(msDBBaseName, False)
                Catch
                End Try

            Catch ex As Exception
                ThrowException(ex, "DeletePool", Nothing)
            End Try
        End If

        Return True
    End Function 'DeletePool

    ''' <summary>
    ''' Deletes every row with the given lPoolId from each table in tables, in the given order,
    ''' inside one transaction. A failing statement rolls back all earlier deletes. The lists are
    ''' first reloaded without signalling, so the mask count passed to QueryDeletePool matches the
    ''' database. For example, a pool holding 3 of 10 masks is reported with nMasken 3.
    ''' </summary>
    Private Sub _DeletePool(ByVal lPoolId As Integer, ByVal tables As IEnumerable(Of String))
        msDBName = String.Empty
        Try
            CheckInit()

            RefreshMaskenList(False)
            Dim nAnzahl As Integer = Masken.Count
            Dim nMasken As Integer = (From msk In Masken.Values.ToArray()
                                      Where msk.PoolId = lPoolId).Count

            Dim bRaise As Boolean = False
            ' When bRaise is True after the event, the method returns without deleting anything
            ' and without an error.
            RaiseEvent QueryDeletePool(lPoolId, nMasken, bRaise)

            If Not bRaise Then

                msDBName = RootDBName
                Using conn As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    Using trans As DbTransaction = conn.BeginTransaction
                        Try
                            Using cmd As DbCommand = conn.CreateCommand()
                                cmd.CommandType = CommandType.Text
                                cmd.Transaction = trans
                                For Each table In tables
                                    ' lPoolId is an Integer, so the formatted statement only ever
                                    ' contains a number, e.g. "DELETE FROM <table> WHERE [lPoolId]
                                    ' = 4".
                                    cmd.CommandText = String.Format("DELETE FROM {0} WHERE [lPoolId] = {1}", table, lPoolId)
                                    cmd.ExecuteNonQuery()
                                Next
                                _DataProvider.WriteInfoTable(conn, trans, Nothing, Now, Nothing)
                                trans.Commit()
                            End Using

                        Catch ex As Exception
                            trans.Rollback()
                            ThrowException(ex, "_DeletePool", Nothing)
                        End Try
                        ' Rebuilds PoolList and Masken and raises MaskenListeChanged, so the
                        ' cached lists drop the deleted pool and its masks.
                        RefreshMaskenList()

                        vLastWrite = _DataProvider.GetLastWrite(RootDBName)
                    End Using
                End Using

            End If

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "_DeletePool", Nothing)
        Finally
            msDBName = String.Empty
        End Try
    End Sub 'DeletePool

#End Region 'Creating / Deleting Pools

    ''' <summary>
    ''' Liest die Masken der DB erneut ein
    ''' </summary>
    ''' <remarks>
    ''' Wird nach der Konversion von Mdb-DBs (V5/6) nach Accpack (V7) benötigt
    ''' </remarks>
    Public Sub RefreshMaskenList(Optional ByVal bSignal As Boolean = True)
        ' Rebuilds PoolList and Masken from the root database. Without a licence both become empty
        ' collections and nothing is read. In MODE_NONE only CheckInit runs, and an error still in
        ' Err while the mode remains MODE_NONE becomes an RADatabaseException. In any other mode
        ' the root-DB version is checked once, guarded by mbRootDBChecked. Pools and masks are
        ' then read over one connection.
        msDBName = String.Empty

        If Not mbLicence Then
            PoolList = New colWdmPools
            Masken = New colWDMMasken
            Exit Sub
        End If

        If mProgMode = WDMPROGMODES.MODE_NONE Then
            CheckInit()
            If Err.Number <> 0 AndAlso mProgMode = WDMPROGMODES.MODE_NONE Then
                If Tracer.RADebugFlag(XPtraceSysDebug.RATRACE_Datenbank) Then
                    Tracer.Monitor("RefreshMaskenList",
                                   "keine WDM-DB-Initialisierung möglich!")
                End If
                Throw New RADatabaseException("Die WDM-Datenbank konnte nicht initialisiert werden.")
            End If
        Else
            msDBName = RootDBName
            Dim connRootDB As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
            Try
                'Sicherstellen, daß die (ggfs) neueste Version
                'der WDM vorliegt:
                If Not mbRootDBChecked Then
                    Dim nVersion As Integer
                    ' UpdateRootDB runs when the info table can't be read or reports a version
                    ' other than 3. The current nVersion is passed on, and it is 0 when the read
                    ' set nothing.
                    If Not ReadInfoTable(connRootDB, nVersion, Nothing, Nothing) OrElse Not nVersion = 3 Then
                        ' The root connection is released before UpdateRootDB and a new one is
                        ' opened afterwards for the reads below.
                        connRootDB.Dispose()
                        UpdateRootDB(nVersion)
                        connRootDB = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    End If
                    mbRootDBChecked = True
                End If

                ' Order is required, because ReadMaskenList resolves each mask's pool through the
                ' PoolList built here.
                ReadPoolList(connRootDB)
                ReadMaskenList(connRootDB)
                ' _DeletePool passes False here, so its preliminary refresh does not notify
                ' listeners.
                If bSignal Then RaiseEvent MaskenListeChanged()

                vLastWrite = _DataProvider.GetLastWrite(RootDBName)

            Catch ex As Exception
                _Tracer.LogErr(ex)
                ThrowException(ex, "RefreshMaskenList", Nothing)
            Finally
                ' Disposes whichever connection is current, including one reopened after an
                ' update.
                connRootDB.Dispose()
                msDBName = String.Empty
            End Try
        End If 'If mProgMode = wdmprogmode_none Then
    End Sub 'RefreshMaskenList

    ''' <summary>
    ''' Liest die Ordner der Root-DB ein
    ''' </summary>
    ''' <param name="connRootDB"></param>
    Private Sub ReadPoolList(ByVal connRootDB As DbConnection)
        ' Replaces PoolList with a new collection filled from every row of the pool table. An
        ' error on one row is only logged and that row is skipped, so the remaining pools still
        ' load. A null PoolGUID becomes an empty string; any other GUID is stored in braced form.
        Try
            If PoolList IsNot Nothing Then PoolList = Nothing
            PoolList = New colWdmPools

            Dim sPoolGUID As String

            Using cmd As DbCommand = connRootDB.CreateCommand
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "SELECT * FROM " & _DataProvider.TBLPOOL
                Using reader As DbDataReader = cmd.ExecuteReader
                    If reader.HasRows Then
                        While reader.Read
                            Try
                                sPoolGUID = ""
                                If Not IsDBNull(reader("PoolGUID")) Then
                                    sPoolGUID = CType(reader("PoolGUID"), Guid).ToString("B").Trim
                                End If
                                PoolList.Add(CType(reader("lPoolId"), Integer),
                                             sPoolGUID,
                                             reader("sPoolBeschreibung").ToString.Trim,
                                             CType(reader("lReferat"), Integer))

                            Catch ex As Exception
                                _Tracer.LogErr(ex)
                            End Try
                        End While
                    End If
                End Using
            End Using

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "ReadPoolList", Nothing)
        End Try
    End Sub 'ReadPoolList

    ''' <summary>
    ''' Liest die Masken der Root-DB ein
    ''' </summary>
    ''' <param name="connRootDB"></param>
    Private Sub ReadMaskenList(ByVal connRootDB As DbConnection)
        ' Replaces Masken with the masks whose pool is present in PoolList, so ReadPoolList must
        ' run first. A null lPoolId is treated as 0, which only matches if a pool with id 0 was
        ' loaded. Masks without a loaded pool are logged, reported in a message box and left out.
        ' Unlike ReadPoolList, an error on any row ends the whole read through ThrowException.
        Try
            If Masken IsNot Nothing Then Masken = Nothing
            Masken = New colWDMMasken

            Dim lPoolID As Integer
            Dim sMaskenGUID As String
            Using cmd As DbCommand = connRootDB.CreateCommand()
                cmd.CommandType = CommandType.Text
                cmd.CommandText = "SELECT [lMaskenId], [MaskenGUID], [sMaskenName], [sMaskenBeschreibung], [lPoolId], [bMaskeIsText], [lStatus], [sPublisher], [LastChanged], [lBenutzerNr], [sMaskenText] FROM " & _DataProvider.TBLMASKEN
                Using reader As DbDataReader = cmd.ExecuteReader
                    If reader.HasRows Then
                        While reader.Read

                            'Rausfiltern aller Masken,
                            'die nicht in einen Ordner eingehängt sind:
                            If IsDBNull(reader("lPoolId")) Then
                                lPoolID = 0
                            Else
                                lPoolID = reader("lPoolId")
                            End If
                            Dim oPool As WDMPoolClass = PoolList(lPoolID)
                            If oPool IsNot Nothing Then
                                Dim oMsk As WDMMaskenClass
                                ' Null status, publisher, change date and user number become 0,
                                ' "", "" and 0, and Referat is taken from the pool, e.g. a mask in
                                ' pool 5 with Referat 12 gets Referat 12.
                                oMsk = Masken.Add(reader("lMaskenId"),
                                              If(Not IsDBNull(reader("MaskenGUID")),
                                                 CType(reader("MaskenGUID"), Guid).ToString("B"),
                                                 ""
                                                ).Trim,
                                              reader("sMaskenName").ToString.Trim,
                                              reader("sMaskenBeschreibung").ToString.Trim,
                                              lPoolID,
                                              oPool.Referat,
                                            CType(reader("bMaskeIsText"), Boolean),
                                              CType(If(IsDBNull(reader("lStatus")),
                                                       0,
                                                       reader("lStatus")), WDMMaskenClass.eMSKSTATUS),
                                              If(IsDBNull(reader("sPublisher")),
                                                 "",
                                                 reader("sPublisher")).ToString.Trim,
                                              If(IsDBNull(reader("LastChanged")),
                                                 "",
                                                 CType(reader("LastChanged"), Object)),
                                                CType(IIf(IsDBNull(reader("lBenutzerNr")), 0, reader("lBenutzerNr")), Integer)
                                                )
                                ' The mask text is set after Add, since Add takes no text
                                ' argument; a null column leaves it Nothing.
                                oMsk.MaskenText = CStr(IIf(IsDBNull(reader("sMaskenText")), Nothing, reader("sMaskenText")))

                            Else
                                Dim sMsg As String = "Die Maske " &
                                                     reader("sMaskenName").ToString.Trim &
                                                     " verweist auf den Ordner " &
                                                     reader("lPoolId") &
                                                     ", der nicht existiert."
                                _Tracer.LogInfo(sMsg)
                                ' Shown once for each mask with a missing pool, so several
                                ' orphaned masks produce several messages.
                                RARuntime.Instance.RAMsgBoxEx(sMsg, MsgBoxStyle.OkOnly, "", "", 0)
                            End If
                        End While
                    End If
                End Using 'reader
            End Using

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "ReadMaskenList", Nothing)
        End Try
    End Sub 'ReadMaskenList

    Public Property VarNameSortOrder() As WDMClass.eVARNAMESORTORDER
        Get
            Return mVNSortOrder
        End Get
        Set(ByVal value As WDMClass.eVARNAMESORTORDER)
            ' Values outside 0 to VNSORT_arMat fall back to VNSORT_NONE instead of raising, e.g.
            ' -1 stores VNSORT_NONE.
            If value >= 0 And value <= eVARNAMESORTORDER.VNSORT_arMat Then
                mVNSortOrder = value
            Else
                mVNSortOrder = eVARNAMESORTORDER.VNSORT_NONE
            End If
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds Daten for one pool and an optional file number. Virtual variables are added first.
    ''' Then the pool variables and the file's record are read from the main pool database. If
    ''' mbDataRead is still False after that, the record is read from the supplement database for
    ''' the file's year, which is created on demand. Without a licence Daten is cleared and set to
    ''' Nothing.
    ''' </summary>
    Public Sub GetDaten(ByVal lPoolId As Int32, Optional ByVal sAktenNr As String = "")
        msDBName = String.Empty
        ' Reset on each call, so the check after reading the main pool DB reflects only this call.
        mbDataRead = False
        If Not mbLicence Then
            If Daten IsNot Nothing Then
                Daten.Clear()
                Daten = CType(Nothing, colWdmDaten)
            End If
            Exit Sub
        End If
        Try
#If DEBUG Then
            Tracer.Monitor("WDMDB::GetDaten")
#End If

            ' Pool 0 reads no database, so initialisation is skipped and Daten ends up holding
            ' only the virtual variables.
            If Not lPoolId = 0 Then
                CheckInit()
            End If

            If Daten IsNot Nothing Then
                Daten.Clear()
                Daten = CType(Nothing, colWdmDaten)
            End If

            Daten = New colWdmDaten
            With Daten
                .PoolID = lPoolId
                .AktenNr = sAktenNr
                ' 0 means no known year, and it stays 0 unless the file lookup below succeeds.
                .AktenJahrgang = 0
            End With

            If Not String.IsNullOrEmpty(sAktenNr) Then
                Try
                    Dim oAkt As galvolin.stm.clsAkte
                    oAkt = New galvolin.stm.clsAktenroutinen().getakte_net(sAktenNr,
                                                                  galvolin.stm.clsAktenroutinen.raEnumlleseart.LESEN_NR,
                                                                  True)
                    ' Any failure of the file lookup is ignored and AktenJahrgang stays 0, which
                    ' later rules out the supplement database.
                    Daten.AktenJahrgang = oAkt.lAktenJahrgang
                Catch
                End Try
            End If

            ' Added before any pool data, so these variables are present for pool 0 as well.
            _GetDaten_AddVirtualVars()

            If Not lPoolId = 0 Then
                Dim connPool As DbConnection

                'Masken einlesen
                msDBName = Me(lPoolId, 0)
                ' msDBName names the main pool database while this connection is open. Finally
                ' disposes the connection even when reading throws.
                connPool = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                Try
                    _GetDaten_ReadPoolVars(lPoolId, connPool)
#If DEBUG Then
                    Tracer.Monitor("WDMDB::GetDaten", "PoolVariablen eingelesen: " & Daten.Count)
#End If

                    'DB-insensitive Beispiel!
                    Dim sAktenText As String = GetVarValue("RAA$", String.Empty)

                    'Akten-Datensatz
                    'nicht Jahrgangsabhängig!
                    _GetData_ReadForAkte(lPoolId, sAktenNr, connPool)

                Finally
                    connPool.Dispose()
                End Try

                If Not mbDataRead Then
                    ' The supplement database is used only when supplement DBs are allowed and the
                    ' year is at least MINJAHRGANG.
                    If CanUseSupplementDBs() AndAlso Daten.AktenJahrgang >= MINJAHRGANG Then
                        'Checken, ob Ergänzungs-DB  für diesen Ordner/Jahrgang schon angelegt ist:
                        Dim sDBName As String
                        sDBName = Me(lPoolId, Daten.AktenJahrgang)
                        ' The second File.Exists covers a CreateSupplementDB call that produced no
                        ' file, in which case Daten keeps only what the main database supplied.
                        If Not File.Exists(sDBName) Then
                            CreateSupplementDB(lPoolId, Daten.AktenJahrgang)
                        End If
                        If File.Exists(sDBName) Then
                            'Ergänzungs-DB öffnen und einlesen:
                            msDBName = sDBName
                            connPool = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId, Daten.AktenJahrgang), False)
                            Try
                                _GetData_ReadForAkte(lPoolId, sAktenNr, connPool)

                            Finally
                                connPool.Dispose()
                            End Try
                        End If
                    Else
                        'Akte noch nicht in WDM aufgenommen:
                        Daten.AktenJahrgang = 0
                    End If
                Else
                    ' The record came from the main pool database, so the year is cleared. It
                    ' keeps its value only when the supplement path was taken.
                    Daten.AktenJahrgang = 0
                End If

            End If

#If DEBUG Then
            Tracer.Monitor("WDMDB::GetDaten", "Daten eingelesen: " & Daten.Count)
#End If

            'IF LOG4NET-Feature "Info" eingeschaltet, Loggen 
            'universal per Aufruf - z.B. für Fehlersuche
            '(ENTWICKLER - für Testzwecke - für Prozess-Info)

            If AufParameterAktiv(206) Then
                '*-Logging verwenden
                _Tracer.LogErr("Test-Eintrag für Error-Log")
            End If

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "GetDaten", Nothing)
        Finally
            ' Clears msDBName on every path, including after a supplement database was read.
            msDBName = String.Empty
        End Try
    End Sub 'GetDaten

End Class 'WDMClass
