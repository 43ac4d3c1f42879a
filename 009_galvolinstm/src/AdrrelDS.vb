' Opens and manages one provider-neutral ADO.NET connection, with its command, data adapter and
' optional transaction, to one of three stores: an Access .mdb file, an SQL Server catalog for
' address relations, or an SQL Server catalog for files (Akten). The constructor stores the pool
' short name and database name, then picks the kind from the runtime's conversion state.
' Create_DBconnection builds the provider objects through InitAdapter, composes the connection
' string from DatasourceMDB or SQLCatalog, and creates any missing database, tables or columns.
' Callers then run SQL text through Fill_Data, Fill_Schema, Insert_Data, Update_Data and
' Delete_Data, which all reuse the single oCmd on oConn and open the connection when it is closed.
' Most errors are logged, and the methods return Nothing, zero or an empty string instead of
' rethrowing.
Imports System.IO

Public Class AdrrelDS
    Implements IDisposable


    ''' <summary>
    ''' Created by InitAdapter from the provider factory and shared by every query method, so only
    ''' one statement or reader can be active at a time.
    ''' </summary>
    Private oConn As System.Data.Common.DbConnection
    Private oCmd As System.Data.Common.DbCommand
    ''' <summary>
    ''' Set only by BeginTransaktion. Fill_Data attaches it to oCmd while m_bBeginTrans is True.
    ''' </summary>
    Private oTrans As System.Data.Common.DbTransaction
    Private oParameter As System.Data.Common.DbParameter
    ''' <summary>
    ''' Set once in the constructor. Delete_Data reads it to apply Access-specific DELETE syntax.
    ''' </summary>
    Private m_eKindofDB As eKindofDB
    ''' <summary>
    ''' Holds the reader last returned by Fill_Data. Fill_Data drops this reference before it runs a
    ''' new query.
    ''' </summary>
    Public oDRDaten As System.Data.Common.DbDataReader

    Private oDA As System.Data.Common.DbDataAdapter
    ''' <summary>
    ''' Starts as the constructor argument and is overwritten with a fixed catalog name for both SQL
    ''' kinds. It serves as the .mdb base name and as the catalog base name.
    ''' </summary>
    Private m_Database As String
    Private m_bBeginTrans As Boolean
    ''' <summary>
    ''' Expected forms are empty, a single space, a path containing a colon, or a short pool name;
    ''' DatasourceMDB and SQLCatalog branch on these forms.
    ''' </summary>
    Private _PoolKuerzel As String = ""
    ''' <summary>
    ''' Read only by SQLCatalog, and only when _PoolKuerzel is empty.
    ''' </summary>
    Dim useCurrentPoolIfKuerzelParamIsEmpty As Boolean
    ''' <summary>
    ''' Becomes True only in the eAkteSQL setup, after that table is found or created successfully.
    ''' </summary>
    Private _tblAktenBeteiligteAnsprechpartner_Exists As Boolean
    Public ReadOnly Property DBConnection As System.Data.Common.DbConnection
        Get
            Return oConn
        End Get
    End Property
    Friend ReadOnly Property CmdCommand As System.Data.Common.DbCommand
        Get
            Return oCmd
        End Get
    End Property
    Friend ReadOnly Property DBParameter As System.Data.Common.DbParameter
        Get
            Return oParameter
        End Get
    End Property

    Friend ReadOnly Property DBData_Adapter As System.Data.Common.DbDataAdapter
        Get
            Return oDA
        End Get
    End Property
    Friend ReadOnly Property Get_Transaction As System.Data.Common.DbTransaction
        Get
            Return oTrans
        End Get
    End Property
    Friend Property tblAktenBeteiligteAnsprechpartner_Exists() As Boolean
        Get
            Return _tblAktenBeteiligteAnsprechpartner_Exists
        End Get
        Private Set(ByVal value As Boolean)
            _tblAktenBeteiligteAnsprechpartner_Exists = value
        End Set
    End Property

    ''' <summary>
    ''' Close failures are logged, not raised, so Commit, Rollback and Dispose still finish their
    ''' own cleanup.
    ''' </summary>
    Friend Sub closeConnection()
        Try
            If oConn IsNot Nothing Then
                oConn.Close()
            End If
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.closeConnection() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
    End Sub


    ''' <summary>
    ''' Insert_Data and Update_Data test this flag so that they keep the connection open between
    ''' statements of a transaction.
    ''' </summary>
    Private Property Begin_Transaction() As Boolean
        Get
            Begin_Transaction = m_bBeginTrans
        End Get
        Set(ByVal Value As Boolean)
            m_bBeginTrans = Value
        End Set
    End Property
    ''' <summary>
    ''' The connection must be open before BeginTransaction can be called. If this fails, the flag
    ''' keeps its previous value and oTrans is left as it was.
    ''' </summary>
    Friend Sub BeginTransaktion()
        Try
            If oConn.State <> ConnectionState.Open Then
                oConn.Open()
            End If
            oTrans = oConn.BeginTransaction
            Begin_Transaction = True
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.BeginTransaktion() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
    End Sub
    ''' <summary>
    ''' If the commit fails, a rollback is attempted. In every case the flag is then cleared and the
    ''' connection closed, so the next batch needs a new BeginTransaktion.
    ''' </summary>
    Friend Sub CommitTransaktion()
        Try
            oTrans.Commit()
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.CommitTransaktion() Commit ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
            Try
                oTrans.Rollback()
            Catch ex2 As Exception
                modMain_akten.LogDatei("AdrrelDS.Create_DBconnection() Rollback ex: " & ex2.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
                MsgBox(ex2.ToString)
            End Try

        End Try
        ' Placed outside the Try so that it runs whether the commit succeeded, failed, or the
        ' rollback also failed.
        Begin_Transaction = False
        closeConnection()
    End Sub
    ''' <summary>
    ''' Clears the flag and closes the connection even when the rollback throws, which matches
    ''' CommitTransaktion.
    ''' </summary>
    Friend Sub RollbackTransaktion()
        Try
            oTrans.Rollback()
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.RollbackTransaktion() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
            MsgBox(ex.ToString)
        End Try
        Begin_Transaction = False
        closeConnection()
    End Sub
    ''' <summary>
    ''' Builds the .mdb path. Any ".mdb" is removed from m_Database and then appended again, so
    ''' "Adrrel" and "Adrrel.mdb" both give one suffix. For example, short name "P1" gives
    ''' sDatPath\P1\ADR\Adrrel.mdb.
    ''' </summary>
    Private ReadOnly Property DatasourceMDB() As String
        Get
            Dim sRet As String = ""
            Try
                If Not String.IsNullOrEmpty(_PoolKuerzel) Then
                    ' A colon marks an absolute folder, which is used directly without the ADR
                    ' subfolder. For example, "D:\Pool" gives D:\Pool\Adrrel.mdb.
                    If _PoolKuerzel.Contains(":") Then
                        sRet = Path.Combine(_PoolKuerzel, Replace(m_Database, ".mdb", "")) & ".mdb"
                    Else
                        sRet = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, _PoolKuerzel.Trim & "\ADR\" & Replace(m_Database, ".mdb", "")) & ".mdb"
                    End If
                Else
                    ' With no short name, the current pool's ADR folder is used.
                    sRet = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath & "\ADR\" & Replace(m_Database, ".mdb", "") & ".mdb"
                End If
            Catch ex As Exception
                modMain_akten.LogDatei("AdrrelDS.DatasourceMDB() sRet: " & sRet & ", ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
            End Try

            Return sRet
        End Get
    End Property

    Friend ReadOnly Property Konvertierungslevel() As eKindofDB
        Get
            Return m_eKindofDB
        End Get
    End Property

    Private Property DatabaseName() As String
        Get
            Return m_Database
        End Get
        Set(ByVal sValue As String)
            m_Database = sValue
        End Set
    End Property
    ''' <summary>
    ''' Derives the catalog name that Get_Connectionstring_SQL and the schema helpers use. For
    ''' example, short name "K1" with DatabaseName "SELVOLIO" gives "SELVOLIO_K1". On any exception
    ''' it falls back to the name without a suffix.
    ''' </summary>
    Private ReadOnly Property SQLCatalog() As String
        Get
            Try
                If Not String.IsNullOrEmpty(_PoolKuerzel) Then
                    ' A single space is a deliberate value that selects the catalog without a
                    ' suffix, even though the string is not empty.
                    If _PoolKuerzel.Equals(" ") Then
                        Return m_Database.Trim
                    ElseIf _PoolKuerzel.Contains(":") AndAlso Not _PoolKuerzel.ToLower() = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToLower Then
                        Return DatabaseName.Trim & "_" & _PoolKuerzel.ToLower.Replace(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower, "").Replace("\", "")
                    Else
                        Return DatabaseName.Trim & "_" & _PoolKuerzel.Trim
                    End If
                Else
                    ' With no short name, the last segment of the current pool path is appended,
                    ' but only when the flag is set and the pool path differs from the data path.
                    ' For example, sPoolPath "D:\Dat\P3" gives "RAAdrRel_P3".
                    If useCurrentPoolIfKuerzelParamIsEmpty AndAlso galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.ToLower <> galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower Then
                        Return DatabaseName.Trim & "_" & galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.Substring(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath.LastIndexOf("\") + 1).Trim
                    Else
                        Return m_Database.Trim
                    End If
                End If
            Catch ex As Exception
                modMain_akten.LogDatei("AdrrelDS.SQLCatalog() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
                Return m_Database.Trim
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Asks the stored procedure spFastTableExist whether the table exists and reads its integer
    ''' return value, where nonzero means it exists. The parameters are SqlClient types, and the
    ''' method is called only in the eAkteSQL setup, where the SqlClient provider is loaded.
    ''' </summary>
    Private Function SQL_TableExist(ByVal sTablename As String) As Boolean
        ' For a Boolean return type, Nothing converts to False.
        If oCmd.Connection Is Nothing Then Return Nothing
        Dim prmReturnValue As SqlClient.SqlParameter = New SqlClient.SqlParameter
        With oCmd
            .CommandType = CommandType.StoredProcedure

            Try
                .CommandText = "spFastTableExist"

                ' Removes parameters left from an earlier call on the shared command.
                .Parameters.Clear()

                Dim prmIn As SqlClient.SqlParameter = New SqlClient.SqlParameter
                With prmIn
                    .ParameterName = "@nvcTableName"
                    .Direction = ParameterDirection.Input
                    .Value = sTablename
                End With
                .Parameters.Add(prmIn)

                prmReturnValue.ParameterName = "@Return_Value"
                prmReturnValue.Direction = ParameterDirection.ReturnValue
                prmReturnValue.Value = 0
                .Parameters.Add(prmReturnValue)

                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If
                .ExecuteNonQuery()
            Finally
                ' The shared command is switched back to text mode even when the call throws, so
                ' later SQL-text queries still work. Exceptions themselves reach the caller.
                .CommandType = CommandType.Text
            End Try

            Return CInt(prmReturnValue.Value) <> 0
        End With
    End Function

    ''' <summary>
    ''' Reads winexe\SQL_SCR\SELVOLIO\&lt;scriptName&gt;.SQL from the network program path in the
    ''' system ANSI encoding and runs it against SQLCatalog in one call. It then creates the
    ''' database logins. It returns False if login creation fails or anything throws.
    ''' </summary>
    Private Function tabellenanlegen(ByVal scriptName As String) As Boolean
        Try
            Dim mssql As New galvolin.common.database.MSSQLFunktionen
            Dim scriptfile As String = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\" & scriptName & ".SQL"
            Dim fileStream As StreamReader = New StreamReader(scriptfile, System.Text.Encoding.Default)
            Dim sbSQLScript As New System.Text.StringBuilder()
            sbSQLScript.Append(fileStream.ReadToEnd())
            fileStream.Close()

            Dim arrSplit As String() = System.Text.RegularExpressions.Regex.Split(sbSQLScript.ToString(), "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)

            mssql.ExecuteScript(SQLCatalog, sbSQLScript.ToString)


            'Anlegen eines Anmeldenamens, basierend auf der Anwendungsoption
            If Not mssql.CreateDatabaseLogins(SQLCatalog) Then
                Return False
            End If

            Return True

        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.tabellenanlegen() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
            tabellenanlegen = False
        End Try

    End Function


    ''' <summary>
    ''' Both branches point at SQLCatalog on the configured server. Integrated mode uses SSPI with
    ''' an empty user ID; any other mode uses the stored SQL user and password.
    ''' </summary>
    Friend Function Get_Connectionstring_SQL() As String
        Dim sRet = ""
        Try

            If galvolin.common.ramain.RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = common.contracts.RASQLAuthentifizierung.nur_Integrated Then
                sRet = "Data Source=" & galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName & ";Persist Security Info=False;User ID=;Password=;Integrated Security=SSPI;Initial Catalog=" & SQLCatalog
            Else
                'Integrated Sercurity in den Verbindungnseigenschaften wird durch false abstellen.
                sRet = "Persist Security Info=False;User ID=" & galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerBenutzer & ";Password=" & galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerPWD & ";Initial Catalog=" & SQLCatalog & ";Data Source=" & galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName
            End If
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.Get_Connectionstring_SQL() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Loads the provider for the chosen kind, sets the connection string, and then makes sure the
    ''' target store and its schema exist. Any failure is logged, which may leave oConn unset.
    ''' </summary>
    Private Sub Create_DBconnection(ByVal eArtDB As eKindofDB)
        Try

            Select Case eArtDB
                Case eKindofDB.eAccess
                    Call InitAdapter("System.Data.OleDb")
                    ' The Jet OLE DB provider exists only for 32-bit processes, so a 64-bit
                    ' process uses the ACE provider instead.
                    If Environment.Is64BitProcess Then
                        oConn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0; OLE DB Services = -1; Data Source=" & DatasourceMDB & ";"
                    Else
                        oConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; OLE DB Services = -1; Data Source=" & DatasourceMDB & ";"
                    End If
                    ' A missing file is created with the Adrrel and Akte tables before it is used.
                    ' The creation result is not checked.
                    If Not FileIO.FileSystem.FileExists(DatasourceMDB) Then
                        'Adrrel.mdb wurde nicht gefunden.
                        'Neu anlegen-------------------
                        If AnlegenDBAdrrel(DatasourceMDB) Then
                        End If
                    End If
                Case eKindofDB.eSQL
                    Call InitAdapter("System.Data.SqlClient")
                    oConn.ConnectionString = Get_Connectionstring_SQL()
                    'Neu anlegen, wenn sie nicht existiert.
                    AnlegenSQLAdrrel(SQLCatalog)
                Case eKindofDB.eAkteSQL
                    Call InitAdapter("System.Data.SqlClient")
                    oConn.ConnectionString = Get_Connectionstring_SQL()

                    ' Without tblAkten the catalog is new and gets the full "aktenneu" script.
                    ' Without tblAktenStundensaetze it gets the "UpdateAkten" script. Base
                    ' creation has to come first.
                    Dim blnIsTableAnwargungsordnerExists As Boolean = SQL_TableExist("tblAkten")
                    If blnIsTableAnwargungsordnerExists = False Then
                        Call tabellenanlegen("aktenneu")
                    End If

                    Dim blnIsTableStandardStundensatzExists As Boolean = SQL_TableExist("tblAktenStundensaetze")
                    If blnIsTableStandardStundensatzExists = False Then
                        Call tabellenanlegen("UpdateAkten")
                    End If

                    ' These checks run after table creation, because they read the schemas of
                    ' tblAktenWiedervorlagen and tblAkten.
                    CheckForWiedervorlageSchemaUpdate()

                    CheckForSchemaUpdate9()

                    'SCHEMA-ÄNDERUNGEN 
                    If blnIsTableAnwargungsordnerExists OrElse SQL_TableExist("tblAkten") Then
                        ' Each new NOT NULL column gets a default, so the ALTER also succeeds on
                        ' tables that already hold rows.
                        EnsureColumnExists("tblAkten", "dtEAkteArchivierung", "DATETIME NOT NULL DEFAULT (0)")
                        EnsureColumnExists("tblAkten", "lAufbewahrungsfrist", "int NOT NULL DEFAULT (0)")
                        EnsureColumnExists("tblAkten", "bLoeschschutz", "BIT NOT NULL DEFAULT (0)")
                        EnsureColumnExists("tblAkten", "lPruefungGwG", "int NOT NULL DEFAULT (0)")
                        EnsureColumnExists("tblAkten", "sPasswort", "nvarchar(255) NOT NULL DEFAULT ''")
                    End If
                    'mehrere Ansprechpartner
                    If G.IstMehrereAnsprechpartnerZuAktenbeteiligteAufSqlAktiv Then
                        Try
                            If SQL_TableExist("tblAktenBeteiligteAnsprechpartner") Then
                                tblAktenBeteiligteAnsprechpartner_Exists = True
                            Else
                                tblAktenBeteiligteAnsprechpartner_Exists = tabellenanlegen("AktBetAnsp")
                            End If
                        Catch ex As Exception
                            modMain_akten.LogDatei("AdrrelDS.Create_DBconnection() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
                        End Try
                    End If
            End Select
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.Create_DBconnection() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
    End Sub

    ''' <summary>
    ''' Reads column metadata from a one-row SELECT and compares captions case-insensitively. A
    ''' missing column is added by an ALTER TABLE that is itself guarded by a syscolumns check, so
    ''' running it twice changes nothing.
    ''' </summary>
    Private Sub EnsureColumnExists(tableName As String, columnName As String, columnDefinition As String)
        Try
            ' If Fill_Schema returns Nothing, accessing Columns throws, and the error is logged
            ' below.
            Dim SchemaTable = Fill_Schema("Select TOP 1 * FROM " & tableName)
            Dim blnIsColumnExists = False
            For i = 0 To SchemaTable.Columns.Count - 1
                If String.Equals(SchemaTable.Columns(i).Caption, columnName, StringComparison.OrdinalIgnoreCase) Then
                    blnIsColumnExists = True
                    Exit For
                End If
            Next

            'Spalte nicht vorhanden, fügen wir sie hinzu
            If Not blnIsColumnExists Then
                Dim mSql As New galvolin.common.database.MSSQLFunktionen
                mSql.ExecuteScript(SQLCatalog,
                    String.Format("IF NOT EXISTS (SELECT name FROM syscolumns WHERE name = N'{0}' AND id = OBJECT_ID(N'{1}')) ", columnName, tableName) &
                    String.Format("ALTER TABLE {0} ADD {1} {2}", tableName, columnName, columnDefinition)
                )
            End If

        Catch ex As Exception
            modMain_akten.LogDatei($"Err {NameOf(EnsureColumnExists)}, sp: {tableName}.{columnName} Ex: {ex.ToString}", LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler)
        End Try
    End Sub

    ''' <summary>
    ''' Adds sBemerkung to tblAktenWiedervorlagen when the lowercased captions do not contain it.
    ''' Errors from the ALTER are discarded without logging.
    ''' </summary>
    Private Sub CheckForWiedervorlageSchemaUpdate()
        Try
            Dim SchemaTable = Me.Fill_Schema("select * from tblAktenWiedervorlagen")
            Dim blnIsColumnExists = False
            For i = 0 To SchemaTable.Columns.Count - 1
                If SchemaTable.Columns(i).Caption.ToLower = "sbemerkung" Then
                    blnIsColumnExists = True
                    Exit For
                End If
            Next
            If Not blnIsColumnExists Then
                Try
                    Dim mSql As New galvolin.common.database.MSSQLFunktionen
                    mSql.ExecuteScript(SQLCatalog, "ALTER TABLE tblAktenWiedervorlagen ADD sBemerkung NVARCHAR(256)" & " NOT NULL DEFAULT ('')")
                Catch exi As Exception
                End Try
            End If
        Catch ex As Exception
            modMain_akten.LogDatei(ex.ToString, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler)
        End Try
    End Sub
    ''' <summary>
    ''' If the sMandant column is shorter than 150 characters, update9.SQL is run. For example,
    ''' nvarchar(50) reports MaxLength 50 and triggers the script; once the column is 150 or longer,
    ''' the script is skipped.
    ''' </summary>
    Private Sub CheckForSchemaUpdate9()
        Try
            Dim SchemaTable = Me.Fill_Schema("Select TOP 1 sMandant FROM tblAkten")
            If SchemaTable.Columns(0).MaxLength < 150 Then
                Dim sScript As String = IO.File.ReadAllText(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\update9.SQL", System.Text.Encoding.Default)
                Dim mSql As New galvolin.common.database.MSSQLFunktionen
                mSql.ExecuteScript(SQLCatalog, sScript)
            End If
        Catch ex As Exception
            modMain_akten.LogDatei(ex.ToString, LogDateien.Stammdaten, AktionLog.Ändern, StatusLog.Fehler)
        End Try
    End Sub


    ''' <summary>
    ''' Creates the connection, command and adapter from the named provider factory and binds the
    ''' command to the connection. An empty provider name leaves them all unset.
    ''' </summary>
    Private Sub InitAdapter(ByVal sProvider As String)
        Try
            If Not String.IsNullOrEmpty(sProvider) Then
                Dim DBProv As System.Data.Common.DbProviderFactory = System.Data.Common.DbProviderFactories.GetFactory(sProvider)

                oConn = DBProv.CreateConnection
                oCmd = DBProv.CreateCommand
                oCmd.Connection = oConn
                oDA = DBProv.CreateDataAdapter
                ' Passthrough keeps source column names for unmapped columns. AddWithKey makes
                ' FillSchema include key and length information, which CheckForSchemaUpdate9
                ' relies on.
                oDA.MissingMappingAction = MissingMappingAction.Passthrough
                oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey
                oParameter = DBProv.CreateParameter()
            End If
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.InitAdapter() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
    End Sub

    Friend Function Fill_Data(ByVal sSQL As String) As System.Data.Common.DbDataReader
        Return Me.Fill_Data(sSQL, CommandBehavior.Default)
    End Function
    ''' <summary>
    ''' Opens the connection with up to ten attempts 200 ms apart, waits for it to leave Connecting,
    ''' then tries ExecuteReader up to ten times 100 ms apart. It returns Nothing on any failure.
    ''' The connection stays open because the reader still needs it.
    ''' </summary>
    Friend Function Fill_Data(ByVal sSQL As String, ByVal cmdBehavior As System.Data.CommandBehavior) As System.Data.Common.DbDataReader
        If Not oDRDaten Is Nothing Then
            oDRDaten = Nothing
        End If
        Dim i As Integer, j As Integer
        Dim sErrText As String = String.Empty
        Try

            If (Not oConn Is Nothing) AndAlso (Not oCmd Is Nothing) AndAlso (Not oCmd.Connection Is Nothing) Then
                ' While a transaction is active on the connection, a command must carry it or it
                ' cannot execute.
                If m_bBeginTrans Then
                    oCmd.Transaction = oTrans
                End If
                oCmd.CommandText = sSQL

                ' Connecting is treated like Closed, so an open is attempted in that state too.
                If oConn.State = ConnectionState.Closed OrElse oConn.State = ConnectionState.Connecting Then
                    Do While j < 10
                        Try
                            oConn.Open()
                            j = 10
                        Catch ex As Exception
                            ' The provider's exception text is lowercased and matched. A missing
                            ' .mdb file cannot be fixed by retrying, so the method gives up at
                            ' once.
                            If ex.Message.ToLower.Contains("adrrel.mdb' nicht gefunden") Then
                                'DB kann nicht geöffnet werden, da die DB unter dem Pfad nicht gefunden wurde.
                                Return Nothing
                            End If
                            If ex.Message.ToLower.Contains("fehler bei der anmeldung") Then
                                Dim mssql As New galvolin.common.database.MSSQLFunktionen
                                ' A login failure during this conversion state, when the catalog
                                ' does not exist, also ends the attempt without retrying.
                                If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.LädtCspoolLex) AndAlso Not mssql.DatabaseExists(SQLCatalog) Then
                                    Logger.AppendEx1("Adrrel:Fill_Data", ex)
                                    Return Nothing
                                End If
                            End If


                            j = j + 1
                            galvolin.common.ramain.RARuntime.Instance.RABSleep(200)
                            sErrText &= j.ToString & ":" & ex.Message & Chr(13) & Chr(10)

                            ' After the tenth failed open, the details are shown. If the RaInit
                            ' runtime data contains "debug", the accumulated per-attempt list is
                            ' shown; otherwise the SQL, inner exception and stack trace are shown.
                            If j = 10 Then
                                Dim sInner As String = String.Empty
                                Dim sStackTrace As String = String.Empty
                                If ex.StackTrace IsNot Nothing Then
                                    sStackTrace = ex.StackTrace
                                End If
                                If ex.InnerException IsNot Nothing Then
                                    sInner = ex.InnerException.ToString
                                End If
                                If sErrText.Length > 0 AndAlso galvolin.common.ramain.RARuntime.Instance.RADat(common.definitions.Dateivariablen.RaInit).Contains("debug") Then
                                    MsgBox(sErrText & ex.Message, MsgBoxStyle.Information, "Adrrel: Connect to Database")
                                Else
                                    MsgBox(ex.Message & Chr(13) & sSQL & Chr(13) & sInner & Chr(13) & sStackTrace, MsgBoxStyle.Information, "Adrrel: Connect to Database")
                                End If
                                Return Nothing
                            End If
                        End Try
                    Loop

                End If
                ' The index reaches 10 only after ten 200 ms waits, which is about 2 s. If the
                ' connection is still Connecting at that point, the method returns Nothing.
                For i = 0 To 10
                    If i = 10 Then
                        Return Nothing
                    End If
                    If oConn.State <> System.Data.ConnectionState.Connecting Then
                        Exit For
                    End If
                    galvolin.common.ramain.RARuntime.Instance.RABSleep(200)
                Next

                j = 0
                Do While j < 10
                    Try
                        oDRDaten = oCmd.ExecuteReader(cmdBehavior)
                        j = 10
                    Catch ex As Exception
                        j = j + 1
                        ' After the tenth failure a message is shown and the loop ends. oDRDaten
                        ' is then still Nothing, so Nothing is returned.
                        If j = 10 Then
                            Dim sCallingAsm As String = String.Empty
                            If System.Reflection.Assembly.GetEntryAssembly IsNot Nothing Then
                                sCallingAsm = System.Reflection.Assembly.GetEntryAssembly.ManifestModule.Name
                            End If
                            MsgBox(sSQL & vbCrLf & "Aufrufer: " & sCallingAsm & Chr(13) & ex.ToString, MsgBoxStyle.Information, "Adrrel: Fill_Data ExecuteReader")
                        Else
                            galvolin.common.ramain.RARuntime.Instance.RABSleep(100)
                        End If
                    End Try
                Loop
            End If
        Catch ex As Exception
            Dim sInner As String = String.Empty
            Dim sStackTrace As String = String.Empty
            If ex.StackTrace IsNot Nothing Then
                sStackTrace = ex.StackTrace
            End If
            If ex.InnerException IsNot Nothing Then
                sInner = ex.InnerException.ToString
            End If
            Dim sCallingAsm As String = String.Empty
            If System.Reflection.Assembly.GetEntryAssembly IsNot Nothing Then
                sCallingAsm = System.Reflection.Assembly.GetEntryAssembly.ManifestModule.Name
            End If
            MsgBox(ex.Message & Chr(13) & sSQL & vbCrLf & "Aufrufer: " & sCallingAsm & Chr(13) & sInner & Chr(13) & sStackTrace, MsgBoxStyle.Information, "Adrrel:Fill_Data")
            Return Nothing
        End Try


        Return oDRDaten

    End Function
    ''' <summary>
    ''' FillSchema with SchemaType.Mapped loads only column metadata, no rows, through the shared
    ''' command. It returns Nothing when the objects are missing or the call fails, and leaves the
    ''' connection open.
    ''' </summary>
    Friend Function Fill_Schema(ByVal sSQL As String) As System.Data.DataTable
        Try

            If (Not oConn Is Nothing) AndAlso (Not oCmd Is Nothing) AndAlso (Not oCmd.Connection Is Nothing) Then
                oCmd.CommandText = sSQL
                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If
                Dim DTSchema As New DataTable
                oDA.SelectCommand = oCmd
                Return oDA.FillSchema(DTSchema, SchemaType.Mapped)
            End If
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.Fill_Schema() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
        Return Nothing

    End Function
    ''' <summary>
    ''' Returns the number of affected rows, or 0 on error. The connection stays open afterwards.
    ''' </summary>
    Friend Function Delete_Data(ByVal sSQL As String) As Integer
        Dim iRet As Integer = 0
        Try

            If (Not oCmd Is Nothing) AndAlso (Not oCmd.Connection Is Nothing) Then
                ' Access gets "DELETE *" when it is not already present, and the whole statement
                ' is uppercased. For example, "delete from Akte" becomes "DELETE * FROM AKTE".
                If m_eKindofDB = eKindofDB.eAccess And InStr(UCase(sSQL), "DELETE *") = 0 Then
                    sSQL = Replace(UCase(sSQL), "DELETE", "DELETE *")
                End If
                oCmd.CommandText = sSQL
                If oCmd.Connection.State = ConnectionState.Closed Then
                    oCmd.Connection.Open()
                End If
                iRet = oCmd.ExecuteNonQuery()
            End If

        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.Delete_Data() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
        Return iRet
    End Function
    ''' <summary>
    ''' Returns the new identity as text when rows were inserted and bReturnIdentity is True.
    ''' Otherwise it returns the row count as text, and "0" on an exception.
    ''' </summary>
    Friend Function Insert_Data(ByVal sSQL As String, Optional ByVal bReturnIdentity As Boolean = True, Optional ByVal KeinCloseConnection As Boolean = False) As String
        Dim sRet As String = ""
        Try

            If (Not oConn Is Nothing) AndAlso (Not oCmd Is Nothing) AndAlso (Not oCmd.Connection Is Nothing) Then
                oCmd.CommandText = sSQL
                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If
                Dim iRet As Integer = oCmd.ExecuteNonQuery()
                If iRet > 0 And bReturnIdentity = True Then
                    ' @@Identity applies to the current session, so it has to be read on the same
                    ' open connection before any close.
                    oCmd.CommandText = "Select @@Identity"
                    sRet = oCmd.ExecuteScalar().ToString
                Else
                    sRet = iRet.ToString
                End If
                ' The connection stays open during a transaction or when the caller asks for it to
                ' stay open.
                If Begin_Transaction = False And KeinCloseConnection = False Then
                    closeConnection()
                End If
            End If
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.Insert_Data() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
            MsgBox(ex.Message & Chr(13) & sSQL, , "Insert_data")
            Return "0"
        End Try
        Return sRet
    End Function
    ''' <summary>
    ''' Returns the number of affected rows, or 0 on error. The connection is closed unless a
    ''' transaction is active.
    ''' </summary>
    Friend Function Update_Data(ByVal sSQL As String) As Integer
        Dim iRet As Integer = 0
        Try

            If ((Not oConn Is Nothing) AndAlso (Not oCmd Is Nothing) AndAlso (Not oCmd.Connection Is Nothing)) Then
                oCmd.CommandText = sSQL
                If oConn.State = ConnectionState.Closed Then
                    oConn.Open()
                End If
                iRet = oCmd.ExecuteNonQuery()

                If Begin_Transaction = False Then
                    closeConnection()
                End If
            End If
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.Update_Data() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
        Return iRet
    End Function


    ''' <summary>
    ''' Stores the naming inputs, decides the kind of database, builds the connection and closes it,
    ''' so that later queries open it on demand.
    ''' </summary>
    Friend Sub New(ByVal sDatabase As String, Optional ByVal sDatenPoolKuerzel As String = "", Optional ByVal bAdrrelMDB As Boolean = False, Optional ByVal bAdressenSQL As Boolean = False, Optional bUseCurrentPoolKuerzelIsEmpty As Boolean = True)
        Try
            Logger.Clear()
            useCurrentPoolIfKuerzelParamIsEmpty = bUseCurrentPoolKuerzelIsEmpty
            _PoolKuerzel = sDatenPoolKuerzel
            ' Set before the kind is chosen, because the Access path builds its file name from it.
            ' Both SQL kinds replace it with a fixed catalog name.
            DatabaseName = sDatabase

            'SQL Server

            If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.LädtCspoolLex) And bAdrrelMDB = False Or bAdressenSQL Then
                m_eKindofDB = eKindofDB.eAkteSQL
                DatabaseName = "SELVOLIO"
            ElseIf galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.TblSQLAdressen) And bAdrrelMDB = False Then
                m_eKindofDB = eKindofDB.eSQL
                DatabaseName = "RAAdrRel"
            Else
                m_eKindofDB = eKindofDB.eAccess
            End If


            Create_DBconnection(m_eKindofDB)
            ' If setup failed and left oConn unset, this line throws, and the exception is logged
            ' below.
            oConn.Close()

        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.New() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        End Try
    End Sub
    Friend Enum eKindofDB
        eAccess = 1
        eSQL = 2
        eAkteSQL = 3
    End Enum

#Region "IDisposable Member"
    ''' <summary>
    ''' Set in the Finally block, so later Dispose calls skip the cleanup.
    ''' </summary>
    Dim _disposed As Boolean = False

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Connection resources are released only on explicit disposal. A call from the finalizer only
    ''' marks the object as disposed.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not _disposed Then
                If disposing Then
                    Call closeConnection()
                    oConn = Nothing
                    oCmd = Nothing
                End If
            End If
        Catch ex As Exception
            modMain_akten.LogDatei("AdrrelDS.Dispose() ex: " & ex.ToString, LogDateien.Stammdaten, AktionLog.Kopieren, StatusLog.Fehler)
        Finally
            _disposed = True
        End Try
    End Sub

    Protected Overrides Sub Finalize()
        MyBase.Finalize()
        Dispose(False)
    End Sub
#End Region

    ''' <summary>
    ''' When the catalog is missing, this creates it, runs the Adressen\RAAdrRel.SQL script on it,
    ''' and creates logins. It returns False when login creation fails.
    ''' </summary>
    Private Function AnlegenSQLAdrrel(ByVal sDBName As String) As Boolean
        Dim mssql As New galvolin.common.database.MSSQLFunktionen
        If mssql.DatabaseExists(sDBName) = False Then
            mssql.CreateDatabase(sDBName)
            Dim fileStream As StreamReader = New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\Adressen\RAAdrRel.SQL", System.Text.Encoding.Default)
            Dim sbSQLScript As New System.Text.StringBuilder()
            sbSQLScript.Append(fileStream.ReadToEnd())
            fileStream.Close()

            Dim arrSplit As String() = System.Text.RegularExpressions.Regex.Split(sbSQLScript.ToString(), "^[ ,\t]{0,}GO", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)
            mssql.ExecuteScript(sDBName, sbSQLScript.ToString)

            'Anlegen eines Nutzers und Rechte, basierend auf der Anwendungsoption
            If Not mssql.CreateDatabaseLogins(sDBName) Then
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates a new .mdb file with an Adrrel table and an Akte table. It adds the columns and
    ''' indexes of each table only if that table was created, and returns True whatever the
    ''' individual steps report.
    ''' </summary>
    Private Function AnlegenDBAdrrel(ByVal sziel As String) As Boolean
        Dim mdb As New clsFunktionenMDB
        If mdb.NeueDatenbank(sziel, "") Then
            If mdb.TabelleErstellen("Adrrel") Then
                mdb.FieldErstellen("Adrrel", "ID", clsFunktionenMDB.eDatentypen.adID, 0, False)
                mdb.FieldErstellen("Adrrel", "Adrnr", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.IndexErstellen("Adrrel", "ID", True, True)
                mdb.IndexErstellen("Adrrel", "Adrnr", False, False)
            End If
            If mdb.TabelleErstellen("Akte") Then
                mdb.FieldErstellen("Akte", "AdrRelID", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "AktenNr", clsFunktionenMDB.eDatentypen.adText, 255, False)
                mdb.FieldErstellen("Akte", "AktenKurz", clsFunktionenMDB.eDatentypen.adText, 255, False)
                mdb.FieldErstellen("Akte", "AktenLang", clsFunktionenMDB.eDatentypen.adText, 255, False)
                mdb.FieldErstellen("Akte", "KennZeichen", clsFunktionenMDB.eDatentypen.adText, 255, False)
                mdb.FieldErstellen("Akte", "Sachbearbeiter", clsFunktionenMDB.eDatentypen.adText, 255, False)
                mdb.FieldErstellen("Akte", "Referat", clsFunktionenMDB.eDatentypen.adText, 255, False)
                ' The brackets are part of the name passed to FieldErstellen, so the identifier is
                ' quoted in the generated statement.
                mdb.FieldErstellen("Akte", "[Position]", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "[Art]", clsFunktionenMDB.eDatentypen.adBoolean, 0, False)
                mdb.FieldErstellen("Akte", "NotarAkte", clsFunktionenMDB.eDatentypen.adBoolean, 0, False)
                mdb.FieldErstellen("Akte", "Kürzel", clsFunktionenMDB.eDatentypen.adText, 255, False)
                mdb.FieldErstellen("Akte", "BeteiligtenArt", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "dtAnlageDatum", clsFunktionenMDB.eDatentypen.adDate, 0, False)
                mdb.FieldErstellen("Akte", "lAktenTyp", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "sBemerkung", clsFunktionenMDB.eDatentypen.adText, 255, False)
                mdb.FieldErstellen("Akte", "lAktenJahr", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "lAktenNummer", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "lUnterakte", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "lAnsprechpartner", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.FieldErstellen("Akte", "lParentIDUB", clsFunktionenMDB.eDatentypen.adInt, 0, False)
                mdb.IndexErstellen("Akte", "AdrRelID", False, False)
                mdb.IndexErstellen("Akte", "AktenNr", False, False)
            End If
        End If
        mdb = Nothing
        Return True
    End Function


End Class
