' Opens, creates and upgrades the SQL Server database behind the address records, and finds the
' next free address number. DBOpen either hands over to DBOpenRefac or opens an ADODB connection
' itself. On their ADO.NET paths, both register a DBManager per database name in dbManagerList,
' set the shared dbManager field and check the width of tblAdressen.sAnrede, running Update1.SQL
' when it is not 32, then finish through erweitereDatenbankADONET. DBCreate and DBCreateAndOpen
' build a fresh database from SELVOLIO.SQL plus logins, and the latter then calls DBOpen. The two
' FreieAdreßNrSuchen functions probe tblAdressen number by number, needing either an open
' m_adoconAdressen or a dbManager that only the open functions here assign.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports galvolin.common.contracts
Imports galvolin.common.interfaces
Imports galvolin.common.utils

Partial Friend Class MSSQLAdressen

    ' Anderes Temp-Pfad für Datenbank.

    Private Function DBOpen(ByRef adoconn As ADODB.Connection, ByVal sDatabaseName As String) As Boolean
        ' When this check is true the whole body below is skipped and DBOpenRefac does the work;
        ' only the branch below can reuse an already open connection.
        If G.IsNewDbOpenMethod() Then
            Return DBOpenRefac(adoconn, sDatabaseName)
        Else
            ' Used only on the path without the new data access handler, to read one row of
            ' tblAdressen for the column width check.
            Dim rstLocal As New ADODB.Recordset

            Try
                ' With the new data access handler a DBManager is registered before any ADODB
                ' work, so the ADO.NET check further down finds it under the same key.
                If G.IsNewDataAccessHandler Then
                    If dbManagerList Is Nothing Then
                        dbManagerList = New Dictionary(Of String, DBManager)
                    End If

                    ' An empty name means the default database C_DATABASE, so the dictionary key
                    ' is never empty.
                    If sDatabaseName.Length = 0 Then
                        sDatabaseName = C_DATABASE
                    End If

                    ' One DBManager is kept per database name. Its connection string is built on
                    ' first use only, so later changes to server or credentials do not reach a
                    ' cached entry. The key comparison is case-sensitive, so "selvolio" and
                    ' "SELVOLIO" get separate entries.
                    If Not dbManagerList.ContainsKey(sDatabaseName) Then
                        Dim sConnectionString As String = String.Empty
                        If modmain_adressen.RAPLATZ.SQLAuthentifizierungsMode = RASQLAuthentifizierung.WindowsAuthentifizierung Then
                            sConnectionString = $"Server={galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName};Database={sDatabaseName};Trusted_Connection=True;Connection Timeout=300;"
                        Else
                            sConnectionString = $"Server={modmain_adressen.RAPLATZ.sSQLServerName};Database={sDatabaseName};User Id={modmain_adressen.RAPLATZ.sSQLServerBenutzer};Password={modmain_adressen.RAPLATZ.sSQLServerPWD};Connection Timeout=300;"
                        End If
                        dbManagerList.Add(sDatabaseName, New DBManager(sDatabaseName, sConnectionString, "System.Data.SqlClient"))
                    End If
                End If

                ' An open connection is kept and True returned at once when it already points to
                ' the requested database, which also skips the schema check and the
                ' erweitereDatenbank step; any other open connection is closed so it can be
                ' replaced.
                If Not adoconn Is Nothing Then
                    If adoconn.State = ADODB.ObjectStateEnum.adStateClosed Then
                        ' weiter...
                    Else
                        ' The name comparison is case-insensitive, so "Selvolio" matches an open
                        ' "SELVOLIO".
                        If m_sGeöffneteDB.ToUpper = sDatabaseName.ToUpper Or sDatabaseName.Length = 0 Then
                            Return True
                        Else
                            adoconn.Close()
                        End If
                    End If
                End If

                ' Datenbank austauschen für Mandantensystem
                If sDatabaseName.Length = 0 Then
                    sDatabaseName = C_DATABASE
                Else
                    m_sGeöffneteDB = sDatabaseName
                End If

                ' The ADODB connection takes its string from RAPlatz.SQLConnectionString, separate
                ' from the string kept in the DBManager; commands and connecting both get 300
                ' seconds.
                adoconn = New ADODB.Connection()
                adoconn.ConnectionString = galvolin.common.ramain.RARuntime.Instance.RAPlatz.SQLConnectionString(sDatabaseName)
                adoconn.CommandTimeout = 300
                adoconn.ConnectionTimeout = 300
                adoconn.Open()

                If G.IsNewDataAccessHandler Then
                    Dim reader As IDataReader = Nothing
                    Dim dbConn As IDbConnection = Nothing

                    Try
                        If dbManagerList Is Nothing Then
                            dbManagerList = New Dictionary(Of String, DBManager)
                        End If

                        If sDatabaseName.Length = 0 Then
                            sDatabaseName = C_DATABASE
                        End If

                        If Not dbManagerList.ContainsKey(sDatabaseName) Then
                            Dim sConnectionString As String = String.Empty
                            If modmain_adressen.RAPLATZ.SQLAuthentifizierungsMode = RASQLAuthentifizierung.WindowsAuthentifizierung Then
                                sConnectionString = $"Server={galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName};Database={sDatabaseName};Trusted_Connection=True;Connection Timeout=300;"
                            Else
                                sConnectionString = $"Server={modmain_adressen.RAPLATZ.sSQLServerName};Database={sDatabaseName};User Id={modmain_adressen.RAPLATZ.sSQLServerBenutzer};Password={modmain_adressen.RAPLATZ.sSQLServerPWD};Connection Timeout=300;"
                            End If
                            dbManagerList.Add(sDatabaseName, New DBManager(sDatabaseName, sConnectionString, "System.Data.SqlClient"))
                        End If

                        ' Stores the manager in the shared dbManager field, which
                        ' FreieAdreßNrSuchenMSSQLADONET queries later.
                        dbManager = dbManagerList(sDatabaseName)

                        ' INFORMATION_SCHEMA reports the declared width without needing any row in
                        ' the table; if the column does not exist, Read returns False and no
                        ' update script runs.
                        reader = dbManager.GetDataReader($"Select column_name, data_type, character_maximum_length from INFORMATION_SCHEMA.COLUMNS where table_name = 'tbladressen' and column_name = 'sAnrede'", CommandType.Text, Nothing, dbConn)

                        ' Example: a reported width of 30 differs from "32", so Update1.SQL runs;
                        ' a NULL width becomes an empty string through ToString and also triggers
                        ' the script.
                        If reader.Read AndAlso reader("character_maximum_length").ToString <> "32" Then
                            Dim objMSSQL As New galvolin.common.database.MSSQLFunktionen

                            ' The script is read whole from the network program path with
                            ' Encoding.Default and closed before it runs.
                            Dim objStreamReader As New StreamReader(modmain_adressen.RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update1.SQL", System.Text.Encoding.Default)
                            Dim sSQL As New System.Text.StringBuilder(objStreamReader.ReadToEnd)

                            ' StringBuilder.Replace below is case-sensitive, so only the exact
                            ' spelling of C_DATABASE is swapped for the target name, and only when
                            ' pool and data path differ ignoring case.
                            objStreamReader.Close()
                            ' Daten anpassen Datenbank
                            If modmain_adressen.RAPLATZ.sPoolPath.ToUpper <> modmain_adressen.RAPLATZ.sDatPath.ToUpper Then
                                ' Datenbank in "SELVOLIO" umbenennen
                                sSQL = sSQL.Replace(C_DATABASE, sDatabaseName)
                            End If
                            ' sSQL-Schript ausführen
                            Regex.Split(sSQL.ToString, "^[ ,\t]{0,}GO", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                            ' The full script text is passed in one call and executed against
                            ' sDatabaseName.
                            objMSSQL.ExecuteScript(sDatabaseName, sSQL.ToString)
                        End If
                    Catch ex As Exception
                        ' A failed column check or script run is only logged with a time prefix;
                        ' opening still continues to erweitereDatenbankADONET, so the caller gets
                        ' that result rather than False.
                        WriteLogFile(Date.Now.ToString("HH:mm:ss") & "-" & ex.ToString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                    Finally
                        ' Closes the reader and whatever connection came back through dbConn from
                        ' GetDataReader, on success and on failure alike.
                        If Not reader Is Nothing Then
                            reader.Close()
                        End If
                        If Not dbConn Is Nothing Then
                            dbConn.Close()
                        End If
                        dbConn = Nothing
                    End Try

                    ' On this path the function ends here; the recordset check below runs only
                    ' without the new data access handler.
                    Return erweitereDatenbankADONET(sDatabaseName, adoconn)
                End If

                rstLocal.ActiveConnection = adoconn
                rstLocal.LockType = ADODB.LockTypeEnum.adLockReadOnly
                rstLocal.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                rstLocal.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly

                ' Here the width comes from the field's DefinedSize, which needs at least one row:
                ' on an empty tblAdressen EOF is true and Update1.SQL is not run even when the
                ' width differs.
                rstLocal.Open("SELECT TOP 1 sAnrede FROM tblAdressen")

                If Not rstLocal.EOF Then
                    If Not rstLocal.Fields("sAnrede").DefinedSize = 32 Then
                        Dim objMSSQL As New galvolin.common.database.MSSQLFunktionen

                        Dim objStreamReader As New StreamReader(modmain_adressen.RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update1.SQL", System.Text.Encoding.Default)
                        Dim sSQL As New System.Text.StringBuilder(objStreamReader.ReadToEnd)

                        objStreamReader.Close()
                        ' Daten anpassen Datenbank
                        If modmain_adressen.RAPLATZ.sPoolPath.ToUpper <> modmain_adressen.RAPLATZ.sDatPath.ToUpper Then
                            ' Datenbank in "SELVOLIO" umbenennen
                            sSQL = sSQL.Replace(C_DATABASE, sDatabaseName)
                        End If
                        ' sSQL-Schript ausführen
                        Regex.Split(sSQL.ToString, "^[ ,\t]{0,}GO", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                        objMSSQL.ExecuteScript(sDatabaseName, sSQL.ToString)
                    End If
                End If
                rstLocal.Close()

                ' Returns whatever erweitereDatenbank reports, so a successful open can still end
                ' in False from that step.
                Return erweitereDatenbank(sDatabaseName, adoconn)

            Catch ex As Exception
                ' Both strings start empty so the log lines below can be written even if
                ' collecting them fails.
                Dim sStackTrace As String = String.Empty
                Dim sConnectionString As String = String.Empty
                Try
                    ' in Methode immer funktionieren, auch bei Crash aller Werte
                    sStackTrace = Environment.StackTrace
                    ' Masks the value after Password= or Pwd= in any letter case, with spaces
                    ' allowed before the '=', so "Server=x;Pwd=abc;" is logged as
                    ' "Server=x;Pwd=***;". The inner Try keeps logging going when adoconn is
                    ' Nothing because the failure came before a connection object existed.
                    sConnectionString = Regex.Replace(adoconn.ConnectionString, "(Password|Pwd)\s*=[^;]*", "$1=***", RegexOptions.IgnoreCase)

                Catch exInn As Exception

                End Try
                WriteLogFile("RAAdressen.DbOpen :" & ex.ToString & " " & sConnectionString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                LogDatei($"[{TryGetCurrentThreadId()}] Ex in {NameOf(MSSQLAdressen)}.{NameOf(DBOpen)}, ex: {ex.ToString},{Environment.NewLine}full stack: {sStackTrace}{Environment.NewLine}connstr:{sConnectionString}{Environment.NewLine}", LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
                ' Clearing the remembered name stops the reuse check at the top from accepting a
                ' still open connection on the next named call.
                m_sGeöffneteDB = ""
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Unlike DBOpen this never reuses an open connection: any open one is closed and replaced,
    ''' m_sGeöffneteDB is neither read nor written, and the ADO.NET column check runs whatever the
    ''' data access handler setting is.
    ''' </summary>
    Private Function DBOpenRefac(ByRef adoconn As ADODB.Connection, ByVal sDatabaseName As String) As Boolean
        Dim rstLocal As New ADODB.Recordset

        Try
            ' The DBManager is registered before the ADODB connection is attempted, so it exists
            ' even when every attempt fails.
            If dbManagerList Is Nothing Then
                dbManagerList = New Dictionary(Of String, DBManager)
            End If

            If sDatabaseName.Length = 0 Then
                sDatabaseName = C_DATABASE
            End If

            If Not dbManagerList.ContainsKey(sDatabaseName) Then
                Dim sConnectionString As String = String.Empty
                If modmain_adressen.RAPLATZ.SQLAuthentifizierungsMode = RASQLAuthentifizierung.WindowsAuthentifizierung Then
                    sConnectionString = $"Server={galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName};Database={sDatabaseName};Trusted_Connection=True;Connection Timeout=300;"
                Else
                    sConnectionString = $"Server={modmain_adressen.RAPLATZ.sSQLServerName};Database={sDatabaseName};User Id={modmain_adressen.RAPLATZ.sSQLServerBenutzer};Password={modmain_adressen.RAPLATZ.sSQLServerPWD};Connection Timeout=300;"
                End If
                dbManagerList.Add(sDatabaseName, New DBManager(sDatabaseName, sConnectionString, "System.Data.SqlClient"))
            End If
            If Not adoconn Is Nothing AndAlso Not adoconn.State = ADODB.ObjectStateEnum.adStateClosed Then
                adoconn.Close()
            End If

            adoconn = New ADODB.Connection()
            adoconn.ConnectionString = galvolin.common.ramain.RARuntime.Instance.RAPlatz.SQLConnectionString(sDatabaseName)
            ' Trace: each failed attempt raises m by one; after the ninth failure m is 10 and the
            ' function returns False, so Open is called at most nine times. A successful Open
            ' leaves the loop before that check. Only an Open that returns without raising but
            ' leaves the connection not open waits 200 ms; exceptions are logged and retried at
            ' once.
            Dim m As Integer = 1
            While m <= 10
                Try
                    adoconn.Open()
                    If adoconn.State = ADODB.ObjectStateEnum.adStateOpen Then
                        Exit While
                    Else
                        Thread.Sleep(200)
                    End If
                    m += 1
                Catch ex As Exception
                    WriteLogFile("RAAdressen.DbOpen: " & ex.ToString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
                    m += 1
                End Try
                'Wenn nach 10 versuchen immer noch keine Verbindung besteht wird eine Fehlermeldung zurückgegeben
                If m >= 10 Then
                    Return False
                End If
            End While

            Dim reader As IDataReader = Nothing
            Dim dbConn As IDbConnection = Nothing

            Try
                If dbManagerList Is Nothing Then
                    dbManagerList = New Dictionary(Of String, DBManager)
                End If

                If sDatabaseName.Length = 0 Then
                    sDatabaseName = C_DATABASE
                End If

                If Not dbManagerList.ContainsKey(sDatabaseName) Then
                    Dim sConnectionString As String = String.Empty
                    If modmain_adressen.RAPLATZ.SQLAuthentifizierungsMode = RASQLAuthentifizierung.WindowsAuthentifizierung Then
                        sConnectionString = $"Server={galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName};Database={sDatabaseName};Trusted_Connection=True;Connection Timeout=300;"
                    Else
                        sConnectionString = $"Server={modmain_adressen.RAPLATZ.sSQLServerName};Database={sDatabaseName};User Id={modmain_adressen.RAPLATZ.sSQLServerBenutzer};Password={modmain_adressen.RAPLATZ.sSQLServerPWD};Connection Timeout=300;"
                    End If
                    dbManagerList.Add(sDatabaseName, New DBManager(sDatabaseName, sConnectionString, "System.Data.SqlClient"))
                End If

                ' Assigns the shared dbManager that FreieAdreßNrSuchenMSSQLADONET relies on.
                dbManager = dbManagerList(sDatabaseName)

                ' Same width check as in DBOpen: Update1.SQL runs when the reported length of
                ' sAnrede is not "32", including when it is empty, and not when the column is
                ' absent.
                reader = dbManager.GetDataReader($"Select column_name, data_type, character_maximum_length from INFORMATION_SCHEMA.COLUMNS where table_name = 'tbladressen' and column_name = 'sAnrede'", CommandType.Text, Nothing, dbConn)

                If reader.Read AndAlso reader("character_maximum_length").ToString <> "32" Then
                    Dim objMSSQL As New galvolin.common.database.MSSQLFunktionen

                    Dim objStreamReader As New StreamReader(modmain_adressen.RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\Update1.SQL", System.Text.Encoding.Default)
                    Dim sSQL As New System.Text.StringBuilder(objStreamReader.ReadToEnd)

                    objStreamReader.Close()
                    ' Daten anpassen Datenbank
                    If modmain_adressen.RAPLATZ.sPoolPath.ToUpper <> modmain_adressen.RAPLATZ.sDatPath.ToUpper Then
                        ' Datenbank in "SELVOLIO" umbenennen
                        sSQL = sSQL.Replace(C_DATABASE, sDatabaseName)
                    End If
                    ' sSQL-Schript ausführen
                    Regex.Split(sSQL.ToString, "^[ ,\t]{0,}GO", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

                    objMSSQL.ExecuteScript(sDatabaseName, sSQL.ToString)
                End If
            Catch ex As Exception
                ' Errors in the check or script are only logged; once the connection is open the
                ' result is always that of erweitereDatenbankADONET.
                WriteLogFile(Date.Now.ToString("HH:mm:ss") & "-" & ex.ToString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
            Finally
                If Not reader Is Nothing Then
                    reader.Close()
                End If
                If Not dbConn Is Nothing Then
                    dbConn.Close()
                End If
                dbConn = Nothing
            End Try

            Return erweitereDatenbankADONET(sDatabaseName, adoconn)

        Catch ex As Exception
            Dim sStackTrace As String = String.Empty
            Dim sConnectionString As String = String.Empty
            Try
                ' in Methode immer funktionieren, auch bei Crash aller Werte
                sStackTrace = Environment.StackTrace
                ' Password and Pwd values are masked before logging, and the inner Try covers an
                ' adoconn that is Nothing.
                sConnectionString = Regex.Replace(adoconn.ConnectionString, "(Password|Pwd)\s*=[^;]*", "$1=***", RegexOptions.IgnoreCase)

            Catch exInn As Exception

            End Try
            WriteLogFile("RAAdressen.DbOpen :" & ex.ToString & " " & sConnectionString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
            ' The LogDatei entry is labelled DBOpen, so failures from both open paths appear under
            ' the same name.
            LogDatei($"[{TryGetCurrentThreadId()}] Ex in {NameOf(MSSQLAdressen)}.{NameOf(DBOpen)}, ex: {ex.ToString},{Environment.NewLine}full stack: {sStackTrace}{Environment.NewLine}connstr:{sConnectionString}{Environment.NewLine}", LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Create new List with databaseConnection
    ''' </summary>
    ''' <param name="sDatabaseName"></param>
    ''' <returns></returns>
    Private Function DBFillList(ByVal sDatabaseName As String) As Boolean
        ' Registers a DBManager for the database, using C_DATABASE for an empty name, without
        ' opening anything and without setting dbManager; an existing entry is left as it is.
        ' False comes back only when building or adding the entry throws, after logging.
        Try

            If dbManagerList Is Nothing Then
                dbManagerList = New Dictionary(Of String, DBManager)
            End If

            If sDatabaseName.Length = 0 Then
                sDatabaseName = C_DATABASE
            End If

            If Not dbManagerList.ContainsKey(sDatabaseName) Then
                Dim sConnectionString As String = String.Empty
                If modmain_adressen.RAPLATZ.SQLAuthentifizierungsMode = RASQLAuthentifizierung.WindowsAuthentifizierung Then
                    sConnectionString = $"Server={galvolin.common.ramain.RARuntime.Instance.RAPlatz.sSQLServerName};Database={sDatabaseName};Trusted_Connection=True;Connection Timeout=300;"
                Else
                    sConnectionString = $"Server={modmain_adressen.RAPLATZ.sSQLServerName};Database={sDatabaseName};User Id={modmain_adressen.RAPLATZ.sSQLServerBenutzer};Password={modmain_adressen.RAPLATZ.sSQLServerPWD};Connection Timeout=300;"
                End If
                dbManagerList.Add(sDatabaseName, New DBManager(sDatabaseName, sConnectionString, "System.Data.SqlClient"))
            End If

        Catch ex As Exception
            WriteLogFile(ex.ToString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
            Return False
        End Try

        Return True
    End Function

    Private Function TryGetCurrentThreadId() As Integer
        Try
            ' If reading the managed thread id throws, -9020 is returned instead so the log line
            ' that asked for it is still written.
            Return Thread.CurrentThread.ManagedThreadId
        Catch ex As Exception
            Return -9020
        End Try
    End Function

    ''' <summary>
    ''' Creates the database, runs SELVOLIO.SQL, creates logins, then opens it through DBOpen. On an
    ''' exception it logs, shows a modal message and returns False.
    ''' </summary>
    Private Function DBCreateAndOpen(ByRef adoconnAdressen As ADODB.Connection, ByVal sDatabaseName As String) As Boolean
        Try
            ' Order matters: the database is created first, the schema script then runs inside it,
            ' and logins come last; only after all three does DBOpen connect, which also runs the
            ' sAnrede width check.
            Dim objMSSQL As New galvolin.common.database.MSSQLFunktionen

            ' Datenbank neu erstellen
            objMSSQL.CreateDatabase(sDatabaseName)

            Dim objStreamReader As New StreamReader(modmain_adressen.RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\SELVOLIO.SQL", System.Text.Encoding.Default)
            Dim sSQL As New System.Text.StringBuilder(objStreamReader.ReadToEnd)

            ' Unlike the Update1.SQL paths, the name replacement below also happens when
            ' m_sAlternativerPoolpath is set, even if pool and data path are equal.
            objStreamReader.Close()
            ' Daten anpassen Datenbank
            If modmain_adressen.RAPLATZ.sPoolPath.ToUpper <> modmain_adressen.RAPLATZ.sDatPath.ToUpper Or _
               m_sAlternativerPoolpath.Length > 0 Then
                ' Datenbank in "SELVOLIO" umbenennen
                sSQL = sSQL.Replace(C_DATABASE, sDatabaseName)
            End If
            ' sSQL-Schript ausführen
            Regex.Split(sSQL.ToString, "^[ ,\t]{0,}GO", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

            objMSSQL.ExecuteScript(sDatabaseName, sSQL.ToString)

            ' When creating the logins fails, the new database stays in place, no connection is
            ' opened and False is returned without a log entry here.
            If objMSSQL.CreateDatabaseLogins(sDatabaseName) = False Then
                Return False
            End If

            ' DBOpen catches its own exceptions and returns False, so failures there never reach
            ' the message box below.
            Return DBOpen(adoconnAdressen, sDatabaseName)

        Catch ex As Exception
            WriteLogFile("RAAdressen.DBCreateAndOpen: " & ex.ToString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
            LogDatei($"[{TryGetCurrentThreadId()}] Conn Open {NameOf(MSSQLAdressen)}.{NameOf(DBCreateAndOpen)}, ex: {ex.ToString}", LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
            ' SystemModal keeps the box on top and the call waits until the user closes it;
            ' afterwards the function falls through to False.
            MsgBox(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.DBCreateAndOpen")
        End Try

        Return False
    End Function

    Private Function DBExists(ByVal sDatabaseName As String) As Boolean
        Try
            Dim objMSSQL As New galvolin.common.database.MSSQLFunktionen
            Return objMSSQL.DatabaseExists(sDatabaseName)

        Catch ex As Exception
            ' After logging, the function falls through to its default False, so a failed check
            ' looks the same to the caller as a missing database.
            WriteLogFile("RAAdressen.DBExists: " & ex.ToString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
        End Try
    End Function

    ''' <summary>
    ''' Same steps as DBCreateAndOpen without opening a connection and without a message box; on an
    ''' exception it logs and returns the default False.
    ''' </summary>
    Private Function DBCreate(ByVal sDatabaseName As String) As Boolean
        Try
            Dim objMSSQL As New galvolin.common.database.MSSQLFunktionen

            ' Datenbank neu erstellen
            objMSSQL.CreateDatabase(sDatabaseName)

            Dim objStreamReader As New StreamReader(modmain_adressen.RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\SELVOLIO.SQL", System.Text.Encoding.Default)
            Dim sSQL As New System.Text.StringBuilder(objStreamReader.ReadToEnd)

            objStreamReader.Close()
            ' Daten anpassen Datenbank
            If modmain_adressen.RAPLATZ.sPoolPath.ToUpper <> modmain_adressen.RAPLATZ.sDatPath.ToUpper Or _
               m_sAlternativerPoolpath.Length > 0 Then
                ' Datenbank in "SELVOLIO" umbenennen
                sSQL = sSQL.Replace(C_DATABASE, sDatabaseName)
            End If
            ' sSQL-Schript ausführen
            Regex.Split(sSQL.ToString, "^[ ,\t]{0,}GO", RegexOptions.IgnoreCase Or RegexOptions.Multiline)

            objMSSQL.ExecuteScript(sDatabaseName, sSQL.ToString)

            If objMSSQL.CreateDatabaseLogins(sDatabaseName) = False Then
                Return False
            End If

            Return True

        Catch ex As Exception
            WriteLogFile("RAAdressen.DBCreate: " & ex.ToString, Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.LogfilePathCentral, "STD_" & Date.Now.ToString("yyyyMMdd") & ".log"))
            ' The LogDatei entry carries the DBCreateAndOpen name, so failures from both create
            ' functions are logged under one label.
            LogDatei($"[{TryGetCurrentThreadId()}] Conn Open {NameOf(MSSQLAdressen)}.{NameOf(DBCreateAndOpen)}, ex: {ex.ToString}", LogDateien.Stammdaten, modMain_akten.AktionLog.Kopieren, modMain_akten.StatusLog.Fehler, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Finds the first address number at or after sLaufendeNr that tblAdressen does not use and
    ''' writes it back into sLaufendeNr; with the new data access handler the ADO.NET variant does
    ''' the search instead.
    ''' </summary>
    Public Function FreieAdreßNrSuchenMSSQL(ByRef sLaufendeNr As String) As Boolean
        If G.IsNewDataAccessHandler Then
            Return FreieAdreßNrSuchenMSSQLADONET(sLaufendeNr)
        Else
            Try

                ' The shared recordset may still be open from an earlier use; it is closed so its
                ' connection and cursor settings can be set again. m_adoconAdressen must be open,
                ' otherwise the first Open fails into the message box.
                If m_rstadoGetAdressen.State <> ADODB.ObjectStateEnum.adStateClosed Then
                    m_rstadoGetAdressen.Close()
                End If

                m_rstadoGetAdressen.ActiveConnection = m_adoconAdressen
                m_rstadoGetAdressen.LockType = ADODB.LockTypeEnum.adLockReadOnly
                m_rstadoGetAdressen.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                m_rstadoGetAdressen.CursorType = ADODB.CursorTypeEnum.adOpenForwardOnly

                Dim lLaufendeNr As Integer
                ' Val reads the leading number and CInt rounds: "12abc" gives 12, "3.7" gives 4,
                ' and text with no leading digits gives 0, which becomes 1. A value beyond the
                ' Integer range makes CInt throw, ending in the message box and a False result.
                lLaufendeNr = CInt(Val(sLaufendeNr))
                If lLaufendeNr = 0 Then
                    lLaufendeNr = 1
                End If

                ' Example: starting at 89000, that number is probed first; if it is taken, 89001
                ' falls into the skipped range and the search jumps to 200000. A start of 150000
                ' goes straight to 200000.
                Do
                    ' 89000 ist die höchste UK-POSTs-ID (Spanien)!
                    If lLaufendeNr > 89000 And lLaufendeNr < 200000 Then
                        lLaufendeNr = 200000
                    End If

                    ' The loop has no upper limit; it ends only on a free number or an exception,
                    ' with one query per probed number.
                    m_rstadoGetAdressen.Open("SELECT TOP 1 iAdressNummer FROM tblAdressen WHERE iAdressNummer = " & lLaufendeNr)

                    ' EOF means no row carries this number, so it is free; the recordset is closed
                    ' on both branches so the next Open in the loop can reuse it.
                    If m_rstadoGetAdressen.EOF Then
                        m_rstadoGetAdressen.Close()
                        sLaufendeNr = CStr(lLaufendeNr)
                        Return True
                    Else
                        m_rstadoGetAdressen.Close()
                    End If

                    lLaufendeNr = lLaufendeNr + 1
                Loop

            Catch ex As Exception
                MsgBox(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.FreieAdreßNrSuchenMSSQL")
            End Try
        End If

        ' Reached only after an exception; Nothing becomes False for this Boolean result.
        Return Nothing
    End Function

    ''' <summary>
    ''' Same search through dbManager.GetDataTable, which DBOpen or DBOpenRefac set on their ADO.NET
    ''' paths; if dbManager is still Nothing the first query throws and the message box path returns
    ''' False.
    ''' </summary>
    Public Function FreieAdreßNrSuchenMSSQLADONET(ByRef sLaufendeNr As String) As Boolean
        Try
            Dim lLaufendeNr As Integer
            lLaufendeNr = CInt(Val(sLaufendeNr))
            If lLaufendeNr = 0 Then
                lLaufendeNr = 1
            End If

            Do
                ' 89000 ist die höchste UK-POSTs-ID (Spanien)!
                If lLaufendeNr > 89000 And lLaufendeNr < 200000 Then
                    lLaufendeNr = 200000
                End If

                Dim dt As DataTable = dbManager.GetDataTable("SELECT TOP 1 iAdressNummer FROM tblAdressen WHERE iAdressNummer = " & lLaufendeNr, CommandType.Text, Nothing)

                ' An empty table means the number is free; no recordset state is carried between
                ' probes here.
                If dt.Rows.Count = 0 Then
                    sLaufendeNr = CStr(lLaufendeNr)
                    Return True
                End If

                lLaufendeNr += 1
            Loop

        Catch ex As Exception
            MsgBox(ex.Message.ToString + vbCrLf + ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "MSSQLAdressen.FreieAdreßNrSuchenMSSQL")
        End Try

        ' Nothing becomes False for this Boolean result, so an exception reads as no number found.
        Return Nothing
    End Function

End Class
