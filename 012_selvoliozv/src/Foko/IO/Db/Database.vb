' Manages the SQL Server schema for a pool: it derives the database name, asks MsSqlHelper whether
' databases and tables exist, and keeps the ordered script lists for two script families.
' CheckAndRunZvScripts and CheckAndRunZvSaldenScripts read the executed scripts from the VERSION
' table through GetExecutedScriptDictionary and pass them to CheckAndRunScripts.
' CheckAndRunScripts classifies them with CheckIfAllScriptsWereExecuted and then only logs, runs
' the missing scripts through ExecuteScriptsInOrder, or logs and throws VersionConflictException.
' Script paths are resolved against the platform data path plus a fixed folder, and every member
' is Shared.
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Data.Entity
Imports System.IO
Imports System.Linq
Imports log4net
Imports selvolio.zv.Core
Imports selvolio.zv.Exceptions
Imports Selvolio.Data
Imports Selvolio.Data.Entity.Legacy
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace Foko.IO.Db

    Friend Class Database

        ''' <summary>
        ''' Provider invariant name passed to DbProviderFactories in GetDbFactory; GetFactory throws
        ''' if this provider is not registered.
        ''' </summary>
        Private Const ProviderName As String = "System.Data.SqlClient"
        Private Const DefaultDataBaseName As String = "selvolio"
        ''' <summary>
        ''' Relative folder joined under RAPlatz.sDatPath; every script path in the dictionaries and
        ''' in SelvoLioScripts is relative to the result.
        ''' </summary>
        Private Const ScriptPathRoot As String = "winexe\sql_scr"

        ''' <summary>
        ''' Holds the same fourteen ZV table names, in the same order, as the keys of
        ''' RequiredZvTables.
        ''' </summary>
        Private Shared _Tables As String() = {
            "ZvBuchungen",
            "ZvZahlungsdetails",
            "ZvZinsdetails",
            "ZvGebuehrendetails",
            "ZvHfDetails",
            "ZvHfAbtretungsdetails",
            "ZvHfMietdetails",
            "ZvHfVerbraucherkreditdetails",
            "ZvHfVertragsdetails",
            "ZvHfZyklusdetails",
            "ZvFokoBeteiligte",
            "ZvPkaBeteiligte",
            "ZvForderungskonten",
            "ZvFokoStammdaten"
        }

        ''' <summary>
        ''' Keys are compared with the VERSION.sVersionsNr values in the order the scripts must run;
        ''' values are paths relative to the script root.
        ''' </summary>
        Private Shared ReadOnly _zvScripts As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
            {"ZV_001", "ZV\ZV_001_CreateTables.sql"}
        }

        ''' <summary>
        ''' Second script family, read with prefix "zvs_"; ZVS_002 is listed after ZVS_001 because
        ''' the check compares the lists in order.
        ''' </summary>
        Private Shared ReadOnly _zvSaldenScripts As IDictionary(Of String, String) = New Dictionary(Of String, String) From {
            {"ZVS_001", "ZV\ZVS_001_CreateTables.sql"},
            {"ZVS_002", "ZV\ZVS_002_AddColumns.sql"}
        }

        ''' <summary>
        ''' Built once by the shared initializers; each wraps a fresh dictionary in
        ''' ReadOnlyDictionary, so callers cannot add or remove entries.
        ''' </summary>
        Private Shared _requiredZvTables As IReadOnlyDictionary(Of String, String) = GetRequiredZvTables()
        Private Shared _requiredNonZvTables As IReadOnlyDictionary(Of String, String) = GetRequiredNonZvTables()

        ''' <summary>
        ''' A null or empty pool gives "selvolio", and pool "A" gives "selvolio_A".
        ''' </summary>
        Friend Shared Function GetDataBaseName(pool As String) As String

            Dim runtime = RARuntime.Instance
            Dim result As String

            result = DefaultDataBaseName
            ' A whitespace-only pool is not empty here, so " " yields "selvolio_ ".
            If (Not String.IsNullOrEmpty(pool)) Then
                result &= "_" & pool
            End If

            Return result

        End Function

        Public Shared Function GetDbFactory() As DbProviderFactory
            Return DbProviderFactories.GetFactory(ProviderName)
        End Function

        Public Shared Function ExistsDatabase(databaseName As String) As Boolean
            databaseName.ThrowIfNullWorWhiteSpace(NameOf(databaseName))
            Dim runtime As RARuntime = RARuntime.Instance
            ' The helper uses SQL Server authentication only when the platform's mode is
            ' RAAUTH_SQL; any other mode passes False.
            Dim SQLHelper = New MsSqlHelper(runtime.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.RAAUTH_SQL)
            Return SQLHelper.ExistsDatabase(databaseName)
        End Function

        ''' <summary>
        ''' Both arguments are validated before the runtime is touched, so a blank name throws
        ''' without any database call.
        ''' </summary>
        Public Shared Function ExistsTable(databaseName As String, table As String) As Boolean
            databaseName.ThrowIfNullWorWhiteSpace(NameOf(databaseName))
            table.ThrowIfNullWorWhiteSpace(NameOf(table))

            Dim runtime As RARuntime = RARuntime.Instance
            Dim SQLHelper = New MsSqlHelper(runtime.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.RAAUTH_SQL)

            Return SQLHelper.ExistsTable(databaseName, table)
        End Function

        Shared ReadOnly Property Tables As String()
            Get
                Return _Tables
            End Get
        End Property

        Shared ReadOnly Property ZvScripts() As IDictionary(Of String, String)
            Get
                Return _zvScripts
            End Get
        End Property

        Shared ReadOnly Property ZvSaldenScripts() As IDictionary(Of String, String)
            Get
                Return _zvSaldenScripts
            End Get
        End Property

        ''' <summary>
        ''' Builds a new array on each read; PerformInitialSetup runs these two paths in the listed
        ''' order.
        ''' </summary>
        Shared ReadOnly Property SelvoLioScripts As IEnumerable(Of String)
            Get
                Return {"selvolio\RA_001_AddVersionColumns.sql",
                        "selvolio\RA_004_CreateVersionTable.sql"}
            End Get
        End Property

        Public Shared ReadOnly Property RequiredZvTables As IReadOnlyDictionary(Of String, String)
            Get
                Return _requiredZvTables
            End Get
        End Property

        Public Shared ReadOnly Property RequiredNonZvTables As IReadOnlyDictionary(Of String, String)
            Get
                Return _requiredNonZvTables
            End Get
        End Property

        Private Shared Function GetRequiredZvTables() As IReadOnlyDictionary(Of String, String)
            Return New ReadOnlyDictionary(Of String, String)(New Dictionary(Of String, String) From {
                {"ZvBuchungen", "Buchungstabelle"},
                {"ZvZahlungsdetails", "Tabelle der Zahlungsdetails"},
                {"ZvZinsdetails", "Tabelle der Zinsdetails"},
                {"ZvGebuehrendetails", "Tabelle der Gebührendeteils"},
                {"ZvHfDetails", "Tabelle der Hauptforderungsdetals"},
                {"ZvHfAbtretungsdetails", "Tabelle der Abtretungsdetails"},
                {"ZvHfMietdetails", "Tabelle der Mietdetails"},
                {"ZvHfVerbraucherkreditdetails", "Tabelle der Verbraucherkreditdetails"},
                {"ZvHfVertragsdetails", "Tabelle der Vertragsdetails"},
                {"ZvHfZyklusdetails", "Tabelle der Zyklusdetails"},
                {"ZvFokoBeteiligte", "Tabelle der Fokobeteiligten"},
                {"ZvPkaBeteiligte", "Tabelle der Partei Kraft Amtes"},
                {"ZvForderungskonten", "Tabelle der Forderungskonten"},
                {"ZvFokoStammdaten", "Tabelle der Stammdaten"}
            })
        End Function

        Private Shared Function GetRequiredNonZvTables() As IReadOnlyDictionary(Of String, String)
            Return New ReadOnlyDictionary(Of String, String)(New Dictionary(Of String, String) From {
                {"VERSION", "Versionstabelle"}
            })
        End Function

        ''' <summary>
        ''' Compares the expected script keys with the executed version numbers as ordered lists,
        ''' ignoring case, and maps the outcome to a TableVersionCheckResult; it runs and changes
        ''' nothing.
        ''' </summary>
        Public Shared Function CheckIfAllScriptsWereExecuted(executedScripts As IReadOnlyDictionary(Of Date, String),
                                                             expectedScripts As IDictionary(Of String, String)) As TableVersionCheckResult
            executedScripts.ThrowIfNull(NameOf(executedScripts))
            expectedScripts.ThrowIfNull(NameOf(expectedScripts))

            Dim expectedScriptNames = expectedScripts.Keys.ToList()
            ' Execution order comes from the VERSION timestamps: sorting by the date keys decides
            ' the sequence, not the dictionary's insertion order.
            Dim executedScriptNames = (From kvp In executedScripts
                                       Order By kvp.Key
                                       Select kvp.Value).ToList()

            ' The comparison's result names refer to expectedScriptNames as first and
            ' executedScriptNames as second, matching the argument order here.
            Select Case Utils.CompareTwoCollections(expectedScriptNames, executedScriptNames,
                                                    Function(x, y) String.Equals(x, y,
                                                                                 StringComparison.OrdinalIgnoreCase))
                Case Utils.OrderedCollectionCompareResult.Equal
                    Return TableVersionCheckResult.Good

                Case Utils.OrderedCollectionCompareResult.FirstStartsWithSecond
                    Return TableVersionCheckResult.MissingVersions

                ' ClientOutdated makes CheckAndRunScripts throw instead of running anything.
                Case Utils.OrderedCollectionCompareResult.SecondStartsWithFirst
                    Return TableVersionCheckResult.ClientOutdated

                Case Utils.OrderedCollectionCompareResult.DifferingOrder
                    Return TableVersionCheckResult.WrongExecutionOrder

                Case Utils.OrderedCollectionCompareResult.Unequal
                    Return TableVersionCheckResult.Inconsistent

                ' Any other comparison value is treated like Unequal.
                Case Else
                    Return TableVersionCheckResult.Inconsistent
            End Select
        End Function

        ''' <summary>
        ''' Reads the VERSION rows of one script family and returns each row's date as key and its
        ''' trimmed version number as value; the pool selects the connection string.
        ''' </summary>
        Friend Shared Function GetExecutedScriptDictionary(prefix As String, pool As String) As IReadOnlyDictionary(Of Date, String)
            Dim result As IReadOnlyDictionary(Of Date, String)
            Dim queryResult As IQueryable(Of q(Of Date, String))
            Dim tmp As Dictionary(Of Date, String)

            ' Only null is rejected; an empty prefix matches every row.
            If (prefix Is Nothing) Then
                Throw New ArgumentNullException(NameOf(prefix))
            End If

            Using context As SelvoLioContext = New SelvoLioContext(Selvolio.Data.Entity.Legacy.LibFactory.GetSelvolioConnectionString(pool, False))
                ' The script name is lowercased before the StartsWith test, so the prefix must be
                ' lowercase; "zv_" then matches names starting with ZV_ but not ZVS_, which keeps
                ' the two families apart.
                queryResult = context.VERSION.
                             Where(Function(ver) ver.sScriptName.ToLower().StartsWith(prefix)).
                             Select(Function(ver) New q(Of Date, String)(ver.dtDatum, ver.sVersionsNr.TrimEnd(New Char() {})))

                ' Dictionary.Add throws ArgumentException when two rows share a date, so each
                ' recorded script needs a distinct timestamp.
                tmp = New Dictionary(Of Date, String)()

                ' Enumerating here runs the query while the context is still open; enumerating
                ' after the Using block would hit a disposed context.
                For Each kvp In queryResult
                    tmp.Add(kvp.Date, kvp.VersionNr)
                Next

                result = New ReadOnlyDictionary(Of Date, String)(tmp)
            End Using

            Return result
        End Function

        ''' <summary>
        ''' Validates every entry before running any script, so a blank path or a missing file
        ''' aborts the batch with nothing executed.
        ''' </summary>
        Public Shared Sub ExecuteScriptsInOrder(scriptPaths As IEnumerable(Of String), databaseName As String)
            scriptPaths.ThrowIfNull(NameOf(scriptPaths))
            If (databaseName.IsNullOrWhiteSpace()) Then
                Throw New ArgumentException($"{NameOf(databaseName)} must not be empty.")
            End If

            If (scriptPaths.Any(Function(s As String) As Boolean
                                    Return s.IsNullOrWhiteSpace()
                                End Function)) Then
                Throw New ArgumentException($"No entry in {NameOf(scriptPaths)} may be empty.")
            End If

            ' scriptPaths may be a lazy query; it is enumerated here, above and in the loop, so it
            ' must yield the same paths each time.
            Dim nonExistingFile As String = scriptPaths.
                                            FirstOrDefault(Function(s As String) As Boolean
                                                               Return Not System.IO.File.Exists(s)
                                                           End Function)

            If (nonExistingFile IsNot Nothing) Then
                Throw New FileNotFoundException("File not found.", nonExistingFile)
            End If

            Dim sqlHelper As New MsSqlHelper(RARuntime.Instance.RAPlatz.SQLAuthentifizierungsMode = RASQLAuthentifizierung.RAAUTH_SQL)

            ' Scripts run one after another against databaseName; if RunScript throws, the later
            ' scripts are not run.
            For Each scriptPath As String In scriptPaths
                sqlHelper.RunScript(scriptPath, databaseName)
            Next
        End Sub

        ''' <summary>
        ''' Null or empty names throw here; a whitespace-only name passes this check but is rejected
        ''' by ExecuteScriptsInOrder.
        ''' </summary>
        Public Shared Sub PerformInitialSetup(databaseName As String)
            If (String.IsNullOrEmpty(databaseName)) Then
                Throw New ArgumentException("message", "databaseName")
            End If

            Dim runtime As RARuntime = RARuntime.Instance
            ' For example, sDatPath "D:\dat" gives "D:\dat\winexe\sql_scr", and the scripts below
            ' it such as "selvolio\RA_001_AddVersionColumns.sql".
            Dim scriptRoot As String = Path.Combine(runtime.RAPlatz.sDatPath, ScriptPathRoot)

            ExecuteScriptsInOrder(SelvoLioScripts.Select(Function(sp As String) Path.Combine(scriptRoot, sp)),
                                  databaseName)
        End Sub

        ''' <summary>
        ''' The pool feeds both GetDataBaseName and the connection string used for the VERSION
        ''' query.
        ''' </summary>
        Public Shared Sub CheckAndRunZvScripts(pool As String)
            Dim databaseName As String

            databaseName = GetDataBaseName(pool)

            Dim executedScripts As IReadOnlyDictionary(Of Date, String)

            ' Lowercase prefix to match the lowercased script names.
            executedScripts = GetExecutedScriptDictionary("zv_", pool)
            CheckAndRunScripts(databaseName, executedScripts, ZvScripts)
        End Sub

        Public Shared Sub CheckAndRunZvSaldenScripts(pool As String)
            Dim databaseName As String
            Dim executedScripts As IReadOnlyDictionary(Of Date, String)

            databaseName = GetDataBaseName(pool)
            ' "zvs_" selects the Salden family; rows starting with ZV_ do not match it.
            executedScripts = GetExecutedScriptDictionary("zvs_", pool)
            CheckAndRunScripts(databaseName, executedScripts, ZvSaldenScripts)
        End Sub

        ''' <summary>
        ''' Acts on the check result: Good only logs, MissingVersions runs the expected scripts not
        ''' yet recorded, ClientOutdated throws, and WrongExecutionOrder or Inconsistent log both
        ''' lists before throwing.
        ''' </summary>
        Private Shared Sub CheckAndRunScripts(databaseName As String, executed As IReadOnlyDictionary(Of Date, String),
                                              expected As IDictionary(Of String, String))
            Dim runtime = RARuntime.Instance
            Dim logger As ILog

            logger = LibFactory.GetLogger()
            Select Case Database.CheckIfAllScriptsWereExecuted(executed, expected)
                Case TableVersionCheckResult.Good
                    logger.Debug("Good")

                Case TableVersionCheckResult.MissingVersions
                    'neue Installation / update haben vergessen? 
                    Dim scriptRoot As String

                    logger.Debug("Missing versions")
                    scriptRoot = Path.Combine(runtime.RAPlatz.sDatPath, ScriptPathRoot)
                    ' Example: executed values {ZVS_001} with expected ZVS_001 and ZVS_002 run
                    ' only root\ZV\ZVS_002_AddColumns.sql; the remaining scripts keep the
                    ' dictionary's order.
                    ExecuteScriptsInOrder(expected.
                                          Where(Function(kvp As KeyValuePair(Of String, String)) As Boolean
                                                    Return Not executed.Values.Contains(kvp.Key)
                                                End Function).
                                          Select(Function(kvp As KeyValuePair(Of String, String)) As String
                                                     Return Path.Combine(scriptRoot, kvp.Value)
                                                 End Function),
                                          databaseName)

                Case TableVersionCheckResult.ClientOutdated
                    Throw New VersionConflictException("Die Verwendete SelvoLio Version ist nicht auf dem aktuellen Stand.")

                Case TableVersionCheckResult.WrongExecutionOrder, TableVersionCheckResult.Inconsistent
                    logger.Error("sql DB in inconsistent state")
                    ' Expected entries print as [key, path] and executed ones as [date, version],
                    ' so the log shows both sides of the mismatch.
                    logger.Error($"Expected: {String.Join(", ", expected.Select(Function(kvp As KeyValuePair(Of String, String)) $"[{kvp.Key}, {kvp.Value}]"))}")
                    logger.Error($"Executed: {String.Join(", ", executed.Select(Function(kvp As KeyValuePair(Of Date, String)) $"[{kvp.Key}, {kvp.Value}]"))}")
                    Throw New VersionConflictException("Die SQL-Datenbank befindet sich in einem inkonsistenten Zustand.")

            End Select
        End Sub
    End Class

End Namespace
