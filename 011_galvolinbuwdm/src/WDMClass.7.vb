' Builds the database schema for masks, variables, per-file data and info rows, compacts Jet
' database files, and holds the program mode, notary number and licence state that the rest of the
' class depends on. Each table exists in two forms: a Jet form using TEXT, MEMO, LONG and
' AUTOINCREMENT, and an _SQL form using nvarchar, ntext, IDENTITY and ON [PRIMARY]. Each form
' builds its DDL with String.Format from _DataProvider table names and WDMCONSTS lengths, runs it
' on a command from the caller's connection, then adds indexes. Compaction runs CompressDB, then
' CompressWithCheck, then CompressDatabase, CompressErrorCheck and _DeleteFile, and finally
' rewrites the info table. The constructor must run first, and WDMProgMode must be set once before
' the mode-dependent members are used.
Option Strict Off
Option Explicit On
Imports galvolin.bu.wdm.modMainWDM
Imports System.Data.Common
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Partial Public Class WDMClass


    ''' <summary>
    ''' Creates the SQL Server mask table and then its pool index. Both statements reuse one command
    ''' object, and only CommandText changes between them. The confirmation is inside the Try block,
    ''' so it appears only after both statements have succeeded.
    ''' </summary>
    Private Sub CreateTableMasken_SQL(ByVal connDB As DbConnection, ByVal bMsg As Boolean)
        Try
            Using cmdCreate As DbCommand = connDB.CreateCommand
                cmdCreate.CommandType = CommandType.Text
                ' Placeholders {0} and {4} both take the table name, so a table named T gets a key
                ' constraint named PK_T. The three nvarchar sizes come from WDMCONSTS, so changing
                ' those constants changes newly created tables but not tables that already exist.
                cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                      "                (" & vbCrLf & _
                                                      "	                [lMaskenId] [int] IDENTITY(1,1) NOT NULL," & vbCrLf & _
                                                      "	                [MaskenGUID] [uniqueidentifier] NULL," & vbCrLf & _
                                                      "	                [sMaskenName] [nvarchar]({1}) NOT NULL," & vbCrLf & _
                                                      "	                [sMaskenBeschreibung] [nvarchar]({2}) NOT NULL," & vbCrLf & _
                                                      "	                [lPoolId] [int] NOT NULL," & vbCrLf & _
                                                      "	                [sMaskenText] [ntext] NULL," & vbCrLf & _
                                                      "	                [bMaskeIsText] [bit] NOT NULL," & vbCrLf & _
                                                      "	                [lStatus] [int] NULL," & vbCrLf & _
                                                      "	                [sPublisher] [nvarchar]({3}) NULL," & vbCrLf & _
                                                      "	                [LastChanged] [datetime] NOT NULL," & vbCrLf & _
                                                      "	                [lBenutzerNr] [int] NOT NULL," & vbCrLf & _
                                                      "                    CONSTRAINT [PK_{4}] PRIMARY KEY NONCLUSTERED " & vbCrLf & _
                                                      "                    (" & vbCrLf & _
                                                      "	                    [lMaskenId] ASC" & vbCrLf & _
                                                      "                    ) ON [PRIMARY]" & vbCrLf & _
                                                      "                ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]", _
                                                      _DataProvider.TBLMASKEN, WDMCONSTS.WDM_LEN_MASKENNAME, _
                                                      WDMCONSTS.WDM_LEN_MASKENBESCHREIBUNG, WDMCONSTS.WDM_LEN_MASKENPUBLISHER, _
                                                      _DataProvider.TBLMASKEN)
                cmdCreate.ExecuteNonQuery()

                ' Masks are looked up by pool, so lPoolId gets its own nonclustered index. The key
                ' is already nonclustered, so the table itself has no clustered index.
                cmdCreate.CommandText = String.Format("CREATE NONCLUSTERED INDEX [IX_{0}_PoolId] ON [{1}] ([lPoolId] ASC) ON [PRIMARY]", _
                                                           _DataProvider.TBLMASKEN, _DataProvider.TBLMASKEN)
                cmdCreate.ExecuteNonQuery()

                ' bMsg lets callers create the table silently or with an information box naming
                ' the table and connDB.Database.
                If bMsg Then
                    RARuntime.Instance.RAMsgBoxEx("Die Tabelle " & _DataProvider.TBLMASKEN & " wurde in der Datenbank " & connDB.Database & " neu angelegt.", _
                                                                          MsgBoxStyle.Information, "", "", 0)
                End If
            End Using
        Catch ex As Exception
            ' Every Create method follows the same pattern: log through _Tracer first, then pass
            ' the exception and the method name to ThrowException for reporting.
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableMasken_SQL", Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' This is the Jet variable table. sName itself is the primary key, so a variable name can
    ''' appear only once per database file, and there is no pool column.
    ''' </summary>
    Private Sub CreateTableVars(ByVal connDB As DbConnection, ByVal bMsg As Boolean)
        Try
            Using cmdCreate As DbCommand = connDB.CreateCommand
                cmdCreate.CommandType = CommandType.Text

                ' With TBLVARS = T, the statement becomes CREATE TABLE [T] with sName as
                ' TEXT(WDM_LEN_VARNAME) and sBeschreibung as TEXT(WDM_LEN_VARBESCHREIBUNG).
                cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                      "                (" & vbCrLf & _
                                                      "	                [sName] TEXT({1}) PRIMARY KEY," & vbCrLf & _
                                                      "	                [sBeschreibung] TEXT({2}) NOT NULL," & vbCrLf & _
                                                      "	                [lTyp] int NOT NULL," & vbCrLf & _
                                                      "	                [sUsed] MEMO NULL" & vbCrLf & _
                                                      "                )", _DataProvider.TBLVARS, _
                                                      WDMCONSTS.WDM_LEN_VARNAME, WDMCONSTS.WDM_LEN_VARBESCHREIBUNG)
                cmdCreate.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableVars", Nothing)
        End Try

        ' This confirmation sits after the Try block rather than inside Using. It is reached only
        ' when control leaves the Try normally, and it reads connDB.Database after the command has
        ' been disposed.
        If bMsg Then
            RARuntime.Instance.RAMsgBoxEx("Die Tabelle " & _DataProvider.TBLVARS & " wurde in der Datenbank " & connDB.Database & " neu angelegt.", _
                                                  MsgBoxStyle.Information, "", "", 0)
        End If

    End Sub

    ''' <summary>
    ''' In the SQL Server variable table, an identity RecordID is the key and the rows carry
    ''' lPoolId, so one table holds the variables of all pools. The (lPoolId, sName) index is not
    ''' unique, so the database itself does not stop a name from repeating within a pool.
    ''' </summary>
    Private Sub CreateTableVars_SQL(ByVal connDB As DbConnection, ByVal bMsg As Boolean)
        Try
            Using cmdCreate As DbCommand = connDB.CreateCommand
                cmdCreate.CommandType = CommandType.Text

                cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                      "                (" & vbCrLf & _
                                                      "    	            [RecordID] [int] IDENTITY(1,1) NOT NULL," & vbCrLf & _
                                                      "                    [lPoolId] [int] NOT NULL," & vbCrLf & _
                                                      "	                [sName] [nvarchar]({1}) NOT NULL," & vbCrLf & _
                                                      "	                [sBeschreibung] [nvarchar]({2}) NOT NULL," & vbCrLf & _
                                                      "	                [lTyp] [int] NOT NULL," & vbCrLf & _
                                                      "	                [sUsed] [ntext] NULL," & vbCrLf & _
                                                      "                    CONSTRAINT [PK_{3}] PRIMARY KEY NONCLUSTERED " & vbCrLf & _
                                                      "                    (" & vbCrLf & _
                                                      "	                    [RecordID] ASC" & vbCrLf & _
                                                      "                    ) ON [PRIMARY]" & vbCrLf & _
                                                      "                ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]", _DataProvider.TBLVARS, _
                                                      WDMCONSTS.WDM_LEN_VARNAME, WDMCONSTS.WDM_LEN_VARBESCHREIBUNG, _DataProvider.TBLVARS)
                cmdCreate.ExecuteNonQuery()

                ' The index leads with lPoolId, so it serves queries by pool alone as well as by
                ' pool and name.
                cmdCreate.CommandText = String.Format("CREATE NONCLUSTERED INDEX [IX_{0}_Name] ON [{1}] ([lPoolId] ASC, [sName] ASC) ON [PRIMARY]", _
                                                                       _DataProvider.TBLVARS, _DataProvider.TBLVARS)
                cmdCreate.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableVars_SQL", Nothing)
        End Try

        If bMsg Then
            RARuntime.Instance.RAMsgBoxEx("Die Tabelle " & _DataProvider.TBLVARS & " wurde in der Datenbank " & connDB.Database & " neu angelegt.", _
                                                  MsgBoxStyle.Information, "", "", 0)
        End If

    End Sub

    ''' <summary>
    ''' Creates the Jet data table. Its shape depends on mProgMode, which must already be set when
    ''' this runs. In MODE_VOLLZUG each row also carries lNotarNr, with its own index.
    ''' </summary>
    Private Sub CreateTableDaten(ByVal connDB As DbConnection)
        Try
            Using cmdCreate As DbCommand = connDB.CreateCommand
                cmdCreate.CommandType = CommandType.Text

                If mProgMode = WDMPROGMODES.MODE_VOLLZUG Then
                    ' The sName width is WDM_LEN_VARNAME plus the length of VARPREFIX, so a stored
                    ' name can hold the prefix followed by a full-length variable name. For
                    ' example, a limit of 40 and a two-character prefix give TEXT(42).
                    cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                          "                    ( " & vbCrLf & _
                                                          "    	                [RecordID] AUTOINCREMENT PRIMARY KEY, " & vbCrLf & _
                                                          "	                    [AktenNr] TEXT({1}) NOT NULL," & vbCrLf & _
                                                          "                        [lNotarNr] LONG NOT NULL," & vbCrLf & _
                                                          "	                    [sName] TEXT({2}) NOT NULL," & vbCrLf & _
                                                          "	                    [Value] MEMO NULL" & vbCrLf & _
                                                          "                    )", _DataProvider.TBLDATEN, _
                                                          WDMCONSTS.WDM_LEN_AKTENNUMMER, WDMCONSTS.WDM_LEN_VARNAME + Len(VARPREFIX))
                    cmdCreate.ExecuteNonQuery()

                    ' The Notar index exists only in MODE_VOLLZUG, because only that branch
                    ' creates the lNotarNr column.
                    cmdCreate.CommandText = String.Format("CREATE INDEX IX_{0}_Notar ON [{1}] ([lNotarNr] ASC)", _DataProvider.TBLDATEN, _DataProvider.TBLDATEN)
                    cmdCreate.ExecuteNonQuery()
                Else
                    cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                          "                    (" & vbCrLf & _
                                                          "    	                [RecordID] AUTOINCREMENT PRIMARY KEY," & vbCrLf & _
                                                          "	                    [AktenNr] TEXT({1}) NOT NULL," & vbCrLf & _
                                                          "	                    [sName] TEXT({2}) NOT NULL," & vbCrLf & _
                                                          "	                    [Value] MEMO NULL" & vbCrLf & _
                                                          "                    )", _DataProvider.TBLDATEN, _
                                                          WDMCONSTS.WDM_LEN_AKTENNUMMER, WDMCONSTS.WDM_LEN_VARNAME + Len(VARPREFIX))
                    cmdCreate.ExecuteNonQuery()
                End If

                ' The AktenNr and sName indexes come after the If block, so both mode variants get
                ' them.
                cmdCreate.CommandText = String.Format("CREATE INDEX IX_{0}_AktenNr ON [{1}] ([AktenNr] ASC)", _DataProvider.TBLDATEN, _DataProvider.TBLDATEN)
                cmdCreate.ExecuteNonQuery()

                cmdCreate.CommandText = String.Format("CREATE INDEX IX_{0}_Name ON [{1}] ([sName] ASC)", _DataProvider.TBLDATEN, _DataProvider.TBLDATEN)
                cmdCreate.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableDaten", Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' This is the SQL Server form of the data table. RecordID is bigint here, unlike the int
    ''' identities of the other tables, and lPoolId lets one table serve every pool. AktenNr is
    ''' varchar while sName is nvarchar, so only names are stored as Unicode.
    ''' </summary>
    Private Sub CreateTableDaten_SQL(ByVal connDB As DbConnection)
        Try
            Using cmdCreate As DbCommand = connDB.CreateCommand
                cmdCreate.CommandType = CommandType.Text

                If mProgMode = WDMPROGMODES.MODE_VOLLZUG Then
                    ' Placeholders {0} and {3} both take TBLDATEN, which yields a key constraint
                    ' named PK_<table>. The sName width is computed with the same prefix
                    ' arithmetic as the Jet form, so names move between the two forms without
                    ' truncation.
                    cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                          "                    (" & vbCrLf & _
                                                          "    	                [RecordID] [bigint] IDENTITY(1,1) NOT NULL," & vbCrLf & _
                                                          "	                    [lPoolId] [int] NOT NULL," & vbCrLf & _
                                                          "	                    [AktenNr] [varchar]({1}) NOT NULL," & vbCrLf & _
                                                          "                        [lNotarNr] [int] NOT NULL," & vbCrLf & _
                                                          "	                    [sName] [nvarchar]({2}) NOT NULL," & vbCrLf & _
                                                          "	                    [Value] [ntext] NULL," & vbCrLf & _
                                                          "                        CONSTRAINT [PK_{3}] PRIMARY KEY NONCLUSTERED " & vbCrLf & _
                                                          "                        (" & vbCrLf & _
                                                          "	                        [RecordID] ASC" & vbCrLf & _
                                                          "                        ) ON [PRIMARY]" & vbCrLf & _
                                                          "                    ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]", _DataProvider.TBLDATEN, _
                                                          WDMCONSTS.WDM_LEN_AKTENNUMMER, WDMCONSTS.WDM_LEN_VARNAME + Len(VARPREFIX), _DataProvider.TBLDATEN)
                    cmdCreate.ExecuteNonQuery()

                    ' This index exists only in MODE_VOLLZUG, matching the extra lNotarNr column
                    ' in that branch.
                    cmdCreate.CommandText = String.Format("CREATE NONCLUSTERED INDEX IX_{0}_Notar ON [{1}] ([lNotarNr] ASC) ON [PRIMARY]", _
                                                          _DataProvider.TBLDATEN, _DataProvider.TBLDATEN)
                    cmdCreate.ExecuteNonQuery()
                Else
                    cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                          "                    (" & vbCrLf & _
                                                          "    	                [RecordID] [bigint] IDENTITY(1,1) NOT NULL," & vbCrLf & _
                                                          "	                    [lPoolId] [int] NOT NULL," & vbCrLf & _
                                                          "	                    [AktenNr] [varchar]({1}) NOT NULL," & vbCrLf & _
                                                          "	                    [sName] [nvarchar]({2}) NOT NULL," & vbCrLf & _
                                                          "	                    [Value] [ntext] NULL," & vbCrLf & _
                                                          "                        CONSTRAINT [PK_{3}] PRIMARY KEY NONCLUSTERED " & vbCrLf & _
                                                          "                        (" & vbCrLf & _
                                                          "	                        [RecordID] ASC" & vbCrLf & _
                                                          "                        ) ON [PRIMARY]" & vbCrLf & _
                                                          "                    ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]", _DataProvider.TBLDATEN, _
                                                          WDMCONSTS.WDM_LEN_AKTENNUMMER, WDMCONSTS.WDM_LEN_VARNAME + Len(VARPREFIX), _DataProvider.TBLDATEN)
                    cmdCreate.ExecuteNonQuery()
                End If

                ' These indexes are created in both modes, and they repeat the AktenNr and sName
                ' indexes of the Jet form.
                cmdCreate.CommandText = String.Format("CREATE NONCLUSTERED INDEX IX_{0}_AktenNr ON [{1}] ([AktenNr] ASC) ON [PRIMARY]", _
                                                                           _DataProvider.TBLDATEN, _DataProvider.TBLDATEN)
                cmdCreate.ExecuteNonQuery()

                cmdCreate.CommandText = String.Format("CREATE NONCLUSTERED INDEX IX_{0}_Name ON [{1}] ([sName] ASC) ON [PRIMARY]", _
                                                                           _DataProvider.TBLDATEN, _DataProvider.TBLDATEN)
                cmdCreate.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableDaten_SQL", Nothing)
        End Try

    End Sub


    ''' <summary>
    ''' The Jet info table holds a single kind of record: database version, last write time, last
    ''' check time and a Sicherung counter. Only the Jet form has the Sicherung column.
    ''' </summary>
    Private Sub CreateTableInfo(ByVal connDB As DbConnection)
        Try
            Using cmdCreate As DbCommand = connDB.CreateCommand
                cmdCreate.CommandType = CommandType.Text

                cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                      "                (" & vbCrLf & _
                                                      "    	            [RecordID] AUTOINCREMENT PRIMARY KEY," & vbCrLf & _
                                                      "	                [DBVersion] int NOT NULL," & vbCrLf & _
                                                      "	                [LastWritten] datetime NOT NULL," & vbCrLf & _
                                                      "	                [LastChecked] datetime NOT NULL," & vbCrLf & _
                                                      "                    [Sicherung] int NOT NULL" & vbCrLf & _
                                                      "                )", _DataProvider.TBLINFO)
                cmdCreate.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableInfo", Nothing)
        End Try

    End Sub


    ''' <summary>
    ''' The SQL Server info table has no ntext column, so unlike the other _SQL tables it leaves out
    ''' TEXTIMAGE_ON, which SQL Server accepts only for tables with large-value columns.
    ''' </summary>
    Private Sub CreateTableInfo_SQL(ByVal connDB As DbConnection)
        Try
            Using cmdCreate As DbCommand = connDB.CreateCommand
                cmdCreate.CommandType = CommandType.Text

                cmdCreate.CommandText = String.Format("CREATE TABLE [{0}] " & vbCrLf & _
                                                      "                (" & vbCrLf & _
                                                      "    	            [RecordID] [int] IDENTITY(1,1) NOT NULL," & vbCrLf & _
                                                      "	                [DBVersion] [int] NOT NULL," & vbCrLf & _
                                                      "	                [LastWritten] [datetime] NOT NULL," & vbCrLf & _
                                                      "	                [LastChecked] [datetime] NOT NULL," & vbCrLf & _
                                                      "                    CONSTRAINT [PK_{1}] PRIMARY KEY NONCLUSTERED " & vbCrLf & _
                                                      "                    (" & vbCrLf & _
                                                      "	                    [RecordID] ASC" & vbCrLf & _
                                                      "                    ) ON [PRIMARY]" & vbCrLf & _
                                                      "                ) ON [PRIMARY]", _DataProvider.TBLINFO, _DataProvider.TBLINFO)
                cmdCreate.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CreateTableInfo_SQL", Nothing)
        End Try

    End Sub


    ''' <summary>
    ''' This is the public entry point for compaction. Outside administration mode it raises error
    ''' 416. In administration mode it compacts only when the licence flag is set and the Jet
    ''' backend is in use; with SQL Server or without a licence, the call silently does nothing.
    ''' </summary>
    Public Sub AdminCompressDB(Optional ByVal lPoolId As Integer = 0)

        If Not gbAdmin Then
            Err.Raise(416, , "Die Funktion AdminCompressDB steht nur im Administrationsmodus zur Verfügung.")
        Else
            If mbLicence And Not mbSQL Then
                CompressDB(lPoolId)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A pool id of zero or less selects the root database file RootDBName; a positive id selects
    ''' the pool file returned by Me(lPoolId, 0). The info table is written with Now as its last
    ''' argument over a connection opened just for that purpose.
    ''' </summary>
    Friend Sub CompressDB(Optional ByVal lPoolId As Integer = 0)
        Try
            If lPoolId <= 0 Then
                'Alle
                'Hauptdatenbank komprimieren

                If CompressWithCheck(RootDBName) Then
                    ' nach Reparatur: InfoTable updaten
                    Using connDB As DbConnection = _DataProvider.GetConnection(_DataProvider.ConnectionString, False)
                        _DataProvider.WriteInfoTable(connDB, Nothing, Nothing, Nothing, Now)
                    End Using
                End If
            Else

                ' For a pool, the write inside this If runs only when CompressWithCheck reports
                ' the error table. The write after the If runs every time, so a pool's info table
                ' is written once or twice, while the root database's info table is written only
                ' on an error-table hit.
                If CompressWithCheck(Me(lPoolId, 0)) Then
                    ' nach Reparatur: InfoTable updaten
                    Using connDB As DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                        _DataProvider.WriteInfoTable(connDB, Nothing, Nothing, Nothing, Now)
                    End Using
                End If

                Using connDB As DbConnection = _DataProvider.GetConnection(_DataProvider.GetPoolConnectionString(lPoolId), False)
                    _DataProvider.WriteInfoTable(connDB, Nothing, Nothing, Nothing, Now)
                End Using

            End If

        Catch ex As Exception
            _Tracer.LogErr(ex)
            ThrowException(ex, "CompressDB", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the Jet file with the shared password and asks the OLE DB schema for tables named
    ''' MSysCompactError. The restriction array filters on the fourth column, TABLE_NAME, and leaves
    ''' catalog, schema and type open.
    ''' </summary>
    Private Shared Function CompressErrorCheck(sDBName As String) As Boolean
        Dim hasErrors As Boolean = False


        Using conn As New Data.OleDb.OleDbConnection(String.Format("Provider={0};Data Source={1};Jet OLEDB:Database Password={2};", JETPROVIDER, sDBName, PWD))
            conn.Open()

            Dim restrictions() As String = {Nothing, Nothing, Nothing, "MSysCompactError"}
            Using dt As DataTable = conn.GetOleDbSchemaTable(Data.OleDb.OleDbSchemaGuid.Tables, restrictions)
                ' The check is True only when the schema table has no row errors and contains at
                ' least one row, meaning the error table exists in the file.
                hasErrors = Not dt.HasErrors AndAlso dt.Rows.Count > 0
            End Using
        End Using
        Return hasErrors
    End Function

    ''' <summary>
    ''' Compacts by renaming and rebuilding. For example, C:\x\WDM.MDB is first moved to
    ''' C:\x\WDM.MDB.compactbak. The engine then reads from that backup and writes a new
    ''' C:\x\WDM.MDB, and the method returns the backup path.
    ''' </summary>
    Private Shared Function CompressDatabase(sDBName As String) As String
        Dim jete As JetEngine = New JetEngine()

        Dim sNameDerSicherungsDatenbank As String = sDBName & ".compactbak"

        ' _DeleteFile moves its first argument onto its second, so this call renames the database
        ' to the backup name. This move must happen before compaction, because CompactDatabase
        ' writes to the original path.
        _DeleteFile(sDBName, sNameDerSicherungsDatenbank)

        Try

            ' hier wird die Datenbank komprimiert.
            jete.CompactDatabase(sNameDerSicherungsDatenbank, sDBName,
                                 String.Format("Jet OLEDB:Database Password={0};", PWD))

            ' Success is logged only when BE_Lib reports parameter 206 active. Failures are always
            ' logged.
            If BE_Lib.AufParameterAktiv(206) Then
                Dim xblog As LoggerEx = New LoggerEx(GetLogFileName(""))
                xblog.LogError(String.Format("Beim Komprimieren der Datenbank {0} ist kein Fehler aufgetreten.", sDBName))
            End If

        Catch error1 As Exception
            ' On failure, the failure is logged first. The backup is then moved back onto sDBName,
            ' which puts the uncompacted file back in place before the exception is passed on.
            Dim xblog As LoggerEx = New LoggerEx(GetLogFileName(sDBName & ".LOG"))
            xblog.LogError(String.Format("Beim Komprimieren der Datenbank {0} ist ein Fehler aufgetreten ({1}).\n" &
                                         "Die Datenbank wird aus der Sicherungsdatei {2} wiederhergestellt.", sDBName,
                                         error1.Message, sNameDerSicherungsDatenbank).Replace("\n", System.Environment.NewLine).Replace("\t", vbTab))
            If Not String.IsNullOrEmpty(sNameDerSicherungsDatenbank) AndAlso Not String.IsNullOrEmpty(sDBName) Then
                _DeleteFile(sNameDerSicherungsDatenbank, sDBName)
            End If
            ThrowException(error1, "CompressDatabase", Nothing)
        End Try

        Return sNameDerSicherungsDatenbank

    End Function

    ''' <summary>
    ''' The argument is not used, so every caller writes to the same fixed log file in the
    ''' workstation's log folder. PrepareLogFile runs on each call, before the path is returned.
    ''' </summary>
    Private Shared Function GetLogFileName(logfileOld As String) As String
        Dim logfile As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.LogfilePath) + "rm.bu.windowsdatamanager.compressdatabase.log"
        modMainWDM.PrepareLogFile(logfile)
        Return logfile
    End Function

    ''' <summary>
    ''' Despite the name, this method first moves the first path onto the second. The first path is
    ''' deleted only if afterwards both files still exist, which covers a move that copied without
    ''' removing its source.
    ''' </summary>
    Private Shared Sub _DeleteFile(sNameDerSicherungsDatenbank As String, sDBName As String)
        galvolin.common.out.General.FileSystem.MoveFile(sNameDerSicherungsDatenbank, sDBName)

        If IO.File.Exists(sNameDerSicherungsDatenbank) AndAlso IO.File.Exists(sDBName) Then
            galvolin.common.out.General.FileSystem.KillFile(sNameDerSicherungsDatenbank, False)
        End If
    End Sub

    ''' <summary>
    ''' Compacts the file, then checks whether Jet left an error table. It returns True when that
    ''' table exists, and CompressDB uses that result to decide whether to write the info table.
    ''' </summary>
    Private Shared Function CompressWithCheck(ByVal sDBName As String) As Boolean
        Dim sNameDerSicherungsDatenbank As String

        ' hier wird die Datenbank komprimiert.
        sNameDerSicherungsDatenbank = CompressDatabase(sDBName)

        Dim rc As Boolean = False
        ' The check runs against the newly written file at sDBName, not against the backup.
        If CompressErrorCheck(sDBName) Then
            Dim bLog As New LoggerEx(GetLogFileName(sDBName + ".LOG"))
            bLog.LogError(String.Format("Beim Komprimieren der Datenbank {0} ist ein Fehler aufgetreten.\n" &
                                        "Die Datenbank wird aus der Sicherungsdatei {1} wiederhergestellt.", sDBName,
                                        sNameDerSicherungsDatenbank).Replace("\n", System.Environment.NewLine).Replace("\t", vbTab))
            rc = True
        Else
            If BE_Lib.AufParameterAktiv(206) Then
                Dim xblog As LoggerEx = New LoggerEx(GetLogFileName(""))
                xblog.LogError($"Beim Komprimieren der Datenbank {sDBName} ist kein Fehler aufgetreten.")
            End If
        End If
        ' This call runs in both branches, with the backup as source and the database path as
        ' target. What happens to an existing target is decided by FileSystem.MoveFile, and the
        ' second file is deleted only if both paths still exist afterwards.
        _DeleteFile(sNameDerSicherungsDatenbank, sDBName)
        Return rc
    End Function

    ''' <summary>
    ''' Defaults the mode to MODE_WDM when none has been chosen. Because the setter only acts while
    ''' the mode is MODE_NONE, this call never overrides a mode that is already set.
    ''' </summary>
    Private Sub CheckInit()
        If mProgMode = WDMPROGMODES.MODE_NONE Then
            WDMProgMode = WDMPROGMODES.MODE_WDM
        End If
    End Sub

    ''' <summary>
    ''' Without a licence the getter returns 0 and the setter does nothing. The setter is one-shot:
    ''' it acts only while the mode is MODE_NONE, and it runs the whole setup of provider, database
    ''' check, base path, root name and mask list.
    ''' </summary>
    Public Property WDMProgMode() As WDMPROGMODES
        Get
            If Not mbLicence Then
                Return 0
            Else
                Return mProgMode
            End If
        End Get
        Set(value As WDMPROGMODES)
            If mbLicence AndAlso mProgMode = WDMPROGMODES.MODE_NONE Then
                mProgMode = value
                ' Only a mode with value 0 keeps mbSQL as the constructor set it. Any other mode
                ' forces the Jet backend before the provider is created.
                If mProgMode <> 0 Then
                    mbSQL = False
                End If

                If mbSQL Then
                    'SQL-Datenbank gibt es nur im normalen WDM-Mode.
                    SetSQLDBName()
                End If

                ' The provider is built before CheckDatabase and RefreshMaskenList, both of which
                ' run after it. It depends on the mode and on mbSQL, which are settled just above.
                _CreateDBProvider()

                ' The base path is the pool path plus \IMS\MDB\ plus the mode letter. For example,
                ' MODE_VOLLZUG gives ...\IMS\MDB\V, so the file checked is ...\IMS\MDB\VWDM.MDB.
                ' Setting MODE_NONE would raise inside ProgMode2Kennzeichen at this point.
                Dim msDBBase As String = RARuntime.Instance.RAPlatz.sPoolPath & "\IMS\MDB\" & ProgMode2Kennzeichen

                If Not CheckDatabase(msDBBase & "WDM.MDB") Then
                    ' Setting the mode back to 0 makes the one-shot setter usable again after the
                    ' exception below. msDBBaseName and RootDBName are left unchanged.
                    mProgMode = 0
                    If Tracer.RADebugFlag(4) Then
                        Tracer.Monitor("WDMProgMode", "Fehler in der WDM-Datenbank '" & msDBBase & "WDM.MDB'")
                    End If
                    Throw New RADatabaseException("Fehler in der WDM-Datenbank '" & msDBBase & "WDM.MDB'")
                End If

                ' msDBBaseName is assigned only after the database check has passed.
                msDBBaseName = msDBBase

                ' SQL Server uses the fixed root name WDMSQL, while the Jet backend derives its
                ' root name in SetRootDBName.
                If mbSQL Then
                    RootDBName = "WDMSQL"
                Else
                    SetRootDBName()
                End If

                ' The mask list is loaded last, once the mode, provider and database names are all
                ' in place.
                RefreshMaskenList(True)

            End If

        End Set
    End Property

    ''' <summary>
    ''' Maps the mode to the one-character file prefix: MODE_WDM gives 0, MODE_AZUBI gives Z,
    ''' MODE_VOLLZUG gives V and MODE_EURO gives 1. Without a licence, or for a mode not listed, the
    ''' result is an empty string. MODE_NONE raises an error instead.
    ''' </summary>
    Public ReadOnly Property ProgMode2Kennzeichen() As String
        Get
            Dim slRC As String = ""

            If Not mbLicence Then
                Return slRC
            End If

            Select Case mProgMode
                Case WDMPROGMODES.MODE_NONE
                    Err.Raise(-2147220502, , "Programm-Modus noch nicht gesetzt")
                Case WDMPROGMODES.MODE_WDM
                    slRC = "0"
                Case WDMPROGMODES.MODE_AZUBI
                    slRC = "Z"
                Case WDMPROGMODES.MODE_VOLLZUG
                    slRC = "V"
                Case WDMPROGMODES.MODE_EURO
                    slRC = "1"
            End Select
            Return slRC
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the stored number only with a licence and in MODE_VOLLZUG, and 0 in every
    ''' other case.
    ''' </summary>
    Public Property NotarNummer() As Integer
        Get
            If Not mbLicence Then
                Return 0
            ElseIf mProgMode <> WDMPROGMODES.MODE_VOLLZUG Then
                Return 0
            Else
                Return mlNotarNummer
            End If
        End Get
        Set(value As Integer)
            If mbLicence Then
                ' Setting a notary number before any mode is chosen switches the class to
                ' MODE_VOLLZUG, which runs the full mode setup and its database check. If a
                ' different mode is already set, the number is discarded without error.
                If mProgMode = WDMPROGMODES.MODE_NONE Then
                    WDMProgMode = WDMPROGMODES.MODE_VOLLZUG
                End If

                If mProgMode = WDMPROGMODES.MODE_VOLLZUG Then
                    mlNotarNummer = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The licence flag stays True unless the runtime reports RAlLizenz2001 above zero and module
    ''' 10 is not licensed. Every member that checks mbLicence follows this decision.
    ''' </summary>
    Public Sub New()
        mbLicence = True
        If RARuntime.Instance.RAlLizenz2001 > 0 Then
            If Not RARuntime.Instance.RAb_ModulIstLizenziert(10) Then
                mbLicence = False
            End If
        End If


        ' Any existing Daten collection is cleared and released here. A new one is created further
        ' down, so the constructor always ends with an empty collection.
        If Not (Daten Is Nothing) Then
            Daten.Clear()
            Daten = Nothing
        End If


        Masken = Nothing
        PoolList = Nothing

        ' The mode starts as MODE_NONE, which is the state in which the one-shot WDMProgMode
        ' setter, CheckInit and the NotarNummer setter are able to act.
        mProgMode = WDMPROGMODES.MODE_NONE
        mVNSortOrder = eVARNAMESORTORDER.VNSORT_NONE

        msPublisher = RARuntime.Instance.RADat(23)
        ' gbSELVOLIO is set by a substring test on the publisher text. If that test fails, a
        ' second substring test on runtime value 647 is used.
        gbSELVOLIO = InStr(msPublisher, "RA Programmber") > 0
        If Not gbSELVOLIO Then
            gbSELVOLIO = InStr(RARuntime.Instance.RADat(647), "WDM") > 0
        End If

        ' The publisher text is cleaned in three steps: drop a trailing Chr(250), walk back over
        ' trailing digits, then trim. For example, "Name 123" stops at the space and becomes
        ' "Name". A text made only of digits becomes empty.
        If Right$(msPublisher, 1) = Chr(250) Then msPublisher = Left$(msPublisher, Len(msPublisher) - 1)
        Dim slPos As Integer = Len(msPublisher)
        Do While slPos >= 1
            If InStr("0123456789", Mid$(msPublisher, slPos, 1)) = 0 Then Exit Do
            slPos = slPos - 1
        Loop
        msPublisher = RARuntime.Instance.RAToAnsi(Trim$(Left$(msPublisher, slPos)))
        ' The cleaned name is passed to RAGetProfile with FriendlyName against the user's
        ' 32WDM.INI, and it is also given as the third argument. Runtime value 199 is then
        ' appended in parentheses.
        msPublisher = RARuntime.Instance.RAGetProfile("FriendlyName", msPublisher, msPublisher,
                                                      RARuntime.Instance.RAPlatz.sDatPath & "\BENUTZER\32WDM.INI") &
                                                       " (" & RARuntime.Instance.RADat(199) & ")"


        ' WDMCONSTS must exist before any Create method runs, because all column widths are read
        ' from it.
        WDMCONSTS = New WDMTypes()

        mbSQL = RARuntime.Instance.RADatDollar(638).Contains("WWW")
        If Daten Is Nothing Then
            Daten = New colWdmDaten
        End If


        ' The tracers are created last, and the Catch blocks of the Create and Compress methods
        ' use _Tracer. _Tracer wraps Tracer, so Tracer has to be assigned first.
        Tracer = New galvolin.common.xptrace.XPTrace("WDM", XPtraceAssemblyDebug.mdl_WDM)

        _Tracer = New clsTraceNet("WDM", Tracer)

    End Sub

End Class
