' Sets up and maintains SQL Server databases for the application. It creates databases, server
' logins, per-database users, roles and grants, runs scripts split at GO lines, and keeps a
' VERSION table whose two procedures record applied scripts and module conversion levels. The
' constructor seeds the server, authentication mode and account from the runtime's workstation
' settings, and the properties can override them before a call. Each call builds a fresh
' connection string from these fields, so changes only affect later calls. Commands that change
' data go through ExecuteNonQueryCommand, which runs them asynchronously, raises Progress while
' polling and then raises ExecuteNonQuery. CreateVersionsVerwaltung must have run on a database
' before VersionIsInstalled, SpeicherVersion or the conversion-level methods can call its
' procedures there.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports galvolin.common.contracts
Imports galvolin.common.contracts.Exceptions

Public Class MSSQLFunktionen
    ''' <summary>
    ''' Every catch block sends the method name and its arguments to this trace channel before
    ''' rethrowing or returning False.
    ''' </summary>
    Private trace As xptrace.XPTrace = New xptrace.XPTrace(NameOf(MSSQLFunktionen), XPtraceAssemblyDebug.DEBUG_DATABASELAYER)

    'It is possible to create 250 DB Users ('db_owner') and Login Users on the sql server.
    'In order to fix these values here, we have to enhance this code.
    Private Const MaxUser = 250

    'Variablen zum Ansprechen unter SQL
    Private mNTAuthentifizierung As Boolean
    ''' <summary>
    ''' The account name and password are used only when mNTAuthentifizierung is False; with
    ''' integrated security only the server name goes into the connection string.
    ''' </summary>
    Private msSAUser As String
    Private msSAPasswort As String
    Private msSQLServer As String

    ''' <summary>
    ''' Defaults to SQL Server authentication with the account read from the runtime settings.
    ''' </summary>
    Public Sub New()
        Me.New(False)
    End Sub

    ''' <summary>
    ''' NT = True switches connections to integrated Windows security. Server, user and password are
    ''' still copied from the runtime's workstation settings, so flipping NTAuthentifizierung later
    ''' needs no other setup.
    ''' </summary>
    Public Sub New(ByVal NT As Boolean)
        mNTAuthentifizierung = NT

        ' The runtime singleton is read once here. Later changes to its settings do not reach this
        ' instance unless the properties are set again.
        Dim rt As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance

        msSAUser = rt.RAPlatz.sSQL_sa_Name
        msSAPasswort = rt.RAPlatz.sSQL_sa_PWD
        msSQLServer = rt.RAPlatz.sSQLServerName

    End Sub

#Region "Properties"
    ''' <summary>
    ''' ConnectionString reads the backing field on every call, so setting this takes effect on the
    ''' next connection opened.
    ''' </summary>
    Public Property SQLServer() As String
        Get
            Return msSQLServer
        End Get
        Set(ByVal Value As String)
            msSQLServer = Value
        End Set
    End Property

    Public Property SAUser() As String
        Get
            Return msSAUser
        End Get
        Set(ByVal Value As String)
            msSAUser = Value
        End Set
    End Property

    Public Property SAPasswort() As String
        Get
            Return msSAPasswort
        End Get
        Set(ByVal Value As String)
            msSAPasswort = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects between the SSPI and the user/password branches in ConnectionString for all later
    ''' calls.
    ''' </summary>
    Public Property NTAuthentifizierung() As Boolean
        Get
            Return mNTAuthentifizierung
        End Get
        Set(ByVal Value As Boolean)
            mNTAuthentifizierung = value
        End Set
    End Property
#End Region

