' Writes a protocol entry as one row into SQL Server and creates the protocol table from a script
' when it is missing. Derived classes supply the connection strings, script name, table name,
' insert text and parameters. Write fills in a missing time and user, then checks
' information_schema. If the table is missing, it runs the script over the second connection
' before inserting. Failures during the database work are caught and logged instead of reaching
' the caller.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports SQLCOLLN = System.Data.SqlClient

Friend MustInherit Class SQLEntryWriterBase(Of T As {ProtocolEntry})
    Implements IProtocolWriter(Of T)
    Private _getCurrentRaUserNr As Func(Of Integer)
    Private _currentTimeGetter As Func(Of DateTime)
    Friend MustOverride Function GetConnectionString() As String
    Friend MustOverride Function GetConnectionStringRA() As String
    Friend MustOverride Function GetScriptName() As String
    Friend MustOverride Function GetProtocolTableName() As String
    Friend MustOverride Function GetInsertCommand(entry As T) As String

    ''' <summary>
    ''' By default no parameters are added, so a derived class whose insert uses @-placeholders must
    ''' override this.
    ''' </summary>
    Friend Overridable Sub AddInsertParameters(command As SQLCOLLN.SqlCommand, entry As T)
    End Sub

    Public Sub New(getCurrentRaUserNr As Func(Of Integer), Optional currentTimeGetter As Func(Of DateTime) = Nothing)
        ' Without a user getter the user number becomes -1, and without a time getter it becomes
        ' the local current time.
        Me._getCurrentRaUserNr = If(getCurrentRaUserNr, Function() -1)
        Me._currentTimeGetter = If(currentTimeGetter, Function() Date.Now)
    End Sub

    Public Overridable Sub Write(entry As T) Implements IProtocolWriter(Of T).Write
        PrepareEntryForWrite(entry)
        Try ' nichts kaputt machen im Rest des Programms, wenn wir das Syslog nicht zu Laufen bekommen.
            Using sqlConnection As New SQLCOLLN.SqlConnection(GetConnectionString())
                sqlConnection.Open()
                Using myCommand As New SQLCOLLN.SqlCommand
                    myCommand.Connection = sqlConnection
                    myCommand.CommandText = "select * from information_schema.tables where table_name = '" & GetProtocolTableName() & "'"

                    ' ExecuteScalar returns Nothing when the query finds no row, which means the
                    ' table does not exist yet.
                    If myCommand.ExecuteScalar() Is Nothing Then
                        Using sqlConnectionRA As New SQLCOLLN.SqlConnection(GetConnectionStringRA())
                            sqlConnectionRA.Open()
                            Dim SR As New StreamReader(RARuntime.Instance.RAPlatz.sNetRAPath & "\winexe\SQL_SCR\SELVOLIO\" & GetScriptName(), System.Text.Encoding.Default)
                            Dim sqlStmt As New StringBuilder(SR.ReadToEnd())
                            SR.Close()
                            ' When the pool and data paths differ (compared case-insensitively),
                            ' the script's USE target is switched to the pool database.
                            If RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() <> RARuntime.Instance.RAPlatz.sDatPath.ToUpper() Then
                                sqlStmt = sqlStmt.Replace("USE SELVOLIO", "USE SELVOLIO_" & RARuntime.Instance.RAPlatz.sSQLPoolName)
                            End If
                            ' Splits at lines that start with GO, optionally after spaces, tabs or
                            ' commas, because SqlCommand cannot run GO batch separators.
                            Dim sqlSplit() As String = Regex.Split(sqlStmt.ToString(), "^[ ,\t]{0,}GO", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                            Dim ii As Integer
                            For ii = 0 To sqlSplit.Length - 1
                                Dim sqlSplitString As String
                                sqlSplitString = sqlSplit(ii)
                                Using sqlCommand As New SQLCOLLN.SqlCommand(sqlSplitString, sqlConnectionRA)
                                    sqlCommand.ExecuteNonQuery()
                                End Using
                            Next ii

                        End Using
                    End If

                    ' Reuses the open command, with the insert text and parameters replacing the
                    ' table-existence query.
                    myCommand.CommandText = GetInsertCommand(entry)
                    AddInsertParameters(myCommand, entry)
                    myCommand.ExecuteNonQuery()

                End Using
            End Using
        Catch ex As Exception
            'Fehlerbehandlung
            RAclsPublic.Instance?.TryMonitorInLogFile("SQLEntryWriterBase.Write", ex.ToString())
        End Try
    End Sub
    Private Sub PrepareEntryForWrite(entry As T)
        ' This changes the caller's entry object, so its time and user number stay filled in after
        ' the write.
        If entry.DateTime = DateTime.MinValue Then entry.DateTime = _currentTimeGetter()
        If entry.UserNr = 0 Then entry.UserNr = _getCurrentRaUserNr()
    End Sub
End Class
