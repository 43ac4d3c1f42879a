' Holds the shared part of the data providers: opening connections, waiting for a Jet lock file
' and writing the one-row info table. The concrete OleDb and SQL Server subclasses supply the
' table names, connection strings, date formats and command execution. GetConnection takes the
' factory from the subclass, waits on the lock file and then opens the connection. Errors either
' show a message box or go through WDMClass.ThrowException. WriteInfoTable builds its SQL from the
' subclass's TBLINFO and FormatSQLDate, so the SQL text changes with the provider.
Imports System.Data.Common
Imports System.IO
Imports System.Windows.Forms
Imports galvolin.common.ramain
Partial Public Class WDMClass
    ''' <summary>
    ''' Abstract base for both providers; every table name and connection detail comes from the
    ''' MustOverride members, and the concrete code here only builds on them.
    ''' </summary>
    Friend MustInherit Class WDMDataProviderBase
        Implements IWDMSQLDataProvider
        ''' <summary>
        ''' Trace sink from the constructor; subclasses log errors they swallow through it.
        ''' </summary>
        Protected _Tracer As clsTraceNet
        Public Sub New(ByVal tracer As clsTraceNet)
            _Tracer = tracer
        End Sub
        Public MustOverride ReadOnly Property DBProviderFactory As System.Data.Common.DbProviderFactory Implements IWDMSQLDataProvider.DBProviderFactory
        Public MustOverride ReadOnly Property TBLMASKEN As String Implements IWDMSQLDataProvider.TBLMASKEN
        Public MustOverride ReadOnly Property TBLPOOL As String Implements IWDMSQLDataProvider.TBLPOOL
        Public MustOverride ReadOnly Property TBLDATEN As String Implements IWDMSQLDataProvider.TBLDATEN
        Public MustOverride ReadOnly Property TBLVARS As String Implements IWDMSQLDataProvider.TBLVARS
        Public MustOverride ReadOnly Property TBLINFO As String Implements IWDMSQLDataProvider.TBLINFO
        Public MustOverride ReadOnly Property ProgMode2Kennzeichen As String Implements IWDMSQLDataProvider.ProgMode2Kennzeichen
        Public MustOverride ReadOnly Property ConnectionString As String Implements IWDMSQLDataProvider.ConnectionString

        ''' <summary>
        ''' Query that returns the key created by the last insert; each DoCommand runs it together
        ''' with or right after the insert, inside the same transaction.
        ''' </summary>
        Public MustOverride ReadOnly Property SelectIdentityCommandString As String Implements IWDMSQLDataProvider.SelectIdentityCommandString
        Public MustOverride Function GetPoolConnectionString(ByVal poolid As Integer) As String Implements IWDMSQLDataProvider.GetPoolConnectionString
        Public MustOverride Function GetPoolConnectionString(ByVal poolid As Integer, ByVal AktenJahrgang As Integer) As String Implements IWDMSQLDataProvider.GetPoolConnectionString
        Public MustOverride Function GetPoolConnectionStringFromDBName(ByVal DBName As String) As String Implements IWDMSQLDataProvider.GetPoolConnectionStringFromDBName
        Public MustOverride Function DoCommand(ByVal Cmd As DbCommand, ByVal bGetNewID As Boolean, ByVal lPoolId As Integer) As Integer Implements IWDMSQLDataProvider.DoCommand
        ''' <summary>
        ''' Opens a new connection from the subclass's factory. With withMessage True a failure
        ''' shows a message box and returns Nothing. Otherwise ThrowException rethrows the error
        ''' wrapped, so Return Nothing is reached only in the message case.
        ''' </summary>
        Public Overridable Function GetConnection(ByVal sConnectionString As String, Optional withMessage As Boolean = False) As DbConnection Implements IWDMSQLDataProvider.GetConnection
            Dim connDB As DbConnection
            Try
                connDB = DBProviderFactory.CreateConnection()
                connDB.ConnectionString = sConnectionString
                ' The wait comes before Open so that a Jet file marked as locked gets time to free
                ' up; its Boolean result is not checked, and Open runs either way.
                WaitForUnlock(sConnectionString)

                connDB.Open()
            Catch ex As Exception
                If withMessage Then
                    RARuntime.Instance.RAMsgBoxEx("Fehler beim Verbinden mit der Datenbank:" & Environment.NewLine & ex.ToString, "TVM", MessageBoxIcon.Information, MessageBoxButtons.OK)
                Else
                    WDMClass.ThrowException(ex)
                End If
                Return Nothing
            End Try
            Return connDB
        End Function
        ''' <summary>
        ''' Polls six times at 500 ms, at most about three seconds, for the lock file next to an
        ''' OleDb database to disappear, and returns False only if it is still there after the last
        ''' poll. For Data Source=C:\Db\ABWDM.MDB; it watches C:\Db\ABWDM.lck. A string without
        ''' OLEDB, without DATA SOURCE= or without a semicolon after the path returns True at once.
        ''' </summary>
        Private Function WaitForUnlock(ConnectionString As String) As Boolean
            Dim result As Boolean = True
            If ConnectionString.IndexOf("OLEDB", StringComparison.OrdinalIgnoreCase) > -1 Then
                Dim dbname As String
                Dim idx As Integer = ConnectionString.IndexOf("DATA SOURCE=", StringComparison.OrdinalIgnoreCase)
                If idx > -1 Then
                    ' 12 is the length of "DATA SOURCE=", so the substring starts at the path
                    ' itself.
                    dbname = ConnectionString.Substring(idx + 12)
                    idx = dbname.IndexOf(";")
                    If idx > -1 Then
                        dbname = dbname.Substring(0, idx)
                        dbname = Path.GetDirectoryName(dbname) & "\" & Path.GetFileNameWithoutExtension(dbname) & ".lck"
                        If RARuntime.Instance.RAFileExist(dbname) Then
                            For I As Integer = 1 To 6
                                RARuntime.Instance.RABSleep(500)
                                If Not RARuntime.Instance.RAFileExist(dbname) Then
                                    ' Clearing dbname records that the lock went away, which the
                                    ' check after the loop reads.
                                    dbname = Nothing
                                    Exit For
                                End If

                            Next
                            If dbname IsNot Nothing Then
                                result = False
                            End If
                        End If
                    End If
                End If
            End If
            Return result
        End Function
        ''' <summary>
        ''' Creates or updates the info row of the connected database; internally a DBVersion of -1
        ''' means not supplied. On an empty table, missing values default to version 0 and the
        ''' current time, and a row is inserted. On a filled table, only the supplied columns are
        ''' set. Pass the transaction whenever the connection has one open, since each command here
        ''' is enlisted in it.
        ''' </summary>
        Public Overridable Function WriteInfoTable(ByVal connDB As DbConnection, ByVal transaction As DbTransaction, Optional ByVal DBVersion As Object = Nothing, Optional ByVal LastWritten As Object = Nothing, Optional ByVal LastChecked As Object = Nothing) As Boolean Implements IWDMSQLDataProvider.WriteInfoTable
            Dim lOldVersion As Long = -1
            Using cmd As DbCommand = connDB.CreateCommand()
                If Not IsNothing(DBVersion) Then lOldVersion = CLng(DBVersion)
                If transaction IsNot Nothing Then
                    cmd.Transaction = transaction
                End If
                cmd.CommandType = CommandType.Text
                ' TOP 1 reads one DBVersion, and that same value later picks the row to update.
                cmd.CommandText = "SELECT TOP 1 [DBVersion] FROM " & TBLINFO
                Dim result As Object = cmd.ExecuteScalar
                If IsDBNull(result) OrElse result Is Nothing Then 'nothing in table and createing info
                    Using cmdIns As DbCommand = connDB.CreateCommand()
                        If transaction IsNot Nothing Then
                            cmdIns.Transaction = transaction
                        End If
                        cmdIns.CommandType = CommandType.Text

                        Dim lstColumns As New List(Of String)
                        If lOldVersion = -1L Then lOldVersion = 0L
                        If IsNothing(LastWritten) Then LastWritten = Now
                        If IsNothing(LastChecked) Then LastChecked = Now
                        lstColumns.Add(lOldVersion.ToString)
                        lstColumns.Add($"'{FormatSQLDate(CDate(LastWritten))}'")
                        lstColumns.Add($"'{FormatSQLDate(CDate(LastChecked))}'")
                        ' This method always writes Sicherung as 0.
                        lstColumns.Add($"{0L}") ' Sicherung is meanless wo transaction
                        cmdIns.CommandText = $"INSERT INTO [{TBLINFO}] ([DBVersion], [LastWritten], [LastChecked], [Sicherung]) VALUES({String.Join(",", lstColumns)})"
                        cmdIns.ExecuteNonQuery()
                    End Using

                Else 'infoTable is filled

                    Using cmdUpdate As DbCommand = connDB.CreateCommand()
                        If transaction IsNot Nothing Then
                            cmdUpdate.Transaction = transaction
                        End If
                        cmdUpdate.CommandType = CommandType.Text
                        Dim lstColumnUpdates As New List(Of String)

                        If lOldVersion > -1L Then
                            lstColumnUpdates.Add($"[DBVersion]={lOldVersion}")
                        End If
                        If Not IsNothing(LastWritten) Then
                            lstColumnUpdates.Add($"[LastWritten]='{FormatSQLDate(CDate(LastWritten))}'")
                        End If

                        If Not IsNothing(LastChecked) Then
                            lstColumnUpdates.Add($"[LastChecked]='{FormatSQLDate(CDate(LastChecked))}'")
                        End If


                        ' Sicherung is reset only when no transaction was passed and a DBVersion
                        ' was given, so calls that just stamp LastWritten or LastChecked leave it
                        ' alone.
                        If (transaction Is Nothing) AndAlso (lOldVersion <> -1) Then 'only write new sicherung when DBversion or sicherung change
                            lstColumnUpdates.Add($"[Sicherung]={0L}") ' Sicherung is meanless wo transaction
                        End If
                        ' Example: with stored version 5 and only LastWritten supplied, this
                        ' becomes UPDATE [table] SET [LastWritten]='<formatted date>' WHERE
                        ' ([DBVersion]=5).
                        cmdUpdate.CommandText = $"UPDATE [{TBLINFO}] SET {String.Join(",", lstColumnUpdates)} WHERE ([DBVersion]={CInt(result)})"
                        cmdUpdate.ExecuteNonQuery()
                    End Using
                End If
            End Using
            Return True
        End Function

        ''' <summary>
        ''' Returns the date text that WriteInfoTable wraps in single quotes inside its SQL; each
        ''' provider picks a literal format its engine accepts.
        ''' </summary>
        Public MustOverride Function FormatSQLDate(ByVal [date] As Date) As String Implements IWDMSQLDataProvider.FormatSQLDate
        ''' <summary>
        ''' Supplies the value that MaskenListeChange compares with the stored last write time.
        ''' </summary>
        Public MustOverride Function GetLastWrite(ByVal dbfilename As String) As Date Implements IWDMSQLDataProvider.GetLastWrite
    End Class
End Class
