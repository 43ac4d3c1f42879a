Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Namespace Global.Selvolio.Data
    ''' <summary>
    ''' Administration of the SQL Server of the data pool: whether a database or table exists,
    ''' running a script (batches split at GO lines). The connection is that of the pool's server,
    ''' with SQL login or Windows login as the workstation is set.
    ''' </summary>
    Public Class MsSqlHelper
        Private ReadOnly _sqlAuthentication As Boolean

        Public Sub New(sqlAuthentication As Boolean)
            _sqlAuthentication = sqlAuthentication
        End Sub

        Private Function Connect(databaseName As String) As SqlConnection
            Dim builder As New SqlConnectionStringBuilder(Selvolio.Data.Entity.Legacy.LibFactory.GetSelvolioSqlConnectionString(Nothing, _sqlAuthentication, False))
            builder.InitialCatalog = If(databaseName, "master")
            Dim connection As New SqlConnection(builder.ConnectionString)
            connection.Open()
            Return connection
        End Function

        Public Function ExistsDatabase(databaseName As String) As Boolean
            Using connection = Connect("master"), command As New SqlCommand("SELECT COUNT(*) FROM sys.databases WHERE name = @name", connection)
                command.Parameters.AddWithValue("@name", databaseName)
                Return CInt(command.ExecuteScalar()) > 0
            End Using
        End Function

        Public Function ExistsTable(databaseName As String, table As String) As Boolean
            Using connection = Connect(databaseName), command As New SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @table", connection)
                command.Parameters.AddWithValue("@table", table)
                Return CInt(command.ExecuteScalar()) > 0
            End Using
        End Function

        Public Sub RunScript(scriptPath As String, databaseName As String)
            Dim script = System.IO.File.ReadAllText(scriptPath)
            Using connection = Connect(databaseName)
                For Each batch In Regex.Split(script, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If String.IsNullOrWhiteSpace(batch) Then Continue For
                    Using command As New SqlCommand(batch, connection)
                        command.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End Sub
    End Class

    Public Module DbContextExtensions
        ''' <summary>
        ''' Adds the entity; every commitCount entities (count counts from 0) the changes are saved.
        ''' </summary>
        <Runtime.CompilerServices.Extension()>
        Public Sub BulkInsert(Of T As Class)(context As System.Data.Entity.DbContext, entity As T, count As Integer, commitCount As Integer)
            context.Set(Of T)().Add(entity)
            If commitCount > 0 AndAlso (count + 1) Mod commitCount = 0 Then context.SaveChanges()
        End Sub
    End Module
End Namespace

Namespace Foko.IO.Db
    ''' <summary>
    ''' A script version row: the date it ran and its version number.
    ''' </summary>
    Friend Class q(Of TDate, TVersion)
        Public Property [Date] As TDate
        Public Property VersionNr As TVersion

        Public Sub New()
        End Sub

        Public Sub New(datum As TDate, versionNr As TVersion)
            Me.Date = datum
            Me.VersionNr = versionNr
        End Sub
    End Class
End Namespace
