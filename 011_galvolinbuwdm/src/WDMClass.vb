' Adds a new mask to the WDM data and holds the shared state for that work: SQL or MDB mode,
' database names, the data provider and the mask and pool collections. Callers enter through the
' AdminAddMaske overloads, which check admin mode and the licence and then forward to AddMaske. In
' MDB mode AddMaske writes the mask to the root database and then to the pool database, committing
' both transactions only after both inserts have run. In SQL mode AddMaske_SQL does a single
' insert in one transaction. _DataProvider must be created by _CreateDBProvider before any mask is
' added, because every insert gets its connections, table name, date format and identity query
' from it.
Option Explicit On

Imports System.Data.Common
Imports galvolin.bu.wdm.logging
Imports galvolin.common.ramain

Partial Public Class WDMClass

    ''' <summary>
    ''' IIf returns Object, hence the ToString. A 64-bit process gets the ACE 12.0 provider because
    ''' the Jet 4.0 OLE DB provider exists only for 32-bit processes.
    ''' </summary>
    Private Shared ReadOnly JETPROVIDER As String = IIf(Environment.Is64BitProcess, "Microsoft.ACE.OLEDB.12.0", "Microsoft.Jet.OLEDB.4.0").ToString()

    Private Const VARPREFIX As String = "var"

    Private Const VERSION_ROOTDB As Integer = 3
    Private Const VERSION_POOLDB As Integer = 4

    ''' <summary>
    ''' First year group that gets its own pool database file in PoolDBName; a year group below this
    ''' value, including the default 0, uses the plain per-pool file.
    ''' </summary>
    Private Const MINJAHRGANG As Integer = 2022

    Private msDBBaseName As String
    Private mProgMode As WDMPROGMODES
    Private mbRootDBChecked As Boolean
    Private mVNSortOrder As eVARNAMESORTORDER
    Private msPublisher As String

    Private RootDBName As String

    Private mlNotarNummer As Integer

    Private WDMCONSTS As WDMTypes

    Private mbDataRead As Boolean

    Private vLastWrite As Object 'Timestamp der letzten Änderung in der Root.MDB; Date oder Empty
    Private mbLicence As Boolean
    ''' <summary>
    ''' Reset to an empty string after every insert that was not cancelled, in both AddMaske paths.
    ''' </summary>
    Private msDBName As String

    Friend _VarNameUsedPerPoolDictionary As System.Collections.Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Switches the whole class to the SQL Server path: PoolDBName returns an empty string,
    ''' CanUseSupplementDBs returns False, _CreateDBProvider builds the SQL Server provider, and
    ''' AddMaske delegates to AddMaske_SQL.
    ''' </summary>
    Private mbSQL As Boolean
    Private msSQLDB As String

    Private Pool As WDMPoolClass
    Private Tracer As galvolin.common.xptrace.XPTrace
    Friend _Tracer As clsTraceNet

    Friend _DataProvider As IWDMSQLDataProvider ' to read info table

    Public Masken As colWDMMasken
    Public Daten As colWdmDaten
    Public PoolList As colWdmPools
    Public bBatchMode As Boolean

    ''' <summary>
    ''' Raised before anything is written; a handler that sets the cancel argument to True stops the
    ''' insert, and the add methods then return 0.
    ''' </summary>
    Public Event QueryAddMaske As QueryAddMaskeEventHandler
    Public Event QueryDeleteMaske As QueryDeleteMaskeEventHandler
    Public Event QueryDeletePool As QueryDeletePoolEventHandler
    Public Event QueryDeleteVar As QueryDeleteVarEventHandler
    Public Event QueryDeleteDaten As QueryDeleteDatenEventHandler
    Public Event MaskenListeChanged As MaskenListeChangedEventHandler
    Public Event LogSQLConversion As LogSQLConversionEventHandler
    Public Event SQLConversionProgress As SQLConversionProgressEventHandler

    ''' <summary>
    ''' Appends "WDM.MDB" directly to msDBBaseName without inserting a separator, whereas PoolDBName
    ''' puts a backslash between the base name and the file name.
    ''' </summary>
    Private Sub SetRootDBName()
        RootDBName = msDBBaseName & "WDM" & ".MDB"
    End Sub

    Private Sub SetSQLDBName()
        ' The data path and pool path are compared case-insensitively; if they are equal, the
        ' database name has no pool suffix.
        If LCase(RARuntime.Instance.RAPlatz.sDatPath) <> LCase(RARuntime.Instance.RAPlatz.sPoolPath) Then
            ' The name is taken from the last segment of the pool path, lowercased; for
            ' example D:\Pools\Kanzlei2 gives SELVOLIO_kanzlei2. A trailing backslash leaves
            ' that segment empty, giving SELVOLIO_. A path without a backslash is used whole.
            msSQLDB = "SELVOLIO_" & LCase(Mid(RARuntime.Instance.RAPlatz.sPoolPath, InStrRev(RARuntime.Instance.RAPlatz.sPoolPath, "\") + 1))
        Else
            ' The fixed name is used when data and pool live in the same folder.
            msSQLDB = "SELVOLIO"
        End If
    End Sub

    ''' <summary>
    ''' Returns False in SQL mode. Otherwise it first checks the UseSupplementDBs flag in the
    ''' WDM.LOG profile under the pool path; once that flag is True, later calls return at once.
    ''' Failing that, it asks the version control for "TVM"/"MDB" and stores the flag whenever that
    ''' check allows supplement DBs.
    ''' </summary>
    Private Function CanUseSupplementDBs() As Boolean
        If mbSQL Then Return False
        Dim sSupplementDBsLogFile = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "IMS\MDB\WDM.LOG")
        Dim bCanUseSupplementDBs As Boolean = RARuntime.Instance.RAGetProfileBoolean("* Wizard *", "UseSupplementDBs", False, sSupplementDBsLogFile)
        If bCanUseSupplementDBs Then Return True

        ' The Using block disposes the version-control object on every exit path, including the
        ' early return paths inside it.
        Using objRAVersionControl = New RAVersionControl.CRAVersionControl("TVM", "MDB", 1)
            ' The release version is read before beginRunningVersion is tried, and the branches
            ' below use that value.
            Dim iStartVersion = objRAVersionControl.CurrentReleaseVersion

            ' When the running version can be started without a version argument, supplement DBs
            ' are allowed at once, the flag is persisted, and the running version is ended again.
            If objRAVersionControl.beginRunningVersion("CanUseSupplementDBs") Then
                bCanUseSupplementDBs = True
                RARuntime.Instance.RAPutProfileBoolean("* Wizard *", "UseSupplementDBs", True, sSupplementDBsLogFile)
                objRAVersionControl.endRunningVersion()
            Else
                ' A start version below 1 requests version 1. Only the statuses Ignored, Precedes
                ' and Succeeds go on to a migration attempt; any other status leaves the result
                ' False.
                If iStartVersion < 1 Then
                    Dim requestStatus = objRAVersionControl.requireVersion(False)

                    Select Case requestStatus
                        Case RAVersionControl.CRAVersionControl.TVersionRequestStatus.VersionIgnored,
                            RAVersionControl.CRAVersionControl.TVersionRequestStatus.VersionPrecedes,
                            RAVersionControl.CRAVersionControl.TVersionRequestStatus.VersionSucceeds

                            ' The migration is requested with a span of seven days.
                            Dim migrationStatus = objRAVersionControl.beginMigration(TimeSpan.FromDays(7))

                            ' The status is tested with HasFlag, so RequestGranted counts even
                            ' when other flags are set. If it is not granted, nothing is persisted
                            ' and the function returns False.
                            If migrationStatus.HasFlag(RAVersionControl.CRAVersionControl.TMigrationRequestStatus.RequestGranted) Then
                                objRAVersionControl.endMigration(True)
                                RARuntime.Instance.RAPutProfileBoolean("* Wizard *", "UseSupplementDBs", True, sSupplementDBsLogFile)
                                bCanUseSupplementDBs = True
                            Else
                                'break migration
                            End If
                    End Select
                ElseIf iStartVersion <> 1 AndAlso objRAVersionControl.beginRunningVersion(iStartVersion, "CanUseSupplementDBs=false") Then
                    ' This branch is reached only for a start version above 1 whose running
                    ' version could be started. Example: start version 2 asks for target 1, and
                    ' only a TargetVersionIgnored flag in the reply enables supplement DBs. A
                    ' start version of exactly 1 takes neither branch and returns False.
                    Dim requestStatus = objRAVersionControl.requireTargetVersion(1, False)
                    If requestStatus.HasFlag(RAVersionControl.CRAVersionControl.TVersionRequestStatus.TargetVersionIgnored) Then
                        bCanUseSupplementDBs = True
                        RARuntime.Instance.RAPutProfileBoolean("* Wizard *", "UseSupplementDBs", True, sSupplementDBsLogFile)
                    End If
                    ' Pairs with the beginRunningVersion call in the ElseIf condition, whatever
                    ' requireTargetVersion returned.
                    objRAVersionControl.endRunningVersion()
                End If
            End If
        End Using

        Return bCanUseSupplementDBs
    End Function

    ''' <summary>
    ''' Gets the full file name of the DB containing all layouts assigned to the given pool.
    ''' </summary>
    ''' <param name="lPoolId">The number of the pool.</param>
    ''' <param name="AktenJahrgang">The year group of the files.</param>
    ''' <value>Empty string if DB is set to SQL.</value>
    Default Friend ReadOnly Property PoolDBName(lPoolId As Integer, Optional AktenJahrgang As Integer = 0) As String
        Get
            ' Example with AktenJahrgang 2023 and pool 7: msDBBaseName, a backslash,
            ' ProgMode2Kennzeichen, then "7-2023.MDB". With 2021 or the default 0 the year suffix
            ' is dropped, giving the Kennzeichen followed by "7.MDB".
            If mbSQL Then
                Return String.Empty
            ElseIf AktenJahrgang >= MINJAHRGANG Then
                Return msDBBaseName & "\" & ProgMode2Kennzeichen & lPoolId & "-" & AktenJahrgang & ".MDB"
            Else
                Return msDBBaseName & "\" & ProgMode2Kennzeichen & lPoolId & ".MDB"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Both providers receive ProgMode2Kennzeichen and _Tracer, so the program mode and the tracer
    ''' must be set before this runs. Creating the provider again replaces the one used by every
    ''' later insert.
    ''' </summary>
    Private Sub _CreateDBProvider()
        If mbSQL Then
            _DataProvider = New WDMSQLServerDataProvider(ProgMode2Kennzeichen, _Tracer)
        Else
            _DataProvider = New WDMOleDBDataProvider(ProgMode2Kennzeichen, _Tracer)
        End If
    End Sub

    ''' <summary>
    ''' Convenience overload: an empty mask text and a freshly generated GUID.
    ''' </summary>
    Public Function AdminAddMaske(sMaskenName As String, lPoolId As Integer, sBeschreibung As String, bIsText As Boolean) As Integer
        Return AdminAddMaske(sMaskenName, lPoolId, sBeschreibung, bIsText, String.Empty, System.Guid.NewGuid)
    End Function

    Public Function AdminAddMaske(sMaskenName As String, lPoolId As Integer, sBeschreibung As String, bIsText As Boolean,
                                  sMaskenText As String) As Integer
        ' Like the shorter overload, but with caller-supplied text; the GUID is still generated
        ' here.
        Return AdminAddMaske(sMaskenName, lPoolId, sBeschreibung, bIsText, sMaskenText, System.Guid.NewGuid)
    End Function

    Public Function AdminAddMaske(sMaskenName As String, lPoolId As Integer, sBeschreibung As String, bIsText As Boolean,
                                  sMaskenText As String, maskenGuid As Guid) As Integer
        ' Err.Raise throws, so a caller outside admin mode gets error 416 rather than the value 0.
        ' Without a licence the method returns 0 with no error.
        If Not modMainWDM.gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminAddMaske steht nur im Administrationsmodus zur Verfügung.")
            Return 0
        ElseIf Not mbLicence Then
            Return 0
        End If

        Return AddMaske(sMaskenName, lPoolId, sBeschreibung, bIsText, sMaskenText, maskenGuid)
    End Function

    Friend Function AddMaske(sMaskenName As String, lPoolId As Integer, sBeschreibung As String, bMaskeIsText As Boolean,
                             sMaskenText As String, maskenGuid As Guid) As Integer
        ' The SQL path takes no GUID argument; AddMaske_SQL stores a GUID it generates itself.
        If mbSQL Then
            Return AddMaske_SQL(sMaskenName, lPoolId, sBeschreibung, bMaskeIsText, sMaskenText)
        End If

        Try
            Dim lMaskenId As Integer
            Dim bCleanStatus As Boolean
            Dim bCancel As Boolean
            Dim oPool As WDMPoolClass

            RaiseEvent QueryAddMaske(sMaskenName, bCancel)
            If Not bCancel Then
                ' An unknown pool id yields Nothing here, and the mask is then treated as a root
                ' mask with clean status.
                oPool = PoolList.Item(lPoolId)

                If oPool IsNot Nothing Then
                    bCleanStatus = oPool.EuroClean

                    oPool = Nothing
                Else
                    'Im Root angelegte Masken sind definitiv euroclean.
                    bCleanStatus = True
                End If

                ' A single timestamp is taken so the root row and the pool row carry the same
                ' LastChanged value.
                Dim Now As DateTime = DateAndTime.Now
                Using DBConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    '
                    ' Insert/Update Root.WDM 
                    '
                    Using DBTransaction = DBConnection.BeginTransaction(System.Data.IsolationLevel.ReadUncommitted)
                        ' Root insert without lMaskenId: the root database assigns the identity,
                        ' which is then reused for the pool row.
                        Using commandRootInsert = DBConnection.CreateCommand
                            With commandRootInsert
                                .Transaction = DBTransaction
                                .CommandType = CommandType.Text
                                .CommandText = "INSERT INTO " & _DataProvider.TBLMASKEN & " " &
                                            "(sMaskenName, " &
                                            " lPoolId, " &
                                            " sMaskenBeschreibung, " &
                                            " bMaskeIsText, " &
                                            " sMaskenText, " &
                                            " sPublisher, " &
                                            " LastChanged, " &
                                            " lBenutzerNr, " &
                                            " lStatus, MaskenGUID) " & vbNewLine &
                                            "                                VALUES(@sMaskenName, @lPoolId, @sMaskenBeschreibung, " &
                                            "@bMaskeIsText, @sMaskenText, @sPublisher, @LastChanged, @lBenutzerNr, @lStatus, @MaskenGUID);"

                                .AddParameter("@sMaskenName", sMaskenName)
                                .AddParameter("@lPoolId", lPoolId)
                                .AddParameter("@sMaskenBeschreibung", sBeschreibung)
                                .AddParameter("@bMaskeIsText", bMaskeIsText)
                                .AddParameter("@sMaskenText", sMaskenText)
                                .AddParameter("@sPublisher", msPublisher)
                                .AddParameter("@LastChanged", _DataProvider.FormatSQLDate(Now))
                                .AddParameter("@lBenutzerNr", RAclsBenutzer.Instance.lNummer)
                                ' The clean status is stored as lStatus 2; any other status is
                                ' stored as 0. The pool insert below uses the same mapping.
                                If bCleanStatus = True Then
                                    .AddParameter("@lStatus", 2)
                                Else
                                    .AddParameter("@lStatus", 0)
                                End If
                                .AddParameter("@MaskenGUID", maskenGuid)
                            End With
                            Try
                                ' Root.WDM
                                If commandRootInsert.ExecuteNonQuery = 1 Then
                                    ' The identity is read by a separate command on the same
                                    ' connection and transaction, so it belongs to this insert.
                                    ' The SQL path instead appends the identity query to the
                                    ' INSERT text.
                                    Using commandForSelectIdentity = commandRootInsert.Connection.CreateCommand()
                                        commandForSelectIdentity.CommandType = CommandType.Text
                                        commandForSelectIdentity.CommandText = _DataProvider.SelectIdentityCommandString
                                        commandForSelectIdentity.Transaction = DBTransaction
                                        lMaskenId = CInt(commandForSelectIdentity.ExecuteScalar)
                                    End Using
                                Else
                                    ' If the insert did not report exactly one affected row, the
                                    ' id stays 0. The refresh further down is then skipped and 0
                                    ' is returned.
                                    lMaskenId = 0
                                End If
                                ' Records the change time in the root database's info table inside
                                ' the root transaction, so it is committed or rolled back together
                                ' with the insert.
                                _DataProvider.WriteInfoTable(DBConnection, DBTransaction, Nothing, Nothing, DateAndTime.Now)
                            Catch ex As Exception
                                ' The root transaction is never committed in this block; its
                                ' commit waits until the pool insert has succeeded.
                                DBTransaction.Rollback()
                                ThrowException(ex, "AddMaske", Nothing)
                            End Try
                        End Using
                        '
                        ' Insert Pool db
                        '
                        Using DBConnectionPool = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                            Using DBTransactionPool = DBConnectionPool.BeginTransaction()
                                Using commandPoolInsert = DBConnectionPool.CreateCommand
                                    With commandPoolInsert
                                        .Transaction = DBTransactionPool
                                        .CommandType = CommandType.Text
                                        .CommandText = "INSERT INTO " & _DataProvider.TBLMASKEN & " " &
                                             "(lMaskenId, " &
                                             " sMaskenName, " &
                                             " lPoolId, " &
                                             " sMaskenBeschreibung, " &
                                             " bMaskeIsText, " &
                                             " sMaskenText, " &
                                             " sPublisher, " &
                                             " LastChanged, " &
                                             " lBenutzerNr, " &
                                             " lStatus, MaskenGUID) " & vbNewLine &
                                             "                                        VALUES(@lMaskenId, @sMaskenName, @lPoolId, @sMaskenBeschreibung, " &
                                             "@bMaskeIsText, @sMaskenText, @sPublisher, @LastChanged, @lBenutzerNr, @lStatus, @MaskenGUID);"
                                        ' The pool row reuses the id from the root database, which
                                        ' keeps the two copies of the mask linked.
                                        .AddParameter("@lMaskenId", lMaskenId)
                                        .AddParameter("@sMaskenName", sMaskenName)
                                        .AddParameter("@lPoolId", lPoolId)
                                        .AddParameter("@sMaskenBeschreibung", sBeschreibung)
                                        .AddParameter("@bMaskeIsText", bMaskeIsText)
                                        .AddParameter("@sMaskenText", sMaskenText)
                                        .AddParameter("@sPublisher", msPublisher)
                                        .AddParameter("@LastChanged", _DataProvider.FormatSQLDate(Now))
                                        .AddParameter("@lBenutzerNr", RAclsBenutzer.Instance.lNummer)
                                        If bCleanStatus = True Then
                                            .AddParameter("@lStatus", 2)
                                        Else
                                            .AddParameter("@lStatus", 0)
                                        End If
                                        .AddParameter("@MaskenGUID", Guid.NewGuid)
                                    End With
                                    Try
                                        ' Pool.WDM
                                        commandPoolInsert.ExecuteNonQuery()
                                        ' Both commits happen only after the pool insert has run,
                                        ' so a failed pool insert rolls back the root insert too.
                                        ' The root transaction is committed first.
                                        DBTransaction.Commit()
                                        DBTransactionPool.Commit()
                                    Catch ex As Exception
                                        DBTransaction.Rollback()
                                        DBTransactionPool.Rollback()
                                        ThrowException(ex, "AddMaske", Nothing)
                                    End Try
                                End Using
                            End Using
                        End Using
                    End Using
                End Using

                ' The root timestamp is refreshed and msDBName is cleared whether or not an id was
                ' obtained.
                vLastWrite = _DataProvider.GetLastWrite(RootDBName)
                msDBName = String.Empty

                ' The integer is converted to Boolean, so any non-zero id counts as success and
                ' triggers a reload of the mask list.
                If lMaskenId Then
                    vLastWrite = _DataProvider.GetLastWrite(RootDBName)
                    RefreshMaskenList(True)
                End If

                ' The new mask id from the root database, or 0 if no row was reported.
                Return lMaskenId
            Else
                Return 0
            End If

        Catch ex As Exception
            ' Every exception from the block, including those already passed to ThrowException
            ' inside it, is logged here and then handed to ThrowException again.
            _Tracer.LogErr(ex)
            ThrowException(ex, "AddMaske", Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Single-database variant: one connection, one transaction, and one command that both inserts
    ''' the row and returns its identity. If the insert is cancelled, no Return is reached and the
    ''' function returns the default Integer value 0.
    ''' </summary>
    Private Function AddMaske_SQL(sMaskenName As String, lPoolId As Integer, sBeschreibung As String, bMaskeIsText As Boolean,
                                  Optional sMaskenText As String = "") As Integer
        Try
            Dim lMaskenId As Integer
            Dim bCleanStatus As Boolean
            Dim bCancel As Boolean
            Dim oPool As WDMPoolClass

            RaiseEvent QueryAddMaske(sMaskenName, bCancel)

            If Not bCancel Then
                oPool = PoolList.Item(lPoolId)

                ' Same status rule as the MDB path: a mask whose pool is not in PoolList counts as
                ' clean.
                If oPool IsNot Nothing Then
                    bCleanStatus = oPool.EuroClean

                    oPool = Nothing
                Else
                    'Im Root angelegte Masken sind definitiv euroclean.
                    bCleanStatus = True
                End If

                Dim Now As DateTime = DateAndTime.Now
                Using DBConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                    ' Unlike the MDB path, this transaction uses the provider's default isolation
                    ' level.
                    Using DBTransaction = DBConnection.BeginTransaction
                        Using Command = DBConnection.CreateCommand
                            With Command
                                .Transaction = DBTransaction
                                .CommandType = CommandType.Text
                                .CommandText = "INSERT INTO " & _DataProvider.TBLMASKEN & " " &
                                "(sMaskenName, " &
                                " lPoolId, " &
                                " sMaskenBeschreibung, " &
                                " bMaskeIsText, " &
                                " sMaskenText, " &
                                " sPublisher, " &
                                " LastChanged, " &
                                " lBenutzerNr, " &
                                " lStatus, MaskenGUID) " & vbNewLine &
                                "                                VALUES(@sMaskenName, @lPoolId, @sMaskenBeschreibung, " &
                                "@bMaskeIsText, @sMaskenText, @sPublisher, @LastChanged, @lBenutzerNr, @lStatus, @MaskenGUID);" & _DataProvider.SelectIdentityCommandString
                                .AddParameter("@sMaskenName", sMaskenName)
                                .AddParameter("@lPoolId", lPoolId)
                                .AddParameter("@sMaskenBeschreibung", sBeschreibung)
                                .AddParameter("@bMaskeIsText", bMaskeIsText)
                                .AddParameter("@sMaskenText", sMaskenText)
                                .AddParameter("@sPublisher", msPublisher)
                                .AddParameter("@LastChanged", _DataProvider.FormatSQLDate(Now))
                                .AddParameter("@lBenutzerNr", RAclsBenutzer.Instance.lNummer)
                                If bCleanStatus = True Then
                                    .AddParameter("@lStatus", 2)
                                Else
                                    .AddParameter("@lStatus", 0)
                                End If
                                ' Every mask created on the SQL path gets a freshly generated
                                ' GUID.
                                .AddParameter("@MaskenGUID", Guid.NewGuid)
                            End With

                            Try

                                ' ExecuteScalar returns the first column of the first result set,
                                ' here the identity produced by the query appended to the INSERT.
                                lMaskenId = CInt(Command.ExecuteScalar)

                                ' The info table is written inside the same transaction as the
                                ' insert, so both are committed or rolled back together.
                                _DataProvider.WriteInfoTable(DBConnection, DBTransaction, Nothing, DateAndTime.Now, Nothing)

                                ' The commit comes only after both the insert and the info-table
                                ' write have succeeded.
                                DBTransaction.Commit()
                            Catch ex As Exception
                                DBTransaction.Rollback()
                                ThrowException(ex, "AddMaske_SQL", Nothing)
                            End Try
                        End Using
                    End Using
                End Using

                ' As in AddMaske, the last-write timestamp is refreshed and msDBName is cleared
                ' after every insert that was not cancelled.
                vLastWrite = _DataProvider.GetLastWrite(RootDBName)
                msDBName = String.Empty

                ' A non-zero id triggers a reload of the mask list; an id of 0 leaves the list as
                ' it was.
                If lMaskenId Then
                    vLastWrite = _DataProvider.GetLastWrite(RootDBName)
                    RefreshMaskenList(True)
                End If

                Return lMaskenId
            End If

        Catch ex As Exception
            ' The exception is logged before it is passed to ThrowException, the same handling as
            ' in AddMaske.
            _Tracer.LogErr(ex)
            ThrowException(ex, "AddMaske_SQL", Nothing)
        End Try
    End Function
End Class