#Region "Functions"

    ''' <summary>
    ''' Builds the connection string for one catalog. For example, with SQL authentication, server
    ''' "SRV" and Datenbank "Master", the result has the form "integrated security=False;...;User
    ''' ID=&lt;user&gt;;Password=&lt;pwd&gt;;Initial Catalog=Master;Data Source=SRV; Asynchronous
    ''' Processing=true;".
    ''' </summary>
    Private Function ConnectionString(ByVal Datenbank As String) As String
        Dim strConnect As String

        If Not mNTAuthentifizierung Then
            strConnect = "integrated security=False;Persist Security Info=False;" & _
                            "User ID=" & msSAUser & ";" & "Password=" & msSAPasswort & _
                            ";Initial Catalog=" & Datenbank & ";" & _
                            "Data Source=" & msSQLServer
        Else
            strConnect = "integrated security=SSPI;persist security info=False;" & _
                            "initial catalog=" & Datenbank & ";" & _
                            "data source=" & msSQLServer
        End If

        ' ExecuteNonQueryCommand uses BeginExecuteNonQuery, and System.Data.SqlClient on .NET
        ' Framework requires this keyword for that asynchronous call to be allowed on the
        ' connection.
        strConnect = strConnect & "; Asynchronous Processing=true;"

        Return strConnect


    End Function

    ''' <summary>
    ''' Connects to master and creates the database only if sysdatabases has no entry of that name.
    ''' It therefore returns True both when the database was created and when it already existed.
    ''' Any failure is traced and rethrown as RADatabaseException, so False is never actually
    ''' returned. A Nothing name is treated as an empty string.
    ''' </summary>
    Public Function CreateDatabase(ByVal Datenbank As String) As Boolean
        Dim retVal As Boolean = False
        Dim cmd As SqlCommand
        Dim script As String = ""

        Using conn As SqlConnection = New SqlConnection
            conn.ConnectionString = ConnectionString("Master")
            Try
                conn.Open()
                script = "IF EXISTS (SELECT name FROM sysdatabases WHERE name = @Datenbank)"
                script = script + "    RETURN"
                script = script + " ELSE"
                script = script + "  BEGIN"
                ' CREATE DATABASE cannot take a parameter for the name, so the name is
                ' bracket-quoted with "]" doubled. For example, a]b becomes [a]]b]. The existence
                ' check uses the real parameter @Datenbank instead.
                script = script + "    CREATE DATABASE [" + If(Datenbank, "").Replace("]", "]]") + "]"
                script = script + "  END"

                cmd = New SqlCommand(script, conn)
                cmd.Parameters.AddWithValue("@Datenbank", If(Datenbank, ""))
                ExecuteNonQueryCommand(cmd)
                retVal = True
            Catch ex As SqlException
                trace.Monitor(NameOf(CreateDatabase), Datenbank)
                Throw New RADatabaseException("The database '" + Datenbank + "' was not created.", ex)
            Catch ex As InvalidOperationException
                trace.Monitor(NameOf(CreateDatabase), Datenbank)
                Throw New RADatabaseException("The database '" + Datenbank + "' was not created.", ex)
            Catch ex As Exception
                trace.Monitor(NameOf(CreateDatabase), Datenbank)
                Throw New RADatabaseException("The database '" + Datenbank + "' was not created.", ex)
            End Try
        End Using

        Return retVal
    End Function

    ''' <summary>
    ''' Counts matching rows in master's sysdatabases and returns True for any count above zero.
    ''' Only SqlException is wrapped in RADatabaseException; other exceptions, such as those from
    ''' Open, propagate unchanged.
    ''' </summary>
    Public Function DatabaseExists(ByVal Datenbank As String) As Boolean
        Dim bReturn As Boolean
        Dim iVorhanden As Integer = 0

        Using conn As SqlConnection = New SqlConnection
            Try
                conn.ConnectionString = ConnectionString("Master")
                conn.Open()
                Dim cmd As New SqlCommand("SELECT count(name) FROM sysdatabases WHERE (name = @Datenbank)", conn)
                cmd.Parameters.AddWithValue("@Datenbank", If(Datenbank, ""))
                iVorhanden = CInt(cmd.ExecuteScalar())
            Catch ex As SqlException
                trace.Monitor(NameOf(DatabaseExists), Datenbank)
                Throw New RADatabaseException("Error in executing the method DatabaseExists for the database '" + Datenbank + "'.", ex)
            End Try
        End Using

        bReturn = (iVorhanden > 0)

        Return bReturn

    End Function

    ''' <summary>
    ''' Returns False without error when the file does not exist. Otherwise it reads the whole file
    ''' with Encoding.Default and returns whatever ExecuteScript returns.
    ''' </summary>
    Public Function RunScript(ByVal Datenbank As String, ByVal ScriptFile As String) As Boolean
        Dim retVal As Boolean
        If System.IO.File.Exists(ScriptFile) Then
            Dim sr As New System.IO.StreamReader(ScriptFile, System.Text.Encoding.Default)
            Dim sb As New System.Text.StringBuilder(sr.ReadToEnd)
            sr.Close()
            retVal = ExecuteScript(Datenbank, sb.ToString)
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Splits the script into batches at lines that start with optional spaces, tabs or commas
    ''' followed by the word GO, ignoring case. For example, "CREATE TABLE t(a int)" + newline +
    ''' "go" + newline + "SELECT 1" yields two batches. "GOTO" does not split because \b needs a
    ''' non-word character after GO. Batches run one after another on one connection without a
    ''' transaction, so batches before a failing one stay applied. SqlException is rethrown wrapped;
    ''' any other exception is traced and returns False.
    ''' </summary>
    Public Function ExecuteScript(ByVal Datenbank As String, ByVal Script As String) As Boolean
        Dim aScripts() As String = Regex.Split(Script, "^[ ,\t]{0,}GO\b", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
        Dim i As Integer
        Dim retVal As Boolean = True

        Using conn As SqlConnection = New SqlConnection
            Try
                conn.ConnectionString = ConnectionString(Datenbank)
                conn.Open()

                ' One command object is reused; only its CommandText changes per batch.
                Dim cmd As SqlCommand = New SqlCommand("", conn)

                For i = 0 To aScripts.Length - 1
                    aScripts(i) = aScripts(i).Trim
                    ' Trimming turns the text between consecutive GO lines, or after a trailing
                    ' GO, into empty strings, and these are skipped.
                    If aScripts(i).Length > 0 Then
                        cmd.CommandText = aScripts(i)
                        ExecuteNonQueryCommand(cmd)
                    End If
                Next
            Catch ex As SqlException
                retVal = False
                trace.Monitor(NameOf(ExecuteScript), Datenbank, Script)
                Throw New RADatabaseException("Error in executing the method ExecuteScript for the database '" + Datenbank + "', Script '" + Script + "'.", ex)
            Catch
                retVal = False
                trace.Monitor(NameOf(ExecuteScript), Datenbank, Script)
            End Try
        End Using

        Return retVal
    End Function

    ''' <summary>
    ''' Raises ExecuteNonQuery; it is called only from ExecuteNonQueryCommand after the command has
    ''' finished.
    ''' </summary>
    Private Sub FireExecuteNonQueryEvent(ByVal args As ExecuteNonQueryEventArgs)
        RaiseEvent ExecuteNonQuery(Me, args)
    End Sub

    'Setzt die Parameter User und Passwort für RA - User zusammen
    Private Sub MakeUserAndPWD(ByVal iUser As Integer, ByRef sUser As String, ByRef sPWD As String)
        Dim rt As galvolin.common.ramain.RARuntime = galvolin.common.ramain.RARuntime.Instance
        ' Numbers are zero-padded to three digits, so 7 gives the user "RA007". The password is
        ' built from the same three digits. A fixed suffix is appended when UseStrongPassword in
        ' section Global of benutzer\sql.ini under the data path is non-zero; it defaults to 0
        ' when missing.
        sUser = "RA" + iUser.ToString("000")
        sPWD = iUser.ToString("000") + "RA"
        If rt.RAGetProfileInteger("Global", "UseStrongPassword", 0, rt.RAAddBackSlash(rt.RAPlatz.sDatPath) & "benutzer\sql.ini") <> 0 Then
            sPWD = sPWD + "R1@."
        End If

    End Sub

    ''' <summary>
    ''' Builds one large batch that drops each login from 1 to MaxUser if present and then adds it
    ''' again with a freshly derived password. The batch is sent to master in a single command.
    ''' SqlException is rethrown wrapped; any other exception is traced and returns False.
    ''' </summary>
    Public Function CreateServerLogins() As Boolean
        Dim retVal As Boolean
        Dim sUser As String = ""
        Dim sPWD As String = ""
        Dim cmd As SqlCommand

        Dim script As New System.Text.StringBuilder
        ' The login defaults are master and the language Deutsch. Each generated block falls back
        ' to master if the database is missing, and to the session's @@language if Deutsch is not
        ' installed and is not us_english.
        script.Append("declare @logindb nvarchar(132), @loginlang nvarchar(132) select @logindb = N'master', @loginlang = N'Deutsch' " & vbCrLf)

        ' The progress raised here tracks script building, not execution. CInt(100 * i / MaxUser)
        ' gives 0 for i = 1 (0.4 rounds to 0), 50 for i = 125 and 100 for i = 250. The execution
        ' progress then follows from ExecuteNonQueryCommand.
        For i As Integer = 1 To MaxUser
            RaiseEvent Progress(CInt(100 * i / MaxUser))
            MakeUserAndPWD(i, sUser, sPWD)

            ' drop user, if exists
            script.Append("if exists (select * from master..syslogins where name = N'" + sUser + "') " & vbCrLf & _
                            "BEGIN " & vbCrLf & _
                                "    exec sp_droplogin N'" + sUser + "'" & vbCrLf & _
                            "END" & vbCrLf)

            ' Add user
            script.Append("if not exists (select * from master..syslogins where name = N'" + sUser + "') " & vbCrLf & _
                            "BEGIN " & vbCrLf & _
                                "if @logindb is null or not exists (select * from master..sysdatabases where name = @logindb) " & vbCrLf & _
                                "        select @logindb = N'master' " & vbCrLf & _
                                "    if @loginlang is null or (not exists (select * from master..syslanguages where name = @loginlang) " & _
                                "and @loginlang <> N'us_english') " & vbCrLf & _
                                "        select @loginlang = @@language " & vbCrLf & _
                                "    exec sp_addlogin N'" + sUser + "', '" + sPWD + "', @logindb, @loginlang " & vbCrLf & _
                            "End" & vbCrLf)

        Next i

        Using conn As SqlConnection = New SqlConnection
            Try
                conn.ConnectionString = ConnectionString("Master")
                conn.Open()
                cmd = New SqlCommand(script.ToString, conn)
                ExecuteNonQueryCommand(cmd)
                retVal = True
            Catch ex As SqlException
                retVal = False
                trace.Monitor(NameOf(CreateServerLogins))
                Throw New RADatabaseException("Error in executing the method CreateServerLogins.", ex)
            Catch
                retVal = False
                trace.Monitor(NameOf(CreateServerLogins))
            End Try
        End Using

        Return retVal
    End Function

    ''' <summary>
    ''' Adds only the logins that do not yet exist, so existing logins keep their current passwords.
    ''' There is no catch here, so connection and SQL errors reach the caller unwrapped.
    ''' </summary>
    Public Sub CreateServerLoginsIfNotExists()
        Dim sUser As String = ""
        Dim sPWD As String = ""
        Dim cmd As SqlCommand
        Dim strSript As New System.Text.StringBuilder

        strSript.Append("declare @logindb nvarchar(132), @loginlang nvarchar(132) select @logindb = N'master', @loginlang = N'Deutsch' " + vbCrLf)

        For i As Integer = 1 To MaxUser
            RaiseEvent Progress(CInt(100 * i / MaxUser))
            MakeUserAndPWD(i, sUser, sPWD)
            strSript.Append("if not exists (select * from master..syslogins where name = N'" + sUser + "') " & vbCrLf & _
                                     "BEGIN " & vbCrLf & _
                                         "if @logindb is null or not exists (select * from master..sysdatabases where name = @logindb) " & vbCrLf & _
                                         "        select @logindb = N'master' " & vbCrLf & _
                                         "    if @loginlang is null or (not exists (select * from master..syslanguages where name = @loginlang) " & _
                                         "and @loginlang <> N'us_english') " & vbCrLf & _
                                         "        select @loginlang = @@language " & vbCrLf & _
                                         "    exec sp_addlogin N'" + sUser + "', '" + sPWD + "', @logindb, @loginlang " & vbCrLf & _
                                     "End" & vbCrLf)
        Next i

        Using conn As SqlConnection = New SqlConnection()
            conn.ConnectionString = ConnectionString("Master")
            conn.Open()
            cmd = New SqlCommand(strSript.ToString, conn)
            ExecuteNonQueryCommand(cmd)
        End Using

    End Sub

    ''' <summary>
    ''' Builds one batch for the target database. It creates the application role appSELVOLIO with a
    ''' fixed password literal and the role SELVOLIO if they are absent. Then, for each user number,
    ''' it either grants database access or re-links an existing user to its login through
    ''' sp_change_users_login 'update_one', and adds the user to SELVOLIO. Progress runs 0 to 90
    ''' while the script is built, then reports 92, 94 and 98, and 100 at the end.
    ''' </summary>
    Public Function CreateDatabaseLogins(ByVal Datenbank As String) As Boolean
        'Hinweis: 0x20 entspricht 32, Database roles

        Dim retVal As Boolean = True
        Dim cmd As SqlCommand
        Dim script As New System.Text.StringBuilder
        Dim sUser As String = "", sPWD As String = ""

        script.Append("if not exists (select * from sysusers where name = N'appSELVOLIO' and status = 32) " & _
                      "EXEC sp_addapprole N'appSELVOLIO', 'APP_ROLE_PASSWORD'" + vbCrLf)
        'App Role Name			App Role Password
        script.Append("if not exists (select * from sysusers where name = N'SELVOLIO' ) " & _
                      "EXEC sp_addrole N'SELVOLIO'" + vbCrLf)

        For i As Integer = 1 To MaxUser
            RaiseEvent Progress(CInt(i * 90 / MaxUser))
            MakeUserAndPWD(i, sUser, sPWD)

            ' If the login does not exist on the server, the sp_grantdbaccess or
            ' sp_change_users_login call fails. That makes the whole batch fail, so
            ' CreateServerLogins or CreateServerLoginsIfNotExists has to run first.
            script.Append("if not exists (select * from sysusers where name = N'" + sUser + "' and uid < 16382) " & vbCrLf & _
                          "EXEC sp_grantdbaccess N'" + sUser + "', N'" + sUser + "'" + vbCrLf + _
                          "ELSE EXEC sp_change_users_login 'update_one', '" + sUser + "', '" + sUser + "'" + vbCrLf)
            script.Append("exec sp_addrolemember N'SELVOLIO', N'" + sUser + "'" + vbCrLf)

        Next i


        Using conn As SqlConnection = New SqlConnection
            Try
                conn.ConnectionString = ConnectionString(Datenbank)
                conn.Open()
                ' The GRANT statements need the object names of this database, so they are read
                ' over the already opened connection before the batch runs.
                RaiseEvent Progress(92)

                'Jetzt das Rechte String aufbauen und reinhängen
                script.Append(CreateRechteString(conn))
                RaiseEvent Progress(94)

                ' The whole script runs as one command. Because the roles are created at its
                ' start, the GRANT statements appended by CreateRechteString can refer to them
                ' later in the same batch.
                cmd = New SqlCommand(script.ToString, conn)
                ExecuteNonQueryCommand(cmd)
                RaiseEvent Progress(98)
            Catch ex As SqlException
                retVal = False
                trace.Monitor(NameOf(CreateDatabaseLogins), Datenbank)
                Throw New RADatabaseException("Error in executing the method CreateDatabaseLogins for the database '" + Datenbank + "'.", ex)
            Catch
                retVal = False
                trace.Monitor(NameOf(CreateDatabaseLogins), Datenbank)
            End Try
        End Using
        ' Raised on success and also after the swallowed non-Sql failure path, so listeners always
        ' see a final 100.
        RaiseEvent Progress(100)
        Return retVal
    End Function

    'Die Rechte müssen der Datenbank Rolle appSELVOLIO zugewiesen werden
    Private Function CreateRechteString(ByVal Conn As SqlConnection) As String
        ' Produces GRANT lines for every base table, every view outside INFORMATION_SCHEMA and
        ' every dbo stored procedure, each granted to both SELVOLIO and appSELVOLIO. Column 2 of
        ' INFORMATION_SCHEMA.TABLES is TABLE_NAME. Only the bare name is bracket-quoted, so the
        ' schema is not part of the statement. The command is not in a transaction and reads over
        ' the caller's open connection.
        Dim cmd As SqlCommand = New SqlCommand("", Conn)
        Dim strTables As New System.Text.StringBuilder("")
        Dim rdr As SqlDataReader
        Dim strObjName As String

        cmd.CommandText = "SELECT * From INFORMATION_SCHEMA.Tables where TABLE_TYPE = 'BASE TABLE'"
        ' Each reader is closed before the next ExecuteReader because a connection without
        ' multiple active result sets allows only one open reader.
        rdr = cmd.ExecuteReader

        While rdr.Read
            strObjName = rdr.GetString(2).Replace("]", "]]")
            strTables.Append("GRANT  REFERENCES ,  SELECT ,  INSERT ,  DELETE ,  UPDATE  ON [" + strObjName + _
                        "]  TO [SELVOLIO]" + vbCrLf)
            strTables.Append("GRANT  REFERENCES ,  SELECT ,  INSERT ,  DELETE ,  UPDATE  ON [" + strObjName + _
              "]  TO [appSELVOLIO]" + vbCrLf)
        End While
        rdr.Close()

        'Die Berechtigungen für die Views
        cmd.CommandText = "SELECT * From INFORMATION_SCHEMA.Tables where TABLE_TYPE = 'VIEW' and TABLE_SCHEMA <> 'INFORMATION_SCHEMA'"

        rdr = cmd.ExecuteReader
        While rdr.Read
            strObjName = rdr.GetString(2).Replace("]", "]]")
            strTables.Append("GRANT  REFERENCES ,  SELECT ,  INSERT ,  DELETE ,  UPDATE  ON [" + strObjName + _
                        "]  TO [SELVOLIO]" + vbCrLf)
            strTables.Append("GRANT  REFERENCES ,  SELECT ,  INSERT ,  DELETE ,  UPDATE  ON [" + strObjName + _
                    "]  TO [appSELVOLIO]" + vbCrLf)

        End While
        rdr.Close()

        'Die Berechtigungen für die Procedures
        cmd.CommandText = "sp_stored_procedures"
        rdr = cmd.ExecuteReader
        While rdr.Read
            ' In sp_stored_procedures output, column 1 is the owner and column 2 the name. The
            ' owner is compared case-insensitively with "dbo".
            If rdr.GetString(1).ToLower = "dbo" Then '1 entspricht procedure_owner

                'Es darf kein Strichpunkt im Procedure Text vorhanden sein, sqlserver wirft ihn in apps
                'raus, die noch ;1 enthalten, dumm oder Fehler?

                strObjName = rdr.GetString(2)
                ' Procedure names come back with a group number, for example "sp_VersionsCheck;1".
                ' Cutting at the first ";" leaves "sp_VersionsCheck", which GRANT EXECUTE accepts.
                If strObjName.IndexOf(";") > -1 Then
                    strObjName = strObjName.Substring(0, strObjName.IndexOf(";"))
                End If
                strObjName = strObjName.Replace("]", "]]")
                strTables.Append("GRANT EXECUTE ON [" + strObjName + "] TO [SELVOLIO]" + vbCrLf)
                strTables.Append("GRANT EXECUTE ON [" + strObjName + "] TO [appSELVOLIO]" + vbCrLf)
            End If
        End While
        rdr.Close()

        Return strTables.ToString
    End Function

    ''' <summary>
    ''' Creates the VERSION table and the procedures sp_VersionsCheck and sp_SpeicherVersion in one
    ''' transaction. Each step is guarded by an existence check, so running this again on a prepared
    ''' database changes nothing. On failure the transaction is rolled back and the exception
    ''' rethrown. The outer handler then traces it and wraps it in RADatabaseException, so the
    ''' method only ever returns True.
    ''' </summary>
    Public Function CreateVersionsVerwaltung(ByVal Datenbank As String) As Boolean
        Dim retVal As Boolean = True

        Try
            Dim strScript As String
            Using Conn As SqlConnection = New SqlConnection
                Conn.ConnectionString = ConnectionString(Datenbank)
                Conn.Open()

                Using tran As SqlTransaction = Conn.BeginTransaction
                    Using cmd As SqlCommand = New SqlCommand("", Conn, tran)
                        Try
                            'Tabelle VERSION anlegen:

                            strScript = "if not exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[VERSION]') and OBJECTPROPERTY(id, N'IsUserTable') = 1)" & vbCrLf
                            ' sVersionsNr is char(10) and sScriptName char(20), so stored values
                            ' are padded with spaces. SQL Server ignores trailing spaces in the
                            ' equality checks that sp_VersionsCheck makes.
                            strScript = strScript & "CREATE TABLE [dbo].[VERSION] ([liD] [int] IDENTITY (1, 1) NOT NULL ,	[sVersionsNr] [char] (10) NOT NULL , "
                            strScript = strScript & "[sScriptName] [char] (20) NOT NULL ,	[dtDatum] [datetime] NOT NULL ) ON [PRIMARY]"
                            cmd.CommandText = strScript
                            ExecuteNonQueryCommand(cmd)

                            'Prozedur sp_VersionsCheck erstellen
                            strScript = "CREATE Procedure sp_VersionsCheck" & vbCrLf
                            strScript = strScript & "	(" & vbCrLf
                            strScript = strScript & "		@sVersionsNr [char](10)," & vbCrLf
                            strScript = strScript & "		@sScriptName [char](20)," & vbCrLf
                            strScript = strScript & "		@lID [int] OUTPUT" & vbCrLf
                            strScript = strScript & "	)" & vbCrLf
                            strScript = strScript & "AS" & vbCrLf
                            strScript = strScript & "	/* set nocount on */" & vbCrLf
                            strScript = strScript & "	SELECT sVersionsNr, sScriptName, lID" & vbCrLf
                            strScript = strScript & "	FROM VERSION" & vbCrLf
                            strScript = strScript & "	WHERE (sVersionsNr = @sVersionsNr) AND (sScriptName = @sScriptName)" & vbCrLf
                            strScript = strScript & "	return @@ERROR" & vbCrLf
                            ' CREATE PROCEDURE must be the only statement in its batch, so it
                            ' cannot sit inside IF directly. Wrapping it in sp_executesql makes
                            ' the creation conditional while keeping it in this transaction.
                            strScript = BuildCreateProcedureIfNotExistsSQLString("[dbo].[sp_VersionsCheck]", strScript)
                            cmd.CommandText = strScript
                            ExecuteNonQueryCommand(cmd)

                            'Prozedur sp_SpeicherVersion erstellen
                            strScript = "CREATE Procedure sp_SpeicherVersion" & vbCrLf
                            strScript = strScript & "	(" & vbCrLf
                            strScript = strScript & "		@sVersionsNr [char](10)," & vbCrLf
                            strScript = strScript & "		@sScriptName [char](20)," & vbCrLf
                            strScript = strScript & "		@dtDatum [datetime]," & vbCrLf
                            strScript = strScript & "		@lID [int] OUTPUT" & vbCrLf
                            strScript = strScript & "	)" & vbCrLf
                            strScript = strScript & "As" & vbCrLf
                            strScript = strScript & "	/* set nocount on */" & vbCrLf
                            strScript = strScript & "	INSERT INTO VERSION ( sVersionsNr, sScriptName, dtDatum)" & vbCrLf
                            strScript = strScript & "	VALUES  (@sVersionsNr, @sScriptName, @dtDatum)" & vbCrLf
                            ' @@IDENTITY hands the new liD back through the OUTPUT parameter; the
                            ' callers in this class pass a constant there and do not read it.
                            strScript = strScript & "	SELECT @lID = @@IDENTITY" & vbCrLf
                            strScript = strScript & "	return @@ERROR"

                            ' create sp_SpeicherVersion
                            strScript = BuildCreateProcedureIfNotExistsSQLString("[dbo].[sp_SpeicherVersion]", strScript)
                            cmd.CommandText = strScript
                            ExecuteNonQueryCommand(cmd)

                            ' commit transaction
                            tran.Commit()

                        Catch SQLexp As SqlException
                            ' fires on most connection problems
                            tran.Rollback()
                            Throw SQLexp
                        Catch IOexp As InvalidOperationException
                            ' fires if connection not closed
                            tran.Rollback()
                            Throw IOexp
                        Catch LastExp As Exception
                            ' fires if another exception occurs
                            ' not related to the SQL connection
                            tran.Rollback()
                            Throw LastExp
                        End Try
                    End Using
                End Using
            End Using
        Catch SQLexp As SqlException
            trace.Monitor(NameOf(CreateVersionsVerwaltung), Datenbank)
            Throw New RADatabaseException("Error in executing the method CreateVersionsVerwaltung for the database '" + Datenbank + "'.", SQLexp)
        Catch IOexp As InvalidOperationException
            trace.Monitor(NameOf(CreateVersionsVerwaltung), Datenbank)
            Throw New RADatabaseException("Error in executing the method CreateVersionsVerwaltung for the database '" + Datenbank + "'.", IOexp)
        Catch Exp As Exception
            trace.Monitor(NameOf(CreateVersionsVerwaltung), Datenbank)
            Throw New RADatabaseException("Error in executing the method CreateVersionsVerwaltung for the database '" + Datenbank + "'.", Exp)
        End Try

        Return retVal
    End Function

    Private Function BuildCreateProcedureIfNotExistsSQLString(ByVal procedureName As String, ByVal procedureBody As String) As String
        Dim returnValue As String

        returnValue = "IF NOT EXISTS (select * from dbo.sysobjects where id = object_id(N'" + procedureName + "') and OBJECTPROPERTY(id, N'IsProcedure') = 1)" + vbCrLf + _
                        "BEGIN" + vbCrLf + _
                        "EXEC dbo.sp_executesql @statement = N'" + vbCrLf + _
                            procedureBody + "'" + vbCrLf + _
                        "END"

        Return returnValue
    End Function

    ''' <summary>
    ''' Asks sp_VersionsCheck for rows that match both version and script name. ExecuteScalar
    ''' returns the first column of the first row, which is sVersionsNr as a string, or Nothing when
    ''' no row matches. Only a match gives True. Nothing for version or script is sent as an empty
    ''' string.
    ''' </summary>
    Public Function VersionIsInstalled(ByVal Database As String, ByVal Version As String, ByVal Script As String) As Boolean
        Dim retVal As Boolean = False

        Using conn As SqlConnection = New SqlConnection()
            Try
                conn.ConnectionString = ConnectionString(Database)
                Dim comm As SqlCommand = New SqlCommand("", conn)
                Dim commText As String = "exec sp_VersionsCheck @sVersionsNr, @sScriptName, 0"
                comm.CommandText = commText
                comm.Parameters.AddWithValue("@sVersionsNr", If(Version, ""))
                comm.Parameters.AddWithValue("@sScriptName", If(Script, ""))

                conn.Open()
                If Not IsNothing(DirectCast(comm.ExecuteScalar(), String)) Then
                    retVal = True
                End If
            Catch ex As SqlException
                trace.Monitor(NameOf(VersionIsInstalled), Database, Version, Script)
                Throw New RADatabaseException("Error in executing the method VersionIsInstalled for the database '" + Database + "', Version '" + Version + "', Script '" + Script + "'.", ex)
            End Try
        End Using

        Return retVal
    End Function

    ''' <summary>
    ''' Inserts one VERSION row through sp_SpeicherVersion on every call, without checking for an
    ''' existing entry, so repeated calls add duplicate rows. SqlException is rethrown wrapped; any
    ''' other exception is traced and returns False.
    ''' </summary>
    Public Function SpeicherVersion(ByVal Database As String, ByVal Version As String, ByVal Script As String) As Boolean
        trace.Monitor(System.Reflection.MethodBase.GetCurrentMethod.Name, Database, Version, Script)
        Dim retVal As Boolean = True

        Using conn As SqlConnection = New SqlConnection()
            conn.ConnectionString = ConnectionString(Database)
            Dim comm As SqlCommand = New SqlCommand("", conn)
            Dim commText As String = "exec sp_SpeicherVersion @sVersionsNr, @sScriptName, @dtDatum, 0"
            comm.CommandText = commText
            comm.Parameters.AddWithValue("@sVersionsNr", If(Version, ""))
            comm.Parameters.AddWithValue("@sScriptName", If(Script, ""))
            ' The current local time is passed as text in the invariant "s" pattern
            ' yyyy-MM-ddTHH:mm:ss. SQL Server converts that ISO form to datetime the same way
            ' regardless of the session language.
            comm.Parameters.AddWithValue("@dtDatum", Now.ToString("s", System.Globalization.DateTimeFormatInfo.InvariantInfo))
            Try
                conn.Open()
                ExecuteNonQueryCommand(comm)
            Catch ex As SqlException
                retVal = False
                trace.Monitor(NameOf(SpeicherVersion), Database, Version, Script)
                Throw New RADatabaseException("Error occurs in executing sp_SpeicherVersion in the database '" + Database + "' Version '" + Version + "'.", ex)
            Catch
                retVal = False
                trace.Monitor(NameOf(SpeicherVersion), Database, Version, Script)
            End Try
        End Using

        Return retVal
    End Function

    ''' <summary>
    ''' Carries the value returned by EndExecuteNonQuery for each command run through
    ''' ExecuteNonQueryCommand.
    ''' </summary>
    Public Event ExecuteNonQuery As ExecuteNonQueryEventHandler

    ''' <summary>
    ''' Starts the command asynchronously and blocks the calling thread, polling every 100 ms until
    ''' it finishes. It first raises Progress(-1), then 0, 1, 2 and so on per poll, then 101 when
    ''' the command has finished. A command taking about 250 ms therefore produces roughly -1, 0, 1,
    ''' 2, 101.
    ''' </summary>
    Private Sub ExecuteNonQueryCommand(ByVal cmd As SqlCommand)
        Dim l As int32 = 0
        Dim iar As IAsyncResult = cmd.BeginExecuteNonQuery

        Dim iProgress As Int32 = 0 'um auf 100 zu begrenzen
        'weil progress 101 den ProgressBar mit Hilfe von Min=0 Max=100000 zurücksetzt
        RaiseEvent Progress(-1)

        While Not (iar.IsCompleted)
            RaiseEvent Progress(iProgress)
            iProgress = iProgress + 1
            ' Wraps back to 0 after 100 so that polling never emits 101, the value that signals
            ' completion.
            If iProgress > 100 Then
                iProgress = 0
            End If
            System.Threading.Thread.Sleep(100)
        End While

        RaiseEvent Progress(101)
        ' Errors from the SQL command surface here, after Progress(101) has already been raised,
        ' and propagate to the calling method's handlers.
        l = cmd.EndExecuteNonQuery(iar)

        FireExecuteNonQueryEvent(New ExecuteNonQueryEventArgs(l))

    End Sub

    ''' <summary>
    ''' Receives -1 before a command starts, 0 to 100 during work, and 101 once a command has
    ''' finished.
    ''' </summary>
    Public Delegate Sub ProgressEventHandler(ByVal ValuePer100 As Integer)
    Public Event Progress As ProgressEventHandler


    ''' <summary>
    ''' Liest den aktuellen Konvertierungsstand eines Moduls in der angegebenen Datenbank aus 
    ''' </summary>
    ''' <param name="sDatenbankName">Datenbank, die Abgefragt wird</param>
    ''' <param name="sModulID">zu testendes Modul, z. B. "Kreditor" oder "Kosten"</param>
    ''' <returns>Konvertierungsstand des gefragten Moduls oder Null, wenn kein Fehler 
    ''' ausgelöst wurde, aber auch kein Stand eingetragen wurde</returns>
    Public Function GetKonvertierungsstand(ByVal sDatenbankName As String, ByVal sModulID As String) As Integer
        ' Reads MAX(sVersionsNr) from VERSION for the script name "KStand: " plus the trimmed
        ' module ID, the same key that SetKonvertierungsstand writes. The aggregate always returns
        ' one row; when no level is stored its value is NULL and the result stays 0. A padded
        ' value such as "3" followed by spaces passes IsNumeric and converts to 3. A Nothing
        ' sModulID throws on Trim before any database access.
        Dim retValue As Integer = 0
        trace.Monitor(System.Reflection.MethodBase.GetCurrentMethod.Name, sDatenbankName, sModulID)

        Using conn As SqlConnection = New SqlConnection
            Try
                conn.ConnectionString = ConnectionString(sDatenbankName)
                conn.Open()

                Dim dt As DataTable = New DataTable()
                Dim da As SqlDataAdapter = New SqlDataAdapter("SELECT MAX(sVersionsNr) FROM VERSION where sScriptName = @sScriptName", conn)
                da.SelectCommand.Parameters.AddWithValue("@sScriptName", "KStand: " & sModulID.Trim)
                da.Fill(dt)
                If dt.Rows.Count > 0 Then
                    For Each dr As DataRow In dt.Rows
                        If Not dr.HasErrors AndAlso Not dr.IsNull(0) Then
                            Dim sValue = dr.Item(0).ToString()
                            If IsNumeric(sValue) Then
                                retValue = CInt(sValue)
                                If sModulID.ToUpper.Equals("KOSTEN") Then
                                    ' For the module KOSTEN, matched case-insensitively, a stored
                                    ' level of 1 is reported as 0 unless runtime setting 638
                                    ' contains "KKK". Other levels pass through unchanged.
                                    If Not galvolin.common.ramain.RARuntime.Instance.RADat(638).Contains("KKK") AndAlso retValue = 1 Then
                                        retValue = 0
                                        trace.Monitor(System.Reflection.MethodBase.GetCurrentMethod.Name, "Sonderlogik Kosten aktiv")
                                    End If
                                End If
                                trace.Monitor(System.Reflection.MethodBase.GetCurrentMethod.Name, sDatenbankName, sModulID, retValue.ToString)
                                Exit For
                            End If
                        End If
                    Next dr
                End If

            Catch ex As SqlException
                trace.Monitor(NameOf(GetKonvertierungsstand), sDatenbankName, sModulID)
                Throw New RADatabaseException("Error occurs in executing the method GetKonvertierungsstand regarding the database '" + sDatenbankName + "' sModulID '" + sModulID + "'.", ex)
            End Try
        End Using

        Return retValue
    End Function

    ''' <summary>
    ''' Writes the level as the version number of a VERSION row named "KStand: " plus the trimmed
    ''' module ID, which is the key GetKonvertierungsstand reads back with MAX. The result is that
    ''' of SpeicherVersion.
    ''' </summary>
    Public Function SetKonvertierungsstand(ByVal sDatenbankName As String, ByVal sModulID As String, _
                                           ByVal NewKonvertierungsstand As Integer) As Boolean
        Dim retVal As Boolean = SpeicherVersion(sDatenbankName, NewKonvertierungsstand.ToString, "KStand: " & sModulID.Trim)
        Return retVal
    End Function

#End Region

End Class
