''' <summary>
''' Schnittstelle zum Datenbankzugriff.
''' </summary>
Public Interface IDatabaseHandler
    ''' <summary>
    ''' Pairs with CloseConnection, which takes back the connection this returns.
    ''' </summary>
    Function CreateConnection() As IDbConnection
    Sub CloseConnection(ByVal connection As IDbConnection)

    ''' <summary>
    ''' Commands are bound to a connection; adapters and parameters are then built from such a
    ''' command.
    ''' </summary>
    Function CreateCommand(ByVal commandText As String, commandType As CommandType, ByVal connection As IDbConnection) As IDbCommand
    Function CreateAdapter(ByVal command As IDbCommand) As IDataAdapter
    Function CreateParameter(ByVal command As IDbCommand) As IDbDataParameter

End Interface
