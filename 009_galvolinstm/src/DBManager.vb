' Wraps one ADO.NET provider factory, chosen once by invariant name, so connections, commands,
' adapters and named parameters all come from the same provider. GetDataTable, Insert, Update and
' Delete open a connection of their own through GetDatabaseConnection and close it in a Finally
' block. The ...WithOpenConnection methods run on a connection and transaction that the caller
' opened and keeps. GetDataReader opens the connection itself but hands it back for the caller to
' close. Every command is built by the private Command helper, which attaches the transaction and
' the parameters.
Imports System.Data.Common

''' <summary>
''' Database access over an ADO.NET provider named by its invariant name (System.Data.SqlClient, System.Data.OleDb):
''' readers, tables and commands with parameters, on a connection of its own or on one the caller holds open.
''' </summary>
Public Class DBManager
    Implements IDatabaseHandler

    ''' <summary>
    ''' Set once in the constructor and never Nothing afterwards, because GetFactory throws when the
    ''' invariant name is not registered.
    ''' </summary>
    Private ReadOnly _factory As DbProviderFactory

    Public ReadOnly Property Name As String
    Public ReadOnly Property ConnectionString As String

    Public Sub New(name As String, connectionString As String, providerName As String)
        Me.Name = name
        Me.ConnectionString = connectionString
        _factory = DbProviderFactories.GetFactory(providerName)
    End Sub

    ''' <summary>
    ''' Returns the connection unopened; only GetDatabaseConnection opens it.
    ''' </summary>
    Public Function CreateConnection() As IDbConnection Implements IDatabaseHandler.CreateConnection
        Dim con As DbConnection = _factory.CreateConnection()
        con.ConnectionString = ConnectionString
        Return con
    End Function

    ''' <summary>A new connection, opened.</summary>
    Public Function GetDatabaseConnection() As IDbConnection
        Dim con As IDbConnection = CreateConnection()
        con.Open()
        Return con
    End Function

    Public Sub CloseConnection(connection As IDbConnection) Implements IDatabaseHandler.CloseConnection
        ' Does nothing for Nothing or an already closed connection, so calling it more than once
        ' is harmless.
        If connection IsNot Nothing AndAlso connection.State <> ConnectionState.Closed Then connection.Close()
    End Sub

    Public Function CreateCommand(commandText As String, commandType As CommandType, connection As IDbConnection) As IDbCommand Implements IDatabaseHandler.CreateCommand
        Dim cmd As IDbCommand = connection.CreateCommand()
        cmd.CommandText = commandText
        cmd.CommandType = commandType
        Return cmd
    End Function

    Public Function CreateAdapter(command As IDbCommand) As IDataAdapter Implements IDatabaseHandler.CreateAdapter
        Dim a As DbDataAdapter = _factory.CreateDataAdapter()
        ' The cast throws InvalidCastException for a command that is not a DbCommand; commands
        ' built on a connection from CreateConnection pass.
        a.SelectCommand = DirectCast(command, DbCommand)
        Return a
    End Function

    Public Function CreateParameter(command As IDbCommand) As IDbDataParameter Implements IDatabaseHandler.CreateParameter
        Return command.CreateParameter()
    End Function

    Public Function CreateParameter(name As String, value As Object, type As DbType, Optional direction As ParameterDirection = ParameterDirection.Input) As IDbDataParameter
        Dim p As DbParameter = _factory.CreateParameter()
        p.ParameterName = name
        p.DbType = type
        p.Direction = direction
        ' Nothing becomes DBNull.Value, so the provider sends SQL NULL; CreateParameter("@Nr",
        ' Nothing, DbType.String) yields a parameter whose Value is DBNull.
        p.Value = If(value, DBNull.Value)
        Return p
    End Function

    ''' <summary>
    ''' The transaction is set only when one is given, and parameters are added in array order; a
    ''' Nothing array gives a command without parameters.
    ''' </summary>
    Private Function Command(sql As String, commandType As CommandType, parameters As IDbDataParameter(), connection As IDbConnection, Optional transaction As IDbTransaction = Nothing) As IDbCommand
        Dim cmd As IDbCommand = CreateCommand(sql, commandType, connection)
        If transaction IsNot Nothing Then cmd.Transaction = transaction
        If parameters IsNot Nothing Then
            For Each p As IDbDataParameter In parameters
                cmd.Parameters.Add(p)
            Next
        End If
        Return cmd
    End Function

    ''' <summary>Opens a connection (handed back in connection, for CloseConnection) and reads.</summary>
    Public Function GetDataReader(sql As String, commandType As CommandType, parameters As IDbDataParameter(), ByRef connection As IDbConnection) As DbDataReader
        ' Closing the reader leaves this connection open, so the caller must pass the ByRef
        ' connection to CloseConnection after reading. If ExecuteReader throws, connection has
        ' already been assigned and can still be closed.
        connection = GetDatabaseConnection()
        Return DirectCast(Command(sql, commandType, parameters, connection).ExecuteReader(), DbDataReader)
    End Function

    Public Function GetDataTable(sql As String, commandType As CommandType, parameters As IDbDataParameter()) As DataTable
        Dim con As IDbConnection = GetDatabaseConnection()
        Try
            Dim t As New DataTable
            ' The Using closes the reader before the Finally closes the connection; Load has read
            ' every row by then, so the returned table stays usable.
            Using r As IDataReader = Command(sql, commandType, parameters, con).ExecuteReader()
                t.Load(r)
            End Using
            Return t
        Finally
            CloseConnection(con)
        End Try
    End Function

    Private Function Execute(sql As String, commandType As CommandType, parameters As IDbDataParameter()) As Integer
        Dim con As IDbConnection = GetDatabaseConnection()
        Try
            ' Returns the number of rows the statement changed; each call has its own connection
            ' and no transaction, so two calls are not atomic together.
            Return Command(sql, commandType, parameters, con).ExecuteNonQuery()
        Finally
            CloseConnection(con)
        End Try
    End Function

    ''' <summary>
    ''' Insert, Update and Delete all go through Execute and differ only in name; the sql text
    ''' decides what is done.
    ''' </summary>
    Public Function Insert(sql As String, Optional commandType As CommandType = CommandType.Text, Optional parameters As IDbDataParameter() = Nothing) As Integer
        Return Execute(sql, commandType, parameters)
    End Function

    Public Function Update(sql As String, Optional commandType As CommandType = CommandType.Text, Optional parameters As IDbDataParameter() = Nothing) As Integer
        Return Execute(sql, commandType, parameters)
    End Function

    Public Function Delete(sql As String, Optional commandType As CommandType = CommandType.Text, Optional parameters As IDbDataParameter() = Nothing) As Integer
        Return Execute(sql, commandType, parameters)
    End Function

    Public Function InsertWithOpenConnection(connection As IDbConnection, transaction As IDbTransaction, sql As String, commandType As CommandType, parameters As IDbDataParameter()) As Integer
        ' The connection must already be open and stays open; the transaction may be Nothing,
        ' otherwise it must be one begun on this connection, and all calls sharing it commit or
        ' roll back together.
        Return Command(sql, commandType, parameters, connection, transaction).ExecuteNonQuery()
    End Function

    Public Function UpdateWithOpenConnection(connection As IDbConnection, transaction As IDbTransaction, sql As String, commandType As CommandType, parameters As IDbDataParameter()) As Integer
        Return Command(sql, commandType, parameters, connection, transaction).ExecuteNonQuery()
    End Function

    Public Function DeleteWithOpenConnection(connection As IDbConnection, transaction As IDbTransaction, sql As String, commandType As CommandType, parameters As IDbDataParameter()) As Integer
        Return Command(sql, commandType, parameters, connection, transaction).ExecuteNonQuery()
    End Function
End Class
