' Implements the data provider for SQL Server: one database for all pools, with table names that
' include the program-mode Kennzeichen. The connection string is built from the workstation's SQL
' settings, and every pool connection string equals the main one. GetLastWrite always yields the
' current time. DoCommand runs the change and the info-table stamp in a single transaction.
Imports System.Data.Common
Imports galvolin.common.ramain
Partial Public Class WDMClass

    Friend Class WDMSQLServerDataProvider
        Inherits WDMDataProviderBase

        Private ReadOnly _ProgMode2Kennzeichen As String
        Private ReadOnly _DbProviderFactory As DbProviderFactory
        Private ReadOnly _ConnectionString As String
        ''' <summary>
        ''' aus der bestehenden connection opens string muss noch dazugehören wenn in SQL
        ''' </summary>
        ''' <param name="progMode2Kennzeichen"></param>
        Public Sub New(ByVal progMode2Kennzeichen As String, ByVal tracer As clsTraceNet)
            MyBase.New(tracer)

            _ProgMode2Kennzeichen = progMode2Kennzeichen
            _DbProviderFactory = DbProviderFactories.GetFactory("System.Data.SqlClient")
            Dim Platz_Dat As RAclsPlatz = RARuntime.Instance.RAPlatz
            Dim dbname As String

            ' The paths are compared case-insensitively. When they differ, the last segment of the
            ' pool path is appended in lower case, so "...\Pool2" gives "SELVOLIO_pool2". A path
            ' without a backslash is used whole, because InStrRev returns 0.
            If LCase(Platz_Dat.sDatPath) <> LCase(Platz_Dat.sPoolPath) Then
                dbname = "SELVOLIO_" & LCase(Mid(Platz_Dat.sPoolPath, InStrRev(Platz_Dat.sPoolPath, "\") + 1))
            Else
                dbname = "SELVOLIO"
            End If

            ' Uses SQL authentication with the user and password from the workstation settings,
            ' and names the database chosen above as the initial catalog.
            _ConnectionString = "Password=" & Platz_Dat.sSQLServerPWD & _
                                      ";Persist Security Info=True;User ID=" & Platz_Dat.sSQLServerBenutzer & _
                                      ";Initial Catalog=" & dbname & _
                                      ";Data Source=" & Platz_Dat.sSQLServerName


            Platz_Dat = Nothing
        End Sub
        Public Overrides ReadOnly Property DBProviderFactory As DbProviderFactory
            Get
                Return _DbProviderFactory
            End Get
        End Property
        Public Overrides ReadOnly Property TBLMASKEN As String
            Get
                Return GetPreFix() & "Masken"
            End Get
        End Property
        ''' <summary>
        ''' All table names share this prefix; Kennzeichen AB gives _tblABWDMMasken, _tblABWDMPools
        ''' and so on.
        ''' </summary>
        Private Function GetPreFix() As String
            Return "_tbl" & ProgMode2Kennzeichen & "WDM"
        End Function

        Public Overrides ReadOnly Property TBLPOOL As String
            Get
                Return GetPreFix() & "Pools"
            End Get
        End Property

        Public Overrides ReadOnly Property TBLDATEN As String
            Get
                Return GetPreFix() & "Daten"
            End Get
        End Property

        Public Overrides ReadOnly Property TBLVARS As String
            Get
                Return GetPreFix() & "Vars"
            End Get
        End Property

        Public Overrides ReadOnly Property TBLINFO As String
            Get
                Return GetPreFix() & "Info"
            End Get
        End Property

        Public Overrides ReadOnly Property ProgMode2Kennzeichen As String
            Get
                Return _ProgMode2Kennzeichen
            End Get
        End Property

        Public Overrides ReadOnly Property ConnectionString As String
            Get
                Return _ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' SCOPE_IDENTITY only sees inserts in the same scope, which is why DoCommand appends it to
        ''' the command's own batch.
        ''' </summary>
        Public Overrides ReadOnly Property SelectIdentityCommandString As String
            Get
                Return "SELECT SCOPE_IDENTITY();"
            End Get
        End Property

        ''' <summary>
        ''' Runs Cmd once in one transaction and updates the info table in that same transaction.
        ''' With bGetNewID the result is the new identity. Otherwise the result is 0 even when rows
        ''' changed, and LastWritten is stamped only if some row changed.
        ''' </summary>
        Public Overrides Function DoCommand(ByVal Cmd As DbCommand, ByVal bGetNewID As Boolean, ByVal lPoolId As Integer) As Integer
            Dim lNumRowsUpdated As Integer = 0
            Dim newDb As Boolean

            Dim connDB = Cmd.Connection
            newDb = connDB Is Nothing
            If newDb Then
                connDB = GetConnection(ConnectionString)
            End If
            Try
                Using transaction = connDB.BeginTransaction()
                    Cmd.Connection = connDB
                    Cmd.Transaction = transaction
                    If bGetNewID Then
                        ' Example: INSERT ... VALUES(1) becomes INSERT ... VALUES(1);SELECT
                        ' SCOPE_IDENTITY(); and ExecuteScalar returns the select's value. Cmd
                        ' keeps the changed text after the call.
                        Cmd.CommandText &= If(Cmd.CommandText.EndsWith(";"), "", ";") & Me.SelectIdentityCommandString
                        lNumRowsUpdated = CInt(Cmd.ExecuteScalar)
                        WriteInfoTable(connDB, transaction, LastWritten:=Now)
                    Else
                        If Cmd.ExecuteNonQuery > 0 Then
                            WriteInfoTable(connDB, transaction, LastWritten:=Now)
                        End If
                    End If
                    transaction.Commit()
                End Using
            Finally
                ' Only a connection opened here is disposed; a caller's connection stays open.
                If newDb Then connDB.Dispose()
            End Try
            Return lNumRowsUpdated
        End Function
        ''' <summary>
        ''' Pool id and year are ignored, since all pools live in the one database.
        ''' </summary>
        Public Overrides Function GetPoolConnectionString(ByVal poolid As Integer) As String
            Return ConnectionString
        End Function
        Public Overrides Function GetPoolConnectionString(ByVal poolId As Integer, ByVal AktenJahrgang As Integer) As String
            Return ConnectionString
        End Function
        Public Overrides Function GetPoolConnectionStringFromDBName(ByVal DBName As String) As String
            Return ConnectionString
        End Function

        Public Overrides Function FormatSQLDate(ByVal [date] As Date) As String
            ' Sortable format with a literal T and milliseconds, which WriteInfoTable wraps in
            ' single quotes.
            Return [date].ToString("yyyy-MM-ddTHH:mm:ss.fff")
        End Function
        Public Overrides Function GetLastWrite(ByVal dbfilename As String) As Date
            ' Always the current moment, so under this provider MaskenListeChange reports a change
            ' on practically every call.
            Return Now
        End Function
    End Class

End Class
