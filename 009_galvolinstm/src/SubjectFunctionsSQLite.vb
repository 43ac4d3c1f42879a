' Reads, replaces and deletes up to three subject lines per case file, sub-file and party, stored
' in one SQLite database per case-file year in a "be" folder under the pool path. The constructor
' fixes that folder and registers the SQLite provider so DbProviderFactories can resolve it.
' OpenConnection then opens or creates betreff_<year>.sqlite3 and builds the Betreffs table from a
' script when it is missing. The read, write and delete methods use only the connection held in
' _DatabaseConnection, so OpenConnection must succeed first, and CloseConnection ends the session.
' Failures are traced and reported through return values, not thrown.
Imports System.Configuration
Imports System.Text
Imports System.IO
Imports System.Data.Common
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports System.Runtime.InteropServices
Public Class SubjectFunctionsSQLite
  ''' <summary>
  ''' Shared by all data methods, set by OpenConnection and closed by CloseConnection. Each data
  ''' method checks that it exists and is open before using it.
  ''' </summary>
  Private _DatabaseConnection As DbConnection = Nothing
  Private _DatabasePath As String = String.Empty
  ''' <summary>
  ''' Invariant name looked up through DbProviderFactories. It must match the third value of the row
  ''' the constructor registers.
  ''' </summary>
  Private _FactoryName As String = "System.Data.SQLite"
  ''' <summary>
  ''' Used both as the key when searching the configured provider rows and as the Provider value in
  ''' the connection string.
  ''' </summary>
  Private _ProviderName As String = "SQLite Data Provider"
  Private _RMTrace As XPTrace = Nothing
  ''' <summary>
  ''' Only compared against in OpenConnection: ReadOnly adds Read Only=True to the connection string
  ''' and refuses to create a missing file.
  ''' </summary>
  Public Enum SQLiteOpenMode
    ReadWriteCreate = 0
    [ReadOnly] = 2
  End Enum
  Public Sub New()
    Me.New(String.Empty)
  End Sub
  ''' <summary>
  ''' A Nothing or empty path falls back to the workstation's pool path. Either way "be" is
  ''' appended, so a pool folder P becomes P\be.
  ''' </summary>
  Public Sub New(AlternativePoolPath As String)
    Selvolio.Common.AssemblyResolveHelper.AssemblyResolver.Init()
    If (AlternativePoolPath Is Nothing) Then
      AlternativePoolPath = String.Empty
    End If
    If (AlternativePoolPath.Length > 0) Then
      _DatabasePath = AlternativePoolPath
    Else
      _DatabasePath = RARuntime.Instance.RAPlatz.sPoolPath
    End If
    _DatabasePath = Path.Combine(_DatabasePath, "be")
    Try
      ' The system.data section is exposed as a DataSet whose first table lists the registered
      ' ADO.NET providers. Adding a row here lets DbProviderFactories.GetFactory find the SQLite
      ' factory without a config file entry.
      Dim patientDataSet As DataSet = TryCast(ConfigurationManager.GetSection("system.data"), DataSet)
      If Not patientDataSet Is Nothing Then
        If patientDataSet.Tables.Count > 0 Then
          Dim found As Boolean = False

          Dim table As DataTable = patientDataSet.Tables(0)
          For Each row As DataRow In table.Rows
          ' The first column holds the provider name, so a match means the provider is already
          ' registered and no row is added.
          If _ProviderName.Equals(row.ItemArray(0).ToString()) Then
            found = True
            Exit For
            End If

          Next

          If Not found Then
            ' Columns are name, description, invariant name and assembly-qualified factory type,
            ' in that order.
            table.Rows.Add(New Object() {_ProviderName,
                                                                    ".NET Framework Data Provider for SQLite",
                                                                    _FactoryName,
                                                                    "System.Data.SQLite.SQLiteFactory, System.Data.SQLite"})
          End If

        End If


        End If
    Catch ex As ConstraintException
    Catch ex As Exception
    End Try

    ' Created last, so tracing is available to every member once construction has finished; the
    ' path and provider logic above runs untraced.
    _RMTrace = New galvolin.common.xptrace.XPTrace("stm.subjectfunc", XPtraceAssemblyDebug.gras_dbg_all)
  End Sub
  ''' <summary>
  ''' Recomputes the database folder exactly as the constructor does. It leaves an already open
  ''' connection alone, so the new folder takes effect with the next OpenConnection.
  ''' </summary>
  Public WriteOnly Property AlternativePoolPath As String
    Set(value As String)
      Dim sMethodeninfo As String = "AlternativePoolPath"
      If _RMTrace.RADebugFlag() Then
        _RMTrace.Monitor(sMethodeninfo, "In")
      End If
      If value Is Nothing Then
        value = String.Empty
      End If
      If value.Length = 0 Then
        value = RARuntime.Instance.RAPlatz.sPoolPath
      End If
      _DatabasePath = Path.Combine(value, "be")
      If _RMTrace.RADebugFlag() Then
        _RMTrace.Monitor(sMethodeninfo, "Out", _DatabasePath)
      End If
    End Set
  End Property


  Public Function CloseConnection() As Boolean
    CloseConnection = False
    Dim sMethodeninfo As String = "CloseConnection"
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "In")
    End If
    Try
      If (Not _DatabaseConnection Is Nothing) Then
        ' State is tested as flags so only an open connection is closed. The result is True only
        ' in that case, and False when nothing was open or Close failed.
        If (_DatabaseConnection.State And ConnectionState.Open) = ConnectionState.Open Then
          _DatabaseConnection.Close()
          ' Forces a collection and waits for finalizers, so objects awaiting finalization, such
          ' as undisposed commands or readers, are cleaned up before the method returns.
          GC.Collect()
          GC.WaitForPendingFinalizers()
          CloseConnection = True
        End If
      End If
    Catch ex As Exception

      If _RMTrace.RADebugFlag() Then
        _RMTrace.Monitor(sMethodeninfo, "Err", ex.Message)
      End If

    End Try
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "Out", CloseConnection.ToString())
    End If
  End Function
  Public Function DeleteSubjectLines(CaseFileRecordNr As Integer,
                                     IDSubCaseFile As Integer,
                                     ConcernedPartyType As RABeteiligtenArt,
                                     IDConcernedParty As Integer,
                                     IDSecondaryConcernedParty As Integer) As Boolean
    ' Deleting reuses the private write path with Delete set, which removes the matching row
    ' inside a transaction and skips the insert. The empty texts and zero subject number are never
    ' written.
    Return WriteSubjectLines(CaseFileRecordNr,
                      IDSubCaseFile,
                      ConcernedPartyType,
                      IDConcernedParty,
                      IDSecondaryConcernedParty,
                      String.Empty,
                      0,
                      String.Empty,
                      String.Empty,
                      String.Empty,
                      True)

  End Function
  Public Function OpenConnection(CaseFileYear As Integer) As Boolean
    Return OpenConnection(CaseFileYear, SQLiteOpenMode.ReadWriteCreate)
  End Function
  ''' <summary>
  ''' Returns True once a connection to the year's file is open, even when the Betreffs table is
  ''' still missing because the create script was not found.
  ''' </summary>
  Public Function OpenConnection(CaseFileYear As Integer, ConnectionOpenMode As SQLiteOpenMode) As Boolean
    Dim IsConnectionOpen As Boolean = False
    Dim MadeIt As Boolean = False
    Dim sMethodeninfo As String = "OpenConnection"
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "In", CaseFileYear.ToString(), ConnectionOpenMode.ToString())
    End If
    ' Years up to 1969 are rejected without touching the current connection, for example the 0
    ' produced for an unreadable case-file number.
    If CaseFileYear > 1969 Then
      Dim DatabaseFile As String = Path.Combine(_DatabasePath, "betreff_" & CaseFileYear.ToString() & ".sqlite3")
      Try
        ' IsConnectionOpen first records whether the file exists and is later reused for whether
        ' the Betreffs table exists.
        IsConnectionOpen = File.Exists(DatabaseFile)
      Catch

      End Try
      ' A missing file is opened only in ReadWriteCreate mode, which lets SQLite create it; in
      ' ReadOnly mode the method returns False.
      If (IsConnectionOpen OrElse
       ConnectionOpenMode = SQLiteOpenMode.ReadWriteCreate) Then
        Try
          ' Pooling is off so Close does not keep the file handle in a pool, and Synchronous=Full
          ' makes each commit wait for the disk.
          Dim connectionstringbase As String = "Provider=" & _ProviderName & ";Data Source=" & DatabaseFile & ";Version=3;Pooling=False;Synchronous=Full;"
          Dim newconnectionstring As String = connectionstringbase
          If ConnectionOpenMode = SQLiteOpenMode.ReadOnly Then
            newconnectionstring = newconnectionstring & "Read Only=True;"
          End If
          Dim fact As DbProviderFactory = System.Data.Common.DbProviderFactories.GetFactory(_FactoryName)
          _DatabaseConnection = fact.CreateConnection()
          _DatabaseConnection.ConnectionString = newconnectionstring
          _DatabaseConnection.Open()
          If (_DatabaseConnection.State And ConnectionState.Open) = ConnectionState.Open Then
            Dim cmd As DbCommand = _DatabaseConnection.CreateCommand()
            ' sqlite_master lists the schema, so any returned row means the Betreffs table already
            ' exists.
            cmd.CommandText = ("SELECT name FROM sqlite_master" &
                              " WHERE type = 'table' AND name = 'Betreffs'")
            Dim r As DbDataReader = cmd.ExecuteReader()
            IsConnectionOpen = r.HasRows
            r.Close()
            ' A read-only connection cannot create the table, so it is reopened writable with the
            ' base connection string before the script runs.
            If Not IsConnectionOpen AndAlso ConnectionOpenMode = SQLiteOpenMode.ReadOnly Then
              _DatabaseConnection.Close()
              _DatabaseConnection.ConnectionString = connectionstringbase
              _DatabaseConnection.Open()
            End If
            If Not IsConnectionOpen Then
              Dim CreateDBScrptPath As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "winexe", "sql_scr", "selvolio", "selvolio.betreffs.sqlite3.txt")
              If File.Exists(CreateDBScrptPath) Then
                ' The script is read as Windows-1252 and split into statements at each semicolon
                ' that ends a line, dropping empty pieces.
                Dim lines As String() = File.ReadAllText(CreateDBScrptPath, System.Text.Encoding.GetEncoding(1252)).Split(New String() {";" & Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
                For Each line As String In lines
                  ' Line breaks inside a statement are removed, double spaces collapsed and ") )"
                  ' joined to "))", then each statement runs on its own.
                  line = line.Replace(Environment.NewLine, String.Empty).Replace("  ", " ").Replace(") )", "))")
                  cmd.CommandText = line
                  cmd.ExecuteNonQuery()
                Next
                ' After creating the schema, the connection goes back to read-only as the caller
                ' asked.
                If ConnectionOpenMode = SQLiteOpenMode.ReadOnly Then
                  _DatabaseConnection.Close()
                  _DatabaseConnection.ConnectionString = newconnectionstring
                  _DatabaseConnection.Open()
                End If
              End If
            End If
            MadeIt = True
          End If
        Catch ex As Exception

          If _RMTrace.RADebugFlag() Then
            _RMTrace.Monitor(sMethodeninfo, "Err", ex.Message)
          End If
        End Try
      End If
    End If
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "Out", MadeIt.ToString())
    End If
    OpenConnection = MadeIt
  End Function
  Public Function ReadSubjectLines(CaseFileRecordNr As Integer,
                                   IDSubCaseFile As Integer,
                                   ConcernedPartyType As RABeteiligtenArt,
                                   IDConcernedParty As Integer,
                                   IDSecondaryConcernedParty As Integer) As String()
    Dim sMethodeninfo As String = "ReadSubjectLines"
    ' Three empty strings come back when there is no open connection, no matching row or an error,
    ' so callers always get three elements.
    Dim retVal As String() = {String.Empty, String.Empty, String.Empty}
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "In", CaseFileRecordNr.ToString(), IDSubCaseFile.ToString())
    End If
    Try
      If _DatabaseConnection IsNot Nothing Then
        If (_DatabaseConnection.State And ConnectionState.Open) = ConnectionState.Open Then
          Dim cmd As DbCommand = _DatabaseConnection.CreateCommand()
          ' The five key values identify one subject entry; the party type is compared as its
          ' integer value.
          cmd.CommandText = ("SELECT Betreffzeile1, Betreffzeile2, Betreffzeile3" &
                             " FROM Betreffs" &
                             " WHERE" &
                             " LaufendeNummer = " & CaseFileRecordNr.ToString() &
                             " AND IDUnterakte = " & IDSubCaseFile.ToString() &
                             " AND BeteiligtenArt = " & CInt(ConcernedPartyType).ToString() &
                             " AND IDBeteiligter = " & IDConcernedParty.ToString() &
                             " AND IDUnterbeteiligter = " & IDSecondaryConcernedParty.ToString())
          Dim r As DbDataReader = cmd.ExecuteReader()
          If r.HasRows Then
            ' Only the first matching row is read. Each line is trimmed, and a NULL column yields
            ' an empty string.
            r.Read()
            retVal(0) = r("Betreffzeile1").ToString().Trim()
            retVal(1) = r("Betreffzeile2").ToString().Trim()
            retVal(2) = r("Betreffzeile3").ToString().Trim()
          End If
          r.Close()
        End If
      End If
    Catch ex As Exception
      If _RMTrace.RADebugFlag() Then
        _RMTrace.Monitor(sMethodeninfo, "Err", ex.Message)
      End If
    End Try
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "Out",
                       retVal(0).Length.ToString(),
                       retVal(1).Length.ToString(),
                       retVal(2).Length.ToString())
    End If
    Return retVal
  End Function
  Public Function WriteSubjectLines(CaseFileRecordNr As Integer,
                       IDSubCaseFile As Integer,
                       ConcernedPartyType As RABeteiligtenArt,
                       IDConcernedParty As Integer,
                       IDSecondaryConcernedParty As Integer,
                       CaseFileNr As String,
                       SubjectRecordNr As Integer,
                       SubjectLine1 As String,
                       SubjectLine2 As String,
                       SubjectLine3 As String) As Boolean
    ' Writing replaces: the private overload deletes any row with the same five key values and
    ' then inserts the new one.
    Return WriteSubjectLines(CaseFileRecordNr,
                             IDSubCaseFile,
                             ConcernedPartyType,
                             IDConcernedParty,
                             IDSecondaryConcernedParty,
                             CaseFileNr,
                             SubjectRecordNr,
                             SubjectLine1,
                             SubjectLine2,
                             SubjectLine3,
                             False)


  End Function
  Private Function WriteSubjectLines(CaseFileRecordNr As Integer,
                                IDSubCaseFile As Integer,
                                ConcernedPartyType As RABeteiligtenArt,
                                IDConcernedParty As Integer,
                                IDSecondaryConcernedParty As Integer,
                                CaseFileNr As String,
                                SubjectRecordNr As Integer,
                                SubjectLine1 As String,
                                SubjectLine2 As String,
                                SubjectLine3 As String,
                                Delete As Boolean) As Boolean
    Dim RetVal As Boolean = False
    Dim Done As Boolean = False
    Dim Cmd As DbCommand = Nothing
    Dim TA As DbTransaction = Nothing
    Dim sMethodeninfo As String = "WriteSubjectLines"
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "In", CaseFileRecordNr.ToString(), IDSubCaseFile.ToString(), Delete.ToString())
    End If
    Try
      If _DatabaseConnection IsNot Nothing Then
        If (_DatabaseConnection.State And ConnectionState.Open) = ConnectionState.Open Then
          Cmd = _DatabaseConnection.CreateCommand()
          ' Exclusive locking mode keeps the database lock after the transaction. RetVal records
          ' that it was set, so the mode is put back to NORMAL afterwards, even after an error.
          Cmd.CommandText = "PRAGMA locking_mode=EXCLUSIVE"
          Cmd.ExecuteNonQuery()
          RetVal = True
          TA = _DatabaseConnection.BeginTransaction()
          ' The delete and the following insert share one transaction, so a failed insert rolls
          ' back the delete and the old row stays.
          Cmd.CommandText = ("DELETE FROM Betreffs " &
                             "WHERE LaufendeNummer = " & CaseFileRecordNr.ToString() &
                             " AND IDUnterakte = " & IDSubCaseFile.ToString() &
                             " AND BeteiligtenArt = " & CInt(ConcernedPartyType).ToString() &
                             " AND IDBeteiligter = " & IDConcernedParty.ToString() &
                             " AND IDUnterbeteiligter = " & IDSecondaryConcernedParty.ToString())
          Cmd.ExecuteNonQuery()
          If Not Delete Then
            ' Single quotes are doubled because the values go inside SQL string literals, for
            ' example it's becomes it''s.
            If CaseFileNr Is Nothing Then
              CaseFileNr = String.Empty
            End If
            If CaseFileNr.Contains("'") Then
              CaseFileNr = CaseFileNr.Replace("'", "''")
            End If
            If SubjectLine1 Is Nothing Then
              SubjectLine1 = String.Empty
            End If
            If SubjectLine1.Length > 75 Then
              SubjectLine1.Substring(0, 75)
            End If
            If SubjectLine1.Contains("'") Then
              SubjectLine1 = SubjectLine1.Replace("'", "''")
            End If
            If SubjectLine2 Is Nothing Then
              SubjectLine2 = String.Empty
            End If
            If SubjectLine2.Length > 75 Then
              SubjectLine2.Substring(0, 75)
            End If
            If SubjectLine2.Contains("'") Then
              SubjectLine2 = SubjectLine2.Replace("'", "''")
            End If
            If SubjectLine3 Is Nothing Then
              SubjectLine3 = String.Empty
            End If
            If SubjectLine3.Length > 75 Then
              SubjectLine3.Substring(0, 75)
            End If
            If SubjectLine3.Contains("'") Then
              SubjectLine3 = SubjectLine3.Replace("'", "''")
            End If
            ' Each row gets a new GUID, so a key with no old row simply gains one row.
            Cmd.CommandText = ("INSERT INTO Betreffs" &
                               "(GUIDBetreff, Aktennummer, LaufendeNummer, IDUnterakte, BeteiligtenArt," &
                               " IDBeteiligter, IDUnterBeteiligter, Betreffnummer," &
                               " Betreffzeile1, Betreffzeile2, Betreffzeile3)" &
                               " VALUES" &
                               "('" & Guid.NewGuid().ToString() & "', '" & CaseFileNr & "', " & CaseFileRecordNr.ToString() & ", " & IDSubCaseFile.ToString() &
                               ", " & CInt(ConcernedPartyType).ToString() & ", " & IDConcernedParty.ToString() & "," &
                               " " & IDSecondaryConcernedParty.ToString() & ", " & SubjectRecordNr.ToString() & "," &
                               " '" & SubjectLine1 & "', '" & SubjectLine2 & "', '" & SubjectLine3 & "')")
            Cmd.ExecuteNonQuery()
          End If
          ' Done becomes True only after commit, so a pure delete that matched no row still counts
          ' as success.
          TA.Commit()
          Done = True
        End If
      End If
    Catch ex As Exception
      If _RMTrace.RADebugFlag() Then
        _RMTrace.Monitor(sMethodeninfo, "Err", ex.Message)
      End If
      Try
        ' Rollback failures are ignored, so the locking-mode reset and disposal below still run.
        If TA IsNot Nothing Then
          TA.Rollback()
        End If
      Catch

      End Try
    End Try
    If RetVal Then
      Try
        Cmd.CommandText = "PRAGMA locking_mode=NORMAL"
        Cmd.ExecuteNonQuery()
      Catch

      End Try
    End If
    Try
      ' The transaction is disposed in every case once it was created.
      If TA IsNot Nothing Then
        TA.Dispose()
      End If
    Catch

    End Try
    If _RMTrace.RADebugFlag() Then
      _RMTrace.Monitor(sMethodeninfo, "Out", Done.ToString())
    End If
    Return Done
  End Function
End Class
