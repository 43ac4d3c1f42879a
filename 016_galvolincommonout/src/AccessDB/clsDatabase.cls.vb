' Provides shared OleDb helpers for Access database files: a connection for a file, a query read
' into a DataTable, a changed DataTable written back, single statements, and a table's schema.
' GetRecords hands back through its ByRef parameter the command it built. UpdateRecords uses that
' command as the select command from which a command builder derives the insert, update and delete
' statements. When a key field is given, UpdateRecords parks its name in shared state for the
' RowUpdated handler. Failures are traced and reported as Nothing, -1 or False rather than thrown.
Imports galvolin.common.contracts
Imports System.Data.Common
Imports System.Data.OleDb

Imports galvolin.common.xptrace

Namespace AccessDB


  Public Class clsDatabase
#Region "Member-Variablen"
    ''' <summary>
    ''' Key column name read by AfterRowUpdating; it is set only while one UpdateRecords call runs
    ''' its Update, and it is the same variable for every caller of the class.
    ''' </summary>
    Private Shared sKeyField As String = Nothing
    Private Shared oXPTrace As xptrace.XPTrace = New xptrace.XPTrace("Out.clsDatabase", XPtraceAssemblyDebug.OUTPUT)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Protected, so the class is used through its Shared members or from a derived class.
    ''' </summary>
    Protected Sub New()
      MyBase.New()
    End Sub
#End Region

#Region "Access-Funktions"
    ''' <summary>
    ''' Returns a configured but unopened connection, or Nothing when sDBPfad is Nothing or the
    ''' factory or connection cannot be created. Fill and Update open and close a closed connection
    ''' themselves, and the Execute functions do the same, so the caller need not open it.
    ''' </summary>
    Public Shared Function OpenAccessDB(ByVal sDBPfad As String) As DbConnection

      Dim oConn As DbConnection = Nothing
      Dim oConnection As DbConnection = Nothing

      If oXPTrace.RADebugFlag(XPtraceSysDebug.TRACEIN) Then oXPTrace.Monitor("OpenAccessDB", Nothing, sDBPfad)

      Try
        If (Not (sDBPfad Is Nothing)) Then
          Dim factory As DbProviderFactory = DbProviderFactories.GetFactory("System.Data.OleDb")
          If (Not (factory Is Nothing)) Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("OpenAccessDB", "Factory OK", factory.ToString)
            oConnection = factory.CreateConnection()
            If Not (oConnection Is Nothing) Then
              ' The provider follows process bitness: a 64-bit process gets ACE 12.0 and a 32-bit
              ' process gets Jet 4.0, so the same path works in either host.
              If Environment.Is64BitProcess Then
                oConnection.ConnectionString = "provider=Microsoft.ACE.OLEDB.12.0; Data Source=" + sDBPfad
              Else
                oConnection.ConnectionString = "provider=Microsoft.Jet.OLEDB.4.0; Data Source=" + sDBPfad
              End If
              oConn = oConnection
            End If
          End If
        Else
          If oXPTrace.RADebugFlag Then oXPTrace.Monitor("OpenAccessDB", "kein DB-Pfad")
        End If
      Catch
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("OpenAccessDB",
                                        Err.Number.ToString,
                                        Err.Description)
      End Try
      If oXPTrace.RADebugFlag(XPtraceSysDebug.TRACEOUT) Then oXPTrace.Monitor("OpenAccessDB",
                                        IIf(oConn Is Nothing, CObj("Fehler"), CObj("OK")).ToString)

      Return oConn

    End Function

    Private Shared Function GetDBAdapter() As DbDataAdapter
      Dim oDBAdapter As DbDataAdapter = Nothing
      Dim oFactory As DbProviderFactory = DbProviderFactories.GetFactory("System.Data.OleDb")
      If (Not (oFactory Is Nothing)) Then
        oDBAdapter = oFactory.CreateDataAdapter
      End If
      Return oDBAdapter

    End Function

    ''' <summary>
    ''' Returns the filled table, or Nothing if the factory, adapter or connection is missing or the
    ''' query throws. Once the command is created, it is returned through oCommand even when Fill
    ''' failed, so it can serve as UpdateRecords' select command.
    ''' </summary>
    Public Shared Function GetRecords(ByVal oConn As DbConnection, ByVal sSQL As String, Optional ByRef oCommand As DbCommand = Nothing) As DataTable
      Dim oDataTable As DataTable = Nothing
      Dim oCmnd As DbCommand = Nothing
      Dim oDBAdapter As DbDataAdapter = Nothing
      Dim oFactory As DbProviderFactory
      Dim oRecords As DataTable = New DataTable

      If oXPTrace.RADebugFlag(XPtraceSysDebug.TRACEIN) Then oXPTrace.Monitor("GetRecords", Nothing, sSQL)
      Try

        oFactory = DbProviderFactories.GetFactory("System.Data.OleDb")
        If Not (oFactory Is Nothing) Then
          oDBAdapter = oFactory.CreateDataAdapter
          If Not (oDBAdapter Is Nothing) Then
            If Not (oConn Is Nothing) Then
              oCmnd = oConn.CreateCommand
              oCmnd.CommandText = sSQL
              oDBAdapter.SelectCommand = oCmnd
              oDBAdapter.Fill(oRecords)
              oDataTable = oRecords
            Else
              If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetRecords", "Kein Command")
            End If
          Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetRecords", "kein DBAdaper")
          End If
        Else
          If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetRecords", "Keine Factory")
        End If
      Catch
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetRecords",
                                        "Fehler",
                                        Err.Description)

      End Try


      ' Only the adapter is disposed; the command is returned to the caller, who then owns it.
      If Not oDBAdapter Is Nothing Then oDBAdapter.Dispose()
      If Not (oCmnd Is Nothing) Then oCommand = oCmnd

      If oXPTrace.RADebugFlag(XPtraceSysDebug.TRACEOUT) Then oXPTrace.Monitor("GetRecords",
                                        IIf(oDataTable Is Nothing, CObj("Fehler"), CObj("OK")).ToString)

      Return oDataTable

    End Function

    ''' <summary>
    ''' Returns the number of rows Update affected, or -1 if a prerequisite is missing or an
    ''' exception occurred. With sFieldKey, new identity values are copied into that column of each
    ''' inserted row.
    ''' </summary>
    Public Shared Function UpdateRecords(ByVal oConn As DbConnection, ByVal oSelectCmd As DbCommand, ByVal oRecords As DataTable, Optional ByVal sFieldKey As String = Nothing) As Integer

      Dim iRecords As Integer = -1

      Dim oFactory As DbProviderFactory
      Dim oDBAdapter As DbDataAdapter = Nothing
      Dim oDBBuilder As DbCommandBuilder = Nothing

      'falls ein Schlüsselfeld benötigt wird:
      Try
        If Not (oSelectCmd Is Nothing) Then
          oFactory = DbProviderFactories.GetFactory("System.Data.OleDb")
          If Not (oFactory Is Nothing) Then
            oDBAdapter = oFactory.CreateDataAdapter
            If Not (oDBAdapter Is Nothing) Then
              oDBAdapter.SelectCommand = oSelectCmd
              oDBBuilder = oFactory.CreateCommandBuilder
              If Not (oDBBuilder Is Nothing) Then
                oDBBuilder.DataAdapter = oDBAdapter
                ' The RowUpdated hook exists only on OleDbDataAdapter, so key handling is skipped
                ' for other adapter types. sKeyField must be set before Update because the handler
                ' reads it for each row.
                If Not (sFieldKey Is Nothing) AndAlso oDBAdapter.GetType Is GetType(OleDbDataAdapter) Then
                  AddHandler CType(oDBAdapter, OleDbDataAdapter).RowUpdated, AddressOf AfterRowUpdating
                  sKeyField = sFieldKey
                End If
                iRecords = oDBAdapter.Update(oRecords)

                If Not (sFieldKey Is Nothing) AndAlso oDBAdapter.GetType Is GetType(OleDbDataAdapter) Then
                  RemoveHandler CType(oDBAdapter, OleDbDataAdapter).RowUpdated, AddressOf AfterRowUpdating
                  sKeyField = Nothing
                End If

              Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("UpdateRecords", "kein CommandBuilder")
              End If
            Else
              If oXPTrace.RADebugFlag Then oXPTrace.Monitor("UpdateRecords", "kein DBAdapter")
            End If

          Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("UpdateRecords", "keine Factory")
          End If
        Else
          If oXPTrace.RADebugFlag Then oXPTrace.Monitor("UpdateRecords", "Kein Command")
        End If

      Catch ex As Exception
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("UpdateRecords",
                                        "Fehler",
                                        Err.Description)

      End Try


      If Not oDBBuilder Is Nothing Then oDBBuilder.Dispose()
      If Not oDBAdapter Is Nothing Then oDBAdapter.Dispose()


      Return iRecords
    End Function


    ''' <summary>
    ''' Retrieving the Identity-Value
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Shared Sub AfterRowUpdating(ByVal sender As Object, ByVal e As OleDbRowUpdatedEventArgs)
      Dim oValue As Object
      Dim sCommandTextHold As String = Nothing
      Dim iCommandTypeHold As CommandType

      ' Only inserts create identity values. The insert command itself is reused for SELECT
      ' @@IDENTITY, so the query runs on the same connection, where @@IDENTITY reports the last
      ' generated identity. Text and type are restored in Finally so the adapter's command is
      ' intact for the next row.
      If e.StatementType = StatementType.Insert Then

        Try

          If Not (sKeyField Is Nothing) Then

            'Holt die Identity
            sCommandTextHold = e.Command.CommandText
            iCommandTypeHold = e.Command.CommandType
            e.Command.CommandText = "SELECT @@IDENTITY"
            e.Command.CommandType = CommandType.Text
            oValue = e.Command.ExecuteScalar
            If (Not (oValue Is Nothing)) Then
              e.Row.Item(sKeyField) = oValue
            End If

          End If
        Catch ex As Exception
          If oXPTrace.RADebugFlag Then oXPTrace.Monitor("AfterRowUpdating", "Fehler", ex.Message, ex.StackTrace)

        Finally
          e.Command.CommandType = iCommandTypeHold
          e.Command.CommandText = sCommandTextHold
        End Try
      End If

    End Sub

    ''' <summary>
    ''' Returns False when database is Nothing or the statement throws. The connection is opened
    ''' only if it was closed or broken, and then it is closed again, so a caller that keeps it open
    ''' still finds it open.
    ''' </summary>
    Public Shared Function ExecuteStatement(ByVal Statement As String, ByVal database As DbConnection) As Boolean
      Dim oCmnd As DbCommand = Nothing
      Dim UpdOK As Boolean = True
      Dim bNeedClose As Boolean = False

      If Not database Is Nothing Then
        Try
          oCmnd = database.CreateCommand
          oCmnd.CommandText = Statement
          If database.State = ConnectionState.Closed Or database.State = ConnectionState.Broken Then
            database.Open()
            bNeedClose = True
          End If
          oCmnd.ExecuteNonQuery()
        Catch Ex As Exception
          UpdOK = False
        End Try

        If bNeedClose Then database.Close()

      Else
        UpdOK = False
      End If

      If Not (oCmnd Is Nothing) Then oCmnd.Dispose()

      Return UpdOK
    End Function

    ''' <summary>
    ''' Uses the same opening rule as ExecuteStatement and returns the first column of the first
    ''' row. Nothing stands for a missing connection, a failure or an empty result, which callers
    ''' cannot tell apart.
    ''' </summary>
    Public Shared Function ExecuteStatementWithResult(ByVal Statement As String, ByVal database As DbConnection) As Object
      Dim oCmnd As DbCommand = Nothing
      Dim vResult As Object = Nothing
      Dim bNeedClose As Boolean = False

      If Not database Is Nothing Then
        Try
          oCmnd = database.CreateCommand

          oCmnd.CommandText = Statement
          If database.State = ConnectionState.Closed Or database.State = ConnectionState.Broken Then
            database.Open()
            bNeedClose = True
          End If
          vResult = oCmnd.ExecuteScalar()

        Catch Ex As Exception
          vResult = Nothing
        End Try
        If bNeedClose Then database.Close()
      Else
        vResult = Nothing
      End If

      If Not (oCmnd Is Nothing) Then oCmnd.Dispose()

      Return vResult
    End Function


    ''' <summary>
    ''' Returns an empty DataTable with the columns and primary key of table sTable. TableDirect
    ''' makes the command text a table name, and AddWithKey adds key information. Nothing comes back
    ''' only when oDatabase is Nothing; after an exception, the table is returned as far as it got.
    ''' </summary>
    Public Shared Function GetTableStructure(ByVal sTable As String, ByVal oDatabase As DbConnection) As DataTable

      Dim oTableStructure As DataTable = New DataTable
      Dim oCmnd As DbCommand
      Dim oDBAdapter As DbDataAdapter = Nothing

      Try
        If Not oDatabase Is Nothing Then
          oCmnd = oDatabase.CreateCommand
          oCmnd.CommandText = sTable
          oCmnd.CommandType = CommandType.TableDirect
          oDBAdapter = GetDBAdapter()
          oDBAdapter.SelectCommand = oCmnd
          oDBAdapter.MissingMappingAction = MissingMappingAction.Passthrough
          oDBAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
          oDBAdapter.FillSchema(oTableStructure, SchemaType.Source)

        Else
          oTableStructure.Dispose()
          oTableStructure = Nothing
        End If
      Catch ex As Exception
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("GetTableStructure", "Fehler", ex.Message, ex.StackTrace)
      End Try

      If Not oDBAdapter Is Nothing Then oDBAdapter.Dispose()

      Return oTableStructure
    End Function

#End Region

  End Class
End Namespace
