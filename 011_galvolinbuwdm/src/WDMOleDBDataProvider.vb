' Implements the data provider for Jet files: one root file per program mode plus one file per
' pool, optionally per Aktenjahrgang, all under the pool path. Asking for a connection string
' records which file it points at, so the next GetConnection can run a once-a-day compression
' check on that file. DoCommand runs each change on both the root and the pool file in two
' transactions. It stamps both info tables before committing.
Imports System.Data.Common
Imports galvolin.common.ramain
Partial Public Class WDMClass

    Friend Class WDMOleDBDataProvider
        Inherits WDMDataProviderBase

        ''' <summary>
        ''' Pending target for the next GetConnection: -1 means none, 0 the root file, a positive
        ''' value a pool. ConnectionString and GetPoolConnectionString set it and GetConnection
        ''' resets it, so fetch the connection string right before GetConnection.
        ''' </summary>
        Private _lastPoolIDSet As Integer = -1
        Private ReadOnly _ProgMode2Kennzeichen As String
        Private ReadOnly _DbProviderFactory As DbProviderFactory
        Private ReadOnly _ConnectionString As String
        Private ReadOnly RootDBName As String
        Public Sub New(ByVal progMode2Kennzeichen As String, ByVal tracer As clsTraceNet)
            MyBase.New(tracer)
            _ProgMode2Kennzeichen = progMode2Kennzeichen
            _DbProviderFactory = DbProviderFactories.GetFactory("System.Data.OleDb")
            ' With Kennzeichen AB this gives <sPoolPath>\IMS\MDB\ABWDM.MDB.
            RootDBName = RARuntime.Instance.RAPlatz.sPoolPath & "\IMS\MDB\" & progMode2Kennzeichen & "WDM.MDB"
            _ConnectionString = $"Provider={JETPROVIDER};Data Source={RootDBName};Jet OLEDB:Database Password={PWD};"
        End Sub
        Public Overrides ReadOnly Property DBProviderFactory As DbProviderFactory
            Get
                Return _DbProviderFactory
            End Get
        End Property
        Public Overrides ReadOnly Property TBLMASKEN As String
            Get
                Return "_tblMasken"
            End Get
        End Property
        Public Overrides ReadOnly Property TBLPOOL As String
            Get
                Return "_tblPools"
            End Get
        End Property


        Public Overrides ReadOnly Property TBLDATEN As String
            Get
                Return "_tblDaten"
            End Get
        End Property

        Public Overrides ReadOnly Property TBLVARS As String
            Get
                Return "_tblVars"
            End Get
        End Property

        Public Overrides ReadOnly Property TBLINFO As String
            Get
                Return "_tblInfo"
            End Get
        End Property

        Public Overrides ReadOnly Property ProgMode2Kennzeichen As String
            Get
                Return _ProgMode2Kennzeichen
            End Get
        End Property

        Public Overrides ReadOnly Property ConnectionString As String
            Get
                ' Reading this property has a side effect: it schedules the compression check on
                ' the root file for the next GetConnection.
                _lastPoolIDSet = 0
                Return _ConnectionString
            End Get
        End Property

        Public Overrides ReadOnly Property SelectIdentityCommandString As String
            Get
                ' @@IDENTITY returns the last key generated on this connection, so DoCommand reads
                ' it straight after the insert on the same connection and transaction.
                Return "SELECT @@IDENTITY"
            End Get
        End Property


        Public Overrides Function GetPoolConnectionString(ByVal poolid As Integer) As String
            Dim sPoolDBName As String
            ' Schedules the compression check on this pool's file for the next GetConnection.
            _lastPoolIDSet = poolid
            sPoolDBName = Me.PoolDBName(poolid)
            Return $"Provider={JETPROVIDER};Data Source={sPoolDBName};Jet OLEDB:Database Password={PWD};"
        End Function

        Public Overrides Function GetPoolConnectionString(ByVal poolId As Integer, ByVal AktenJahrgang As Integer) As String
            Dim sPoolDBName As String
            _lastPoolIDSet = poolId
            sPoolDBName = Me.PoolDBName(poolId, AktenJahrgang)
            Return $"Provider={WDMClass.JETPROVIDER};Data Source={sPoolDBName};Jet OLEDB:Database Password={PWD};"
        End Function
        ''' <summary>
        ''' Unlike the other two, this leaves _lastPoolIDSet untouched.
        ''' </summary>
        Public Overrides Function GetPoolConnectionStringFromDBName(ByVal DBName As String) As String
            Return $"Provider={JETPROVIDER};Data Source={DBName};Jet OLEDB:Database Password={PWD};"
        End Function

        ''' <summary>
        ''' Runs Cmd twice, first on the root file and then on the pool file, in two transactions
        ''' committed pool first. The result is the new identity only when bGetNewID is set and the
        ''' root run changed exactly one row. In every other case it is 0, not a row count. A
        ''' connection already set on Cmd is used and left open; otherwise one is opened here and
        ''' closed.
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
                ' Both compression checks run before any transaction starts, because CompressCheck
                ' may close and reopen the connection.
                CompressCheck(connDB)
                Using connPool = GetConnection(GetPoolConnectionString(lPoolId))
                    CompressCheck(connPool, lPoolId)
                    Using dbTransaction = connDB.BeginTransaction()
                        Using poolTransaction = connPool.BeginTransaction()

                            Cmd.Connection = connDB
                            Cmd.Transaction = dbTransaction
                            lNumRowsUpdated = Cmd.ExecuteNonQuery


                            If (lNumRowsUpdated = 1) And bGetNewID Then
                                Using cmdIdentity As DbCommand = Cmd.Connection.CreateCommand
                                    cmdIdentity.CommandType = CommandType.Text
                                    cmdIdentity.CommandText = Me.SelectIdentityCommandString
                                    cmdIdentity.Transaction = dbTransaction
                                    lNumRowsUpdated = CInt(cmdIdentity.ExecuteScalar)
                                End Using
                            Else
                                ' Without a new ID the row count is dropped, so callers get 0 even
                                ' after a successful update.
                                lNumRowsUpdated = 0
                            End If

                            ' The transaction is cleared before the connection is switched, since
                            ' a command's transaction has to belong to its connection. Afterwards
                            ' Cmd still points at the pool connection, which the Using block
                            ' disposes.
                            Cmd.Transaction = Nothing
                            Cmd.Connection = connPool
                            Cmd.Transaction = poolTransaction
                            Cmd.ExecuteNonQuery()

                            ' Both info tables get a LastWritten stamp inside their own
                            ' transactions, so the stamps persist only if the commits below
                            ' happen.
                            WriteInfoTable(connPool, poolTransaction, LastWritten:=Now)
                            WriteInfoTable(connDB, dbTransaction, LastWritten:=Now)
                            poolTransaction.Commit()
                            dbTransaction.Commit()
                        End Using
                    End Using
                End Using
            Finally
                If newDb Then connDB.Close()
            End Try
            Return lNumRowsUpdated
        End Function

        ''' <summary>
        ''' Runs at most once a day per file. When the stored LastChecked lies before today, it
        ''' closes the connection and calls CompressWithCheck for the root file (lPoolId 0 or less)
        ''' or for the pool file. The connection is reopened in Finally even if that call throws. An
        ''' empty or unreadable info table leaves loLast at Date.MaxValue, so no check happens.
        ''' </summary>
        Private Sub CompressCheck(ByVal connDB As DbConnection, Optional ByVal lPoolId As Integer = 0)
            Dim loLast As Date = Date.MaxValue
            ReadInfoTable(connDB, , , loLast)
            If loLast < Today Then
                connDB.Close()
                Dim Compressed As Boolean = False
                Try

                    Dim schicht As String = If(lPoolId <= 0, RootDBName, PoolDBName(lPoolId))
                    Compressed = CompressWithCheck(schicht)

                Catch ex As Exception
                    _Tracer.LogErr(ex)
                Finally
                    connDB.Open()
                    'Kein last check eingetragen
                    If Not Compressed Then
                        ' When compression did not happen or failed, LastChecked is set to now so
                        ' the check is skipped for the rest of the day; after a successful
                        ' compression nothing is written here.
                        WriteInfoTable(connDB, Nothing, LastChecked:=Now)
                    End If
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Opens through the base class, then runs the compression check for the file the last
        ''' connection-string call pointed at. It clears the marker so that a second GetConnection
        ''' does not repeat the check.
        ''' </summary>
        Public Overrides Function GetConnection(ByVal sConnectionString As String, Optional withMessage As Boolean = False) As DbConnection
            Dim connDB As DbConnection = MyBase.GetConnection(sConnectionString, withMessage)
            If _lastPoolIDSet >= 0 Then
                Me.CompressCheck(connDB, _lastPoolIDSet)
            End If
            _lastPoolIDSet = -1
            Return connDB
        End Function

        Public Overrides Function FormatSQLDate(ByVal [date] As Date) As String
            ' Year, month and day separated by slashes, followed by 24-hour time; WriteInfoTable
            ' wraps the result in single quotes.
            Return [date].ToString("yyyy/MM/dd HH:mm:ss")
        End Function
        ''' <summary>
        ''' Reads every row of the info table and leaves the last row's values in the ByRef
        ''' arguments. They are value types, so IsNothing is never True and each one is assigned.
        ''' Returns False when the table is empty or the query fails; a failure also sets DBVersion
        ''' to 0.
        ''' </summary>
        Private Function ReadInfoTable(ByVal connDB As DbConnection, Optional ByRef DBVersion As Integer = Nothing, Optional ByRef LastWritten As Date = Nothing, Optional ByRef LastChecked As Date = Nothing) As Boolean
            Dim bInfo As Boolean = False
            Using cmd = connDB.CreateCommand
                Try
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = "SELECT * FROM " & TBLINFO

                    Using reader As DbDataReader = cmd.ExecuteReader

                        If reader.HasRows Then
                            While reader.Read()
                                If Not IsNothing(DBVersion) Then DBVersion = CInt(reader("DBVersion"))
                                If Not IsNothing(LastWritten) Then LastWritten = CType(reader("LastWritten"), Date)
                                If Not IsNothing(LastChecked) Then LastChecked = CType(reader("LastChecked"), Date)
                            End While
                            bInfo = True
                        End If
                    End Using
                Catch ex As Exception
                    If Not IsNothing(DBVersion) Then DBVersion = 0
                End Try
            End Using
            Return bInfo
        End Function

        ''' <summary>
        ''' Pool 3 with Kennzeichen AB gives &lt;sPoolPath&gt;\IMS\MDB\AB\AB3.MDB. With an
        ''' Aktenjahrgang J of at least MINJAHRGANG it gives ...\AB\AB3-J.MDB.
        ''' </summary>
        Private Function PoolDBName(ByVal poolid As Integer, Optional ByVal AktenJahrgang As Integer = 0) As String
            Dim sPoolDBName As String

            If AktenJahrgang >= MINJAHRGANG Then
                sPoolDBName = RARuntime.Instance.RAPlatz.sPoolPath & "\IMS\MDB\" & Me.ProgMode2Kennzeichen & "\" & Me.ProgMode2Kennzeichen & CStr(poolid) & "-" & CStr(AktenJahrgang) & ".MDB"
            Else
                sPoolDBName = RARuntime.Instance.RAPlatz.sPoolPath & "\IMS\MDB\" & Me.ProgMode2Kennzeichen & "\" & Me.ProgMode2Kennzeichen & CStr(poolid) & ".MDB"
            End If

            Return sPoolDBName
        End Function

        Public Overrides Function GetLastWrite(ByVal dbfilename As String) As Date
            ' Uses the file's last modification time, so MaskenListeChange sees any write to the
            ' root file.
            Return FileSystem.FileDateTime(dbfilename)
        End Function
    End Class


End Class
