' Upgrades Jet (OLE DB) database files to the current schema versions, 3 for the root database and
' 4 for each pool database, and reads or writes the version row of their info tables. UpdateRootDB
' checks the stored root version and either rebuilds or alters the root file. For every pool
' listed in the root, it reads that pool's info row through ReadInfoTable and passes outdated
' pools to UpdatePoolDB. A rebuild creates a sibling .NEU file, copies each table into it row by
' row, stamps the new version, and then swaps files so the old one is kept as .SAV. The shared
' field msDBName holds the file being rebuilt and is cleared on exit; the admin entry points are
' gated by gbAdmin, which SetAdminKey sets, and by mbLicence.
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports galvolin.common
Imports galvolin.common.database
Imports galvolin.common.datadefinitions
Imports galvolin.common.generic
Imports galvolin.common.generic.output
Imports galvolin.common.[In]
Imports galvolin.common.[out].General
Imports galvolin.common.ramain
Imports galvolin.common.routines
Partial Public Class WDMClass

#Region "Fields"
#End Region

    ''' <summary>
    ''' Brings the root database from lOldVersion to version 3. A stored 3 does nothing, and SQL
    ''' mode skips everything. Versions 0 and 1 rebuild the file, version 2 is altered in place, and
    ''' any other number only shows a message. Pools listed in the root are upgraded along the way,
    ''' and errors from any step go to ThrowException under this method's name.
    ''' </summary>
    Private Sub UpdateRootDB(lOldVersion As Integer)
        If mbSQL = False Then
            ' Cleared before the version check, so no name left over from an earlier update
            ' survives, even when no update runs.
            msDBName = String.Empty
            If lOldVersion <> 3 Then
                Try
                    ' The user acknowledges this information box before any file is touched; the
                    ' target version is fixed at 3.
                    RARuntime.Instance.RAMsgBoxEx("Root-Datenbank wird von Version " & lOldVersion & " auf Version " & 3 & " aktualisiert.", "TVM", MessageBoxIcon.Information, MessageBoxButtons.OK)
                    Select Case lOldVersion
                        Case 0, 1

                            ' The new root file sits beside the old one with .NEU in place of
                            ' .MDB, so ROOT.MDB becomes ROOT.NEU. msDBName holds that name while
                            ' the copy runs.
                            msDBName = Replace(RootDBName, ".MDB", ".NEU")
                            ' An empty file is created and then given the version-3 tables, so the
                            ' rows copied below land in the current schema rather than the old
                            ' one.
                            CreateMDB(msDBName)
                            ' The .NEU file is opened directly by path through the Jet provider
                            ' and stays open until all tables and the info row are written.
                            Using connMIS = New OleDbConnection("Provider=" & JETPROVIDER & ";Data Source=" & Replace(RootDBName, ".MDB", ".NEU") & ";Jet OLEDB:Database Password=" & PWD & ";")
                                connMIS.Open()
                                CreateTablePool(connMIS, False)
                                CreateTableMasken(connMIS, False, True)
                                CreateTableInfo(connMIS)
                                ' Source rows are read from the existing root through the data
                                ' provider, while inserts go to the new file through connMIS; both
                                ' connections stay open for the whole copy.
                                Using connSource = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                                    'Pool
                                    Using sourceCommand = connSource.CreateCommand
                                        sourceCommand.CommandType = CommandType.Text
                                        sourceCommand.CommandText = "SELECT * FROM " & _DataProvider.TBLPOOL
                                        Using sourceCopyReader = sourceCommand.ExecuteReader
                                            Using targetCommand = connMIS.CreateCommand
                                                targetCommand.CommandType = CommandType.Text
                                                ' TOP 1 only gives the adapter the table schema and
                                                ' a single-table SELECT from which the command
                                                ' builder derives its INSERT. The freshly created
                                                ' table is empty, so Fill loads no rows.
                                                targetCommand.CommandText = "SELECT TOP 1 * FROM " & _DataProvider.TBLPOOL
                                                Dim q As New OleDbDataAdapter(targetCommand)
                                                Using cb As New OleDbCommandBuilder(q)
                                                    Using dt As New DataTable
                                                        q.Fill(dt)
                                                        ' Source rows are streamed from the reader, and each
                                                        ' becomes one new DataRow in the target table.
                                                        While sourceCopyReader.Read
                                                            Dim newInsertCopyRow As DataRow = dt.NewRow
                                                            newInsertCopyRow("lPoolId") = sourceCopyReader("lPoolId")
                                                            ' Each listed pool is checked before its root row is
                                                            ' copied, so pool files reach version 4 during the
                                                            ' root rebuild.
                                                            Dim lPoolId = CInt(sourceCopyReader("lPoolId"))
                                                            Dim poolInfoDBVersion As Integer
                                                            Dim poolInfoExist As Boolean
                                                            Dim poolInfoDBVersionObject As Object
                                                            Dim poolInfoLastWrittenObject As Object
                                                            Dim poolInfoLastCheckedObject As Object
                                                            Using connPool = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                                                                ' ReadInfoTable fills a ByRef output only when it is
                                                                ' passed something other than Nothing. Passing -1
                                                                ' therefore requests the version, and Nothing for
                                                                ' both dates leaves them unread. An empty info table
                                                                ' leaves the -1 in place, and a failed read turns it
                                                                ' into 0.
                                                                poolInfoDBVersionObject = -1
                                                                poolInfoLastWrittenObject = Nothing
                                                                poolInfoLastCheckedObject = Nothing
                                                                poolInfoExist = ReadInfoTable(connPool, poolInfoDBVersionObject, poolInfoLastWrittenObject, poolInfoLastCheckedObject)
                                                                ' The Object output is converted to Integer here, so
                                                                ' -1, 0 or the stored version drives the decision
                                                                ' below.
                                                                poolInfoDBVersion = poolInfoDBVersionObject
                                                            End Using
                                                            ' For example, a pool reporting 3 is upgraded from
                                                            ' 3. A pool whose read failed arrives with 0 and
                                                            ' exist False, so it takes the full rebuild. An
                                                            ' empty info table leaves -1, which UpdatePoolDB
                                                            ' answers only with its not-implemented message.
                                                            If poolInfoDBVersion < 4 Or poolInfoExist = False Then
                                                                ' UpdatePoolDB clears msDBName on entry and in its
                                                                ' Finally block, so after this call msDBName no
                                                                ' longer holds the root's .NEU name.
                                                                UpdatePoolDB(poolInfoDBVersion, lPoolId)
                                                            End If
                                                            newInsertCopyRow("PoolGUID") = sourceCopyReader("PoolGUID")
                                                            newInsertCopyRow("sPoolBeschreibung") = sourceCopyReader("sPoolBeschreibung")
                                                            newInsertCopyRow("lReferat") = sourceCopyReader("lReferat")
                                                            dt.Rows.Add(newInsertCopyRow)
                                                            ' Update sends only rows in the Added state and
                                                            ' marks them unchanged afterwards. Calling it per
                                                            ' row therefore inserts each row once and never
                                                            ' resends earlier ones.
                                                            q.Update(dt)
                                                        End While
                                                    End Using
                                                End Using
                                            End Using
                                        End Using
                                    End Using
                                    'Masken
                                    Using sourceCommand = connSource.CreateCommand
                                        sourceCommand.CommandType = CommandType.Text
                                        ' Mask rows are copied with the same row-by-row pattern as
                                        ' pool rows.
                                        sourceCommand.CommandText = "SELECT * FROM " & _DataProvider.TBLMASKEN
                                        Using sourceCopyReader = sourceCommand.ExecuteReader
                                            Using targetCommand = connMIS.CreateCommand
                                                sourceCommand.CommandType = CommandType.Text
                                                targetCommand.CommandText = "SELECT TOP 1 * FROM " & _DataProvider.TBLMASKEN
                                                Using q As New OleDbDataAdapter(targetCommand)
                                                    Using cB As New OleDbCommandBuilder(q)
                                                        Using dt As New DataTable
                                                            q.Fill(dt)
                                                            While sourceCopyReader.Read
                                                                Dim newInsertCopyRow As DataRow = dt.NewRow
                                                                newInsertCopyRow("lMaskenId") = sourceCopyReader("lMaskenId")
                                                                newInsertCopyRow("MaskenGUID") = sourceCopyReader("MaskenGUID")
                                                                newInsertCopyRow("sMaskenName") = sourceCopyReader("sMaskenName")
                                                                newInsertCopyRow("sMaskenBeschreibung") = sourceCopyReader("sMaskenBeschreibung")
                                                                newInsertCopyRow("lPoolId") = sourceCopyReader("lPoolId")
                                                                newInsertCopyRow("sMaskenText") = sourceCopyReader("sMaskenText")
                                                                newInsertCopyRow("bMaskeIsText") = sourceCopyReader("bMaskeIsText")
                                                                ' A version-0 source is treated as having no
                                                                ' LastChanged or lStatus values: LastChanged is
                                                                ' stamped with the current time, and lStatus keeps
                                                                ' the new table's default.
                                                                If lOldVersion < 1 Then
                                                                    newInsertCopyRow("LastChanged") = Now()
                                                                Else
                                                                    newInsertCopyRow("LastChanged") = sourceCopyReader("LastChanged")
                                                                    newInsertCopyRow("lStatus") = sourceCopyReader("lStatus")
                                                                End If
                                                                ' The user number is reset to 0 on every copied
                                                                ' mask, whatever the source held.
                                                                newInsertCopyRow("lBenutzerNr") = 0
                                                                dt.Rows.Add(newInsertCopyRow)
                                                                q.Update(dt)
                                                            End While
                                                        End Using
                                                    End Using
                                                End Using
                                            End Using
                                        End Using
                                    End Using
                                    'Info
                                    _DataProvider.WriteInfoTable(connMIS, Nothing, 3, Now, Now)
                                End Using
                            End Using
                            ' The swap runs only after both connections are disposed, so neither
                            ' file is held open. The old root becomes .SAV, replacing any earlier
                            ' backup, and the .NEU file takes the original name.
                            Rename(RootDBName, Replace(RootDBName, ".MDB", ".SAV"))
                            Rename(Replace(RootDBName, ".MDB", ".NEU"), RootDBName)
                        ' Version 2 differs from 3 only by the Sicherung column of the info table,
                        ' so the root is altered in place and no rows are copied.
                        Case 2
                            msDBName = Replace(RootDBName, ".MDB", ".NEU")
                            Using connSource = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                                Using cmand As DbCommand = connSource.CreateCommand
                                    cmand.CommandType = CommandType.Text
                                    ' The column is added to the root's own info table through the
                                    ' source connection; WriteInfoTable then stamps version 3 with
                                    ' the current time for both dates.
                                    cmand.CommandText = "ALTER TABLE " & _DataProvider.TBLINFO & " ADD COLUMN [Sicherung] INT 0;"
                                    cmand.ExecuteNonQuery()
                                End Using
                                'Info
                                _DataProvider.WriteInfoTable(connSource, Nothing, 3, Now, Now)
                                ' The pools are checked as in the rebuild path, but no pool rows
                                ' are copied into the root.
                                Using sourceCommand = connSource.CreateCommand
                                    sourceCommand.CommandType = CommandType.Text
                                    sourceCommand.CommandText = "SELECT * FROM " & _DataProvider.TBLPOOL
                                    Using sourceFillTableReader = sourceCommand.ExecuteReader
                                        While sourceFillTableReader.Read
                                            ' Each pool listed in the root pool table is opened
                                            ' through its own connection string to read its
                                            ' version.
                                            Dim lPoolId = CInt(sourceFillTableReader("lPoolId"))
                                            Dim poolInfoDBVersion As Integer
                                            Dim poolInfoDBVersionObject As Object
                                            Dim poolInfoLastWrittenObject As Object
                                            Dim poolInfoLastCheckedObject As Object
                                            Dim poolInfoExist As Boolean
                                            Using connPool = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                                                poolInfoDBVersionObject = -1
                                                poolInfoLastWrittenObject = Nothing
                                                poolInfoLastCheckedObject = Nothing
                                                poolInfoExist = ReadInfoTable(connPool, poolInfoDBVersionObject, poolInfoLastWrittenObject, poolInfoLastCheckedObject)
                                                poolInfoDBVersion = poolInfoDBVersionObject
                                            End Using
                                            ' Here versions 0 and -1 are excluded, so a pool whose
                                            ' info read failed or whose info table is empty is
                                            ' left alone. For example, 3 is upgraded, while 4 with
                                            ' an info row is not.
                                            If poolInfoDBVersion > 0 AndAlso (poolInfoDBVersion < 4 Or poolInfoExist = False) Then
                                                UpdatePoolDB(poolInfoDBVersion, lPoolId)
                                            End If
                                        End While
                                    End Using
                                End Using
                            End Using
                        Case Else
                            ' Any other stored version, including negative ones, only reports that
                            ' no update path exists; the file is left unchanged.
                            MsgBox("Aktualisierung von Version " & lOldVersion & " noch nicht implementiert.")
                    End Select
                Catch ex As Exception
                    ThrowException(ex, "UpdateRootDB", Nothing)
                Finally
                    ' Runs on success and on error, so msDBName never keeps the .NEU name after
                    ' the update returns.
                    msDBName = String.Empty
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Brings a pool database from lOldVersion to version 4; version 4 itself and SQL mode do
    ''' nothing. Versions 0 and 1 rebuild the pool file with masks, variables and data copied over.
    ''' Version 3 adds the Sicherung column in place. Numbers without a case only report a missing
    ''' update path.
    ''' </summary>
    Private Sub UpdatePoolDB(lOldVersion As Integer, lPoolId As Integer)

        If mbSQL = False Then
            msDBName = String.Empty
            If lOldVersion <> 4 Then
                Try
                    RARuntime.Instance.RAMsgBoxEx($"Pool-Datenbank für den Pool {lPoolId} wird von Version {lOldVersion} auf Version {4} aktualisiert.", "TVM", MessageBoxIcon.Information, MessageBoxButtons.OK)
                    Select Case lOldVersion
                        Case 0, 1
                            ' The pool file path comes from the class's default property, called
                            ' with the pool id and 0. The new file is that path with .NEU in place
                            ' of .MDB.
                            msDBName = Me(lPoolId, 0)
                            CreateMDB(Replace(msDBName, ".MDB", ".NEU"))
                            Using connMIS = New OleDbConnection("Provider=" & JETPROVIDER & ";Data Source=" & Replace(msDBName, ".MDB", ".NEU") & ";Jet OLEDB:Database Password=" & PWD & ";")
                                connMIS.Open()
                                ' The new file receives the version-4 tables before any row is
                                ' copied into it.
                                CreateTableMasken(connMIS, False, False)
                                CreateTableVars(connMIS, False)
                                CreateTableDaten(connMIS)
                                CreateTableInfo(connMIS)
                                ' Source rows come from the pool's current file through the data
                                ' provider, and inserts go to the .NEU file.
                                Using connSource = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                                    'Masken
                                    Using sourceCommand = connSource.CreateCommand
                                        sourceCommand.CommandType = CommandType.Text
                                        sourceCommand.CommandText = "SELECT * FROM " & _DataProvider.TBLMASKEN
                                        Using sourceCopyReader = sourceCommand.ExecuteReader
                                            Using targetCommand = connMIS.CreateCommand
                                                targetCommand.CommandType = CommandType.Text
                                                targetCommand.CommandText = "SELECT TOP 1 * FROM " & _DataProvider.TBLMASKEN
                                                Using q As New OleDbDataAdapter(targetCommand)
                                                    Using cB As New OleDbCommandBuilder(q)
                                                        Using dt As New DataTable
                                                            q.Fill(dt)
                                                            While sourceCopyReader.Read
                                                                Dim newInsertCopyRow As DataRow = dt.NewRow
                                                                ' Masks are copied column by column, so any column
                                                                ' not named here takes the new table's default.
                                                                newInsertCopyRow("lMaskenId") = sourceCopyReader("lMaskenId")
                                                                newInsertCopyRow("MaskenGUID") = sourceCopyReader("MaskenGUID")
                                                                newInsertCopyRow("sMaskenName") = sourceCopyReader("sMaskenName")
                                                                newInsertCopyRow("sMaskenBeschreibung") = sourceCopyReader("sMaskenBeschreibung")
                                                                newInsertCopyRow("lPoolId") = sourceCopyReader("lPoolId")
                                                                newInsertCopyRow("sMaskenText") = sourceCopyReader("sMaskenText")
                                                                newInsertCopyRow("bMaskeIsText") = sourceCopyReader("bMaskeIsText")
                                                                ' As in the root rebuild, a version-0 pool gets
                                                                ' LastChanged set to now and lStatus left at its
                                                                ' default.
                                                                If lOldVersion < 1 Then
                                                                    newInsertCopyRow("LastChanged") = Now()
                                                                Else
                                                                    newInsertCopyRow("LastChanged") = sourceCopyReader("LastChanged")
                                                                    newInsertCopyRow("lStatus") = sourceCopyReader("lStatus")
                                                                End If
                                                                newInsertCopyRow("lBenutzerNr") = 0
                                                                dt.Rows.Add(newInsertCopyRow)
                                                                q.Update(dt)
                                                            End While
                                                        End Using
                                                    End Using
                                                End Using
                                            End Using
                                        End Using
                                    End Using

                                    'Vars
                                    Using sourceCommand = connSource.CreateCommand
                                        sourceCommand.CommandType = CommandType.Text
                                        ' Variables are copied by the four listed columns only;
                                        ' any other source column is dropped.
                                        sourceCommand.CommandText = "SELECT * FROM " & _DataProvider.TBLVARS

                                        Using sourceCopyReader = sourceCommand.ExecuteReader
                                            Using targetCommand = connMIS.CreateCommand
                                                targetCommand.CommandType = CommandType.Text
                                                targetCommand.CommandText = "SELECT TOP 1 * FROM " & _DataProvider.TBLVARS
                                                Using q As New OleDbDataAdapter(targetCommand)
                                                    Using cB As New OleDbCommandBuilder(q)
                                                        Using dt As New DataTable
                                                            q.Fill(dt)
                                                            While sourceCopyReader.Read
                                                                Dim newInsertCopyRow As DataRow = dt.NewRow
                                                                newInsertCopyRow("sName") = sourceCopyReader("sName")
                                                                newInsertCopyRow("sBeschreibung") = sourceCopyReader("sBeschreibung")
                                                                newInsertCopyRow("lTyp") = sourceCopyReader("lTyp")
                                                                newInsertCopyRow("sUsed") = sourceCopyReader("sUsed")
                                                                dt.Rows.Add(newInsertCopyRow)
                                                                q.Update(dt)
                                                            End While
                                                        End Using
                                                    End Using
                                                End Using
                                            End Using
                                        End Using
                                    End Using
                                    'Daten
                                    Using sourceCommand = connSource.CreateCommand
                                        sourceCommand.CommandType = CommandType.Text
                                        sourceCommand.CommandText = "SELECT * FROM " & _DataProvider.TBLDATEN
                                        ' Data rows are copied with the same per-row insert
                                        ' pattern, keyed by file number and variable name.
                                        Using sourceCopyReader = sourceCommand.ExecuteReader
                                            Using targetCommand = connMIS.CreateCommand
                                                targetCommand.CommandType = CommandType.Text
                                                targetCommand.CommandText = "SELECT TOP 1 * FROM " & _DataProvider.TBLDATEN
                                                Using q As New OleDbDataAdapter(targetCommand)
                                                    Using cB As New OleDbCommandBuilder(q)
                                                        Using dt As New DataTable
                                                            q.Fill(dt)
                                                            While sourceCopyReader.Read
                                                                Dim newInsertCopyRow As DataRow = dt.NewRow
                                                                newInsertCopyRow("AktenNr") = sourceCopyReader("AktenNr")
                                                                ' The notary number is copied only in MODE_VOLLZUG;
                                                                ' in other program modes the target row keeps the
                                                                ' column default.
                                                                If mProgMode = WDMPROGMODES.MODE_VOLLZUG Then
                                                                    newInsertCopyRow("lNotarNr") = sourceCopyReader("lNotarNr")
                                                                End If
                                                                newInsertCopyRow("sName") = sourceCopyReader("sName")
                                                                newInsertCopyRow("Value") = sourceCopyReader("Value")
                                                                dt.Rows.Add(newInsertCopyRow)
                                                                q.Update(dt)
                                                            End While
                                                        End Using
                                                    End Using
                                                End Using
                                            End Using
                                        End Using
                                    End Using
                                    'Info
                                    _DataProvider.WriteInfoTable(connMIS, Nothing, 4, Now, Now)
                                End Using
                            End Using
                            ' Both renames read the path again from the default property. The old
                            ' pool file becomes .SAV, replacing an earlier backup, and the rebuilt
                            ' .NEU file takes its place.
                            Rename(Me(lPoolId, 0), Replace(Me(lPoolId, 0), ".MDB", ".SAV"))
                            Rename(Replace(Me(lPoolId, 0), ".MDB", ".NEU"), Me(lPoolId, 0))
                        Case 3
                            ' Version 3 needs no copy, so the existing pool file is opened
                            ' directly by path and altered.
                            msDBName = Me(lPoolId, 0)
                            Using connMIS = New OleDbConnection("Provider=" & JETPROVIDER & ";Data Source=" & msDBName & ";Jet OLEDB:Database Password=" & PWD & ";")
                                connMIS.Open()
                                'Sicherung eintragen
                                Using cmand As DbCommand = connMIS.CreateCommand
                                    cmand.CommandType = CommandType.Text
                                    ' Adds the Sicherung column to the pool's info table;
                                    ' WriteInfoTable then stamps version 4 with the current time
                                    ' for both dates.
                                    cmand.CommandText = "ALTER TABLE " & _DataProvider.TBLINFO & " ADD COLUMN [Sicherung] INT 0;"
                                    cmand.ExecuteNonQuery()
                                End Using

                                'Info
                                _DataProvider.WriteInfoTable(connMIS, Nothing, 4, Now, Now)
                                connMIS.Close()
                            End Using
                        Case 2
                        Case Else
                            MsgBox("Aktualisierung von Version " & lOldVersion & " noch nicht implementiert.", MsgBoxStyle.OkOnly, "TVM - Update PoolDB")
                            ' Leaving early still runs the Finally block, so msDBName is reset on
                            ' this path too.
                            Exit Sub

                    End Select
                Catch ex As Exception
                    ' Errors are passed on under this method's name, after which the Finally block
                    ' clears msDBName.
                    ThrowException(ex, "UpdatePoolDB", Nothing)
                Finally
                    msDBName = String.Empty
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves sSource to sDest. An existing sDest is deleted first because File.Move throws when the
    ''' target already exists, which lets repeated upgrades overwrite an old .SAV file.
    ''' </summary>
    Private Sub Rename(sSource As String, sDest As String)
        If System.IO.File.Exists(sDest) Then
            Global.galvolin.common.[out].General.FileSystem.KillFile(sDest, True)
        End If
        System.IO.File.Move(sSource, sDest)
    End Sub

    Private Sub UpdateDB_SQL(lOldVersion As Integer)
    End Sub

    ''' <summary>
    ''' [Set or read admin mode on the controller. Change the admin mode for other controllers if required with SetAndReadAdminKey.]()
    ''' </summary>
    ''' <param name="AdminKey">[administration key]()</param>
    ''' <returns>[the new admin mode]()</returns>
    Public Function SetAdminKey(AdminKey As String) As Boolean
        ' Admin mode is on only when the key equals the literal. Any other key, including Nothing,
        ' switches it off rather than leaving the previous mode in place.
        gbAdmin = (AdminKey = "GS")
        Return gbAdmin
    End Function

    ''' <summary>
    ''' Returns the current mode
    ''' </summary>
    ''' <returns>true, if the controller is in admin mode</returns>
    Public ReadOnly Property AdminMode() As Boolean
        Get
            ' Reflects gbAdmin, which SetAdminKey sets.
            Return gbAdmin
        End Get
    End Property

    ''' <summary>
    ''' Non-admin callers get an error raised, and without mbLicence the result is False. lPoolId is
    ''' passed on as the read target: Nothing means the root, and an integer means that pool. The
    ''' remaining parameters are passed by value, so values read stay in this function's copies and
    ''' only the Boolean reaches the caller. A non-Nothing argument still marks that field for
    ''' reading.
    ''' </summary>
    Public Function AdminReadInfoTable(Optional lPoolId = Nothing, Optional DBVersion = Nothing, Optional LastWritten = Nothing, Optional LastChecked = Nothing) As Boolean
        If Not gbAdmin Then
            Err.Raise(0, , "Die Funktion AdminReadInfoTable steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If
        If Not mbLicence Then
            Return False
        End If
        Return ReadInfoTable(lPoolId, DBVersion, LastWritten, LastChecked)

    End Function

    ''' <summary>
    ''' [Read the content of the info table.]()
    ''' </summary>
    ''' <param name="vDB">if <c>null</c> read the Root-database, <c>pool id</c> Read the specified Pool-Database</param>
    ''' <param name="DBVersion">[The version of the database]()</param>
    ''' <param name="LastWritten">[The date of the last update]()</param>
    ''' <param name="LastChecked">[The date of the last database test]()</param>
    ''' <returns>[TRUE if the info table is availabel]()</returns>
    Private Function ReadInfoTable(Optional vDB As Object = Nothing, Optional ByRef DBVersion As Object = Nothing, Optional ByRef LastWritten As Object = Nothing, Optional ByRef LastChecked As Object = Nothing) As Boolean
        ' Resolves vDB to a connection and delegates to the overload that takes a connection. Only
        ' a connection opened here is closed in Finally; a passed-in OleDbConnection stays open
        ' for its owner.
        Dim connDB As DbConnection
        Dim bCloseDB As Boolean = False
        Dim bReturn As Boolean = False

        If mbSQL Then
            ' SQL mode goes to the separate reader, which accepts a SqlConnection where this one
            ' accepts an OleDbConnection.
            bReturn = ReadInfoTable_SQL(vDB, DBVersion, LastWritten, LastChecked)
        Else
            connDB = Nothing
            Try
                If IsNothing(vDB) Then
                    connDB = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    bCloseDB = True
                ElseIf TypeOf vDB Is OleDbConnection Then
                    connDB = DirectCast(vDB, OleDbConnection)
                Else
                    ' Any other value is treated as a pool id through CInt. If the conversion or
                    ' the connection fails, the empty Catch leaves bReturn False.
                    Dim lPoolId = CInt(vDB)
                    connDB = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                    bCloseDB = True
                End If
                ' connDB is typed DbConnection, so this call binds to the public overload that
                ' takes a connection, not back to this one.
                bReturn = ReadInfoTable(connDB, DBVersion, LastWritten, LastChecked)
            Catch
            Finally
                If bCloseDB AndAlso connDB IsNot Nothing Then
                    connDB.Close()
                End If
            End Try
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns a Reader for the Info-Table
    ''' </summary>
    ''' <param name="connDB">A established connection to the database</param>
    ''' <param name="DBVersion">[The version of the database]()</param>
    ''' <param name="LastWritten">[The date of the last update]()</param>
    ''' <param name="LastChecked">[The date of the last database test]()</param>
    ''' <returns>[TRUE if the info table is availabel]()</returns>
    Public Function ReadInfoTable(ByVal connDB As DbConnection, Optional ByRef DBVersion As Object = Nothing, Optional ByRef LastWritten As Object = Nothing, Optional ByRef LastChecked As Object = Nothing) As Boolean
        ' Only the first row of the info table is read. A ByRef output is filled only when the
        ' caller passed a non-Nothing value, which is how callers choose fields. An empty table
        ' returns False and leaves those outputs as passed. On an error the exception is logged, a
        ' requested DBVersion becomes 0, and the result is False.
        Dim bReturn As Boolean = False
        Try
            Using cmand As DbCommand = connDB.CreateCommand
                cmand.CommandType = CommandType.Text
                cmand.CommandText = "SELECT * FROM " & _DataProvider.TBLINFO
                Using sourceCopyReader = cmand.ExecuteReader
                    If sourceCopyReader.HasRows Then
                        sourceCopyReader.Read()
                        If Not IsNothing(DBVersion) Then DBVersion = sourceCopyReader("DBVersion")
                        If Not IsNothing(LastWritten) Then LastWritten = sourceCopyReader("LastWritten")
                        If Not IsNothing(LastChecked) Then LastChecked = sourceCopyReader("LastChecked")
                        bReturn = True
                    End If
                End Using
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            If Not IsNothing(DBVersion) Then DBVersion = 0
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' [Read the content of the info table.]()
    ''' </summary>
    ''' <param name="vDB">if <c>null</c> read the Root-database, <c>SQLConnection</c> Read the specified SQLConnection</param>
    ''' <param name="DBVersion">[The version of the database]()</param>
    ''' <param name="LastWritten">[The date of the last update]()</param>
    ''' <param name="LastChecked">[The date of the last database test]()</param>
    ''' <returns>[TRUE if the info table is available]()</returns>
    Private Function ReadInfoTable_SQL(Optional vDB As Object = Nothing, Optional ByRef DBVersion As Object = Nothing, Optional ByRef LastWritten As Object = Nothing, Optional ByRef LastChecked As Object = Nothing) As Boolean
        ' Only a passed SqlConnection is used as given. Nothing or any other value, including a
        ' pool id, reads through the data provider's main connection string.
        Dim targetConnection As DbConnection
        Dim bCloseDB As Boolean
        If IsNothing(vDB) Then
            targetConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
            bCloseDB = True
        ElseIf TypeOf vDB Is SqlClient.SqlConnection Then
            targetConnection = DirectCast(vDB, SqlClient.SqlConnection)
        Else
            targetConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
            bCloseDB = True
        End If
        ' targetConnection is typed DbConnection, so this binds to the overload that reads from a
        ' connection. A connection opened above is disposed right after.
        Dim bReturn = ReadInfoTable_SQL(targetConnection, DBVersion, LastWritten, LastChecked)

        If bCloseDB AndAlso targetConnection IsNot Nothing Then
            targetConnection.Dispose()
        End If

        Return bReturn
    End Function

    ''' <summary>
    ''' Returns a Reader for the Info-Table
    ''' </summary>
    ''' <param name="connDB">A established connection to the database</param>
    ''' <param name="DBVersion">[The version of the database]()</param>
    ''' <param name="LastWritten">[The date of the last update]()</param>
    ''' <param name="LastChecked">[The date of the last database test]()</param>
    ''' <returns>[TRUE if the info table is availabel]()</returns>
    Private Function ReadInfoTable_SQL(ByVal connDB As DbConnection, Optional ByRef DBVersion As Object = Nothing, Optional ByRef LastWritten As Object = Nothing, Optional ByRef LastChecked As Object = Nothing) As Boolean
        ' Performs the same read as the OLE DB connection overload: first info row only, outputs
        ' filled where the caller passed non-Nothing, and on failure the error logged and
        ' DBVersion set to 0.
        Dim bReturn As Boolean = False
        Try
            Using cmand As DbCommand = connDB.CreateCommand
                cmand.CommandType = CommandType.Text
                cmand.CommandText = "SELECT * FROM " & _DataProvider.TBLINFO
                Using sourceCopyReader = cmand.ExecuteReader
                    If sourceCopyReader.HasRows Then
                        sourceCopyReader.Read()
                        If Not IsNothing(DBVersion) Then DBVersion = sourceCopyReader("DBVersion")
                        If Not IsNothing(LastWritten) Then LastWritten = sourceCopyReader("LastWritten")
                        If Not IsNothing(LastChecked) Then LastChecked = sourceCopyReader("LastChecked")
                        bReturn = True
                    End If
                End Using
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            If Not IsNothing(DBVersion) Then DBVersion = 0
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Uses the same admin and licence gates as AdminReadInfoTable, but writes a pool's info table.
    ''' lPoolId goes through CInt, so omitting it selects pool 0's connection string.
    ''' </summary>
    Public Function AdminWriteInfoTable(Optional lPoolId = Nothing, Optional DBVersion = Nothing, Optional LastWritten = Nothing, Optional LastChecked = Nothing) As Boolean
        If Not gbAdmin Then
            Err.Raise(0, , "Die Funktion AdminWriteInfoTable steht nur im Administrationsmodus zur Verfügung.")
            Return False
        End If
        If Not mbLicence Then
            Return False
        End If

        ' The result of WriteInfoTable is returned from inside the Using block, so the connection
        ' is disposed after that value is computed.
        Using connDB = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(CInt(lPoolId)), False)

            Return _DataProvider.WriteInfoTable(connDB, Nothing, DBVersion, LastWritten, LastChecked)
        End Using

    End Function

    Public Function Status() As Integer
        ' RAAddBackSlash guarantees the separator, so a pool path of X:\Pool gives
        ' X:\Pool\IMS\MDB\WDM.LOG.
        Dim fname As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "IMS\MDB\WDM.LOG"
        ' Reads the integer key Run from the section * Wizard * of that profile file, returning 0
        ' when it is missing. Assigning to the function name makes this the return value.
        Status = RARuntime.Instance.RAGetProfileInteger("* Wizard *", "Run", 0, fname)
    End Function

End Class
