' Selvolio.EAkte.Fulltext.SQLServer (no part holds it): the DMS's full-text index as a table of the E-Akte's SQL
' database with SQL Server's full-text index on the text.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports galvolin.bu.dms.Data.Fulltext
Imports galvolin.common.ramain

''' <summary>
''' Keeps each file's text under its path (lower case) with its last change in tblElo_Volltext of the
''' E-Akte database (RAELOAKTE on the workstation's SQL server, Windows login where parameter 239
''' holds "D"). A search text's words must all occur; a word ending in "*" matches as a prefix.
''' </summary>
Public Class SqlFulltextEngine
    Implements IFullTextEngine

    Private Const DatabaseName As String = "RAELOAKTE"
    Private Const CatalogName As String = "ftElo_Volltext"

    Public Property CommandTimeout As Integer = 30 Implements IFullTextEngine.CommandTimeout
    ''' <summary>Not used: the index lies in the database.</summary>
    Public Property DataPath As String Implements IFullTextEngine.DataPath

    Public Event CancelLongOperation As CancelEventHandler Implements IFullTextEngine.CancelLongOperation

    Private Shared Function ConnectionString(admin As Boolean) As String
        Dim platz = RARuntime.Instance.RAPlatz
        Dim builder As New SqlConnectionStringBuilder With {.DataSource = platz.sSQLServerName, .InitialCatalog = DatabaseName}
        If RARuntime.Instance.RADat(239).Contains("D") Then
            builder.IntegratedSecurity = True
        ElseIf admin Then
            builder.UserID = platz.sSQL_sa_Name
            builder.Password = platz.sSQL_sa_PWD
        Else
            builder.UserID = platz.sSQLServerBenutzer
            builder.Password = platz.sSQLServerPWD
        End If
        Return builder.ConnectionString
    End Function

    Private Function Command(connection As SqlConnection, sql As String, ParamArray parameters() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, connection) With {.CommandTimeout = CommandTimeout}
        For i = 0 To parameters.Length - 1 Step 2
            cmd.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Each call opens its own connection with the non-admin login and closes it when work returns,
    ''' so work must finish reading before it returns, as Query does by filling a list.
    ''' </summary>
    Private Function Execute(Of T)(work As Func(Of SqlConnection, T)) As T
        Using connection As New SqlConnection(ConnectionString(False))
            connection.Open()
            Return work(connection)
        End Using
    End Function

    ''' <summary>Creates the full-text catalog, the table and its full-text index where they are missing.</summary>
    Public Shared Function PrepareDatabase() As Boolean
        Using connection As New SqlConnection(ConnectionString(True))
            connection.Open()
            ' Every step checks for existence first, so running it again is harmless; the catalog
            ' and the table's primary key must exist before the full-text index, which names both.
            Using cmd As New SqlCommand("
IF NOT EXISTS (SELECT * FROM sys.fulltext_catalogs WHERE name = '" & CatalogName & "')
    CREATE FULLTEXT CATALOG " & CatalogName & ";
IF OBJECT_ID('dbo.tblElo_Volltext') IS NULL
    CREATE TABLE dbo.tblElo_Volltext (ID int IDENTITY NOT NULL CONSTRAINT PK_tblElo_Volltext PRIMARY KEY,
        Pfad nvarchar(450) NOT NULL CONSTRAINT UQ_tblElo_Volltext_Pfad UNIQUE, Inhalt nvarchar(max) NULL, Geaendert datetime NOT NULL);
IF NOT EXISTS (SELECT * FROM sys.fulltext_indexes WHERE object_id = OBJECT_ID('dbo.tblElo_Volltext'))
    CREATE FULLTEXT INDEX ON dbo.tblElo_Volltext (Inhalt LANGUAGE 1031) KEY INDEX PK_tblElo_Volltext ON " & CatalogName & ";", connection)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' Failures are raised as exceptions, so the result is True whenever the method returns.
        Return True
    End Function

    Private Shared Function KeyOf(sPath As String) As String
        ' Paths that differ only in case map to the same row, e.g. "C:\Akten\Brief.PDF" becomes
        ' "c:\akten\brief.pdf"; Nothing becomes "". Searches return these lower-case keys.
        Return If(sPath, String.Empty).ToLowerInvariant()
    End Function

    Public Function Open() As Boolean Implements IFullTextEngine.Open
        ' Tests only that the full-text index exists; CheckIndex also requires it to be enabled.
        Return Execute(Function(c) CInt(Command(c, "SELECT COUNT(*) FROM sys.fulltext_indexes WHERE object_id = OBJECT_ID('dbo.tblElo_Volltext')").ExecuteScalar()) > 0)
    End Function

    ''' <summary>
    ''' There is nothing to close, since each call opens and closes its own connection.
    ''' </summary>
    Public Sub Close() Implements IFullTextEngine.Close
    End Sub

    Public Function AddDocument(sPath As String, sTextContent As String, lastChangeDate As Date) As FullTextResult Implements IFullTextEngine.AddDocument
        ' Updates an existing row and inserts only when the UPDATE hit no row, so the unique Pfad
        ' keeps one row per path.
        Execute(Function(c) Command(c, "UPDATE dbo.tblElo_Volltext SET Inhalt = @text, Geaendert = @changed WHERE Pfad = @path;
IF @@ROWCOUNT = 0 INSERT INTO dbo.tblElo_Volltext (Pfad, Inhalt, Geaendert) VALUES (@path, @text, @changed);",
            "@path", KeyOf(sPath), "@text", sTextContent, "@changed", lastChangeDate).ExecuteNonQuery())
        ' SQL errors are raised as exceptions, so every normal return reports Success.
        Return FullTextResult.Success
    End Function

    Public Sub DeleteDocument(sPath As String) Implements IFullTextEngine.DeleteDocument
        ' A path with no row deletes nothing and raises no error.
        Execute(Function(c) Command(c, "DELETE FROM dbo.tblElo_Volltext WHERE Pfad = @path", "@path", KeyOf(sPath)).ExecuteNonQuery())
    End Sub

    Public Function QueryFulltext(sPath As String) As String Implements IFullTextEngine.QueryFulltext
        ' ExecuteScalar gives Nothing for a missing row and DBNull for a NULL Inhalt; TryCast
        ' turns both into Nothing, so the result is "".
        Return Execute(Function(c) If(TryCast(Command(c, "SELECT Inhalt FROM dbo.tblElo_Volltext WHERE Pfad = @path", "@path", KeyOf(sPath)).ExecuteScalar(), String), String.Empty))
    End Function

    ''' <summary>The CONTAINS condition for words that must all occur, e.g. "vers*" "mandant" gives "vers*" AND "mandant".</summary>
    Private Shared Function AllOf(words As IEnumerable(Of String)) As String
        ' Every entry is split on whitespace, stripped of double quotes and quoted again, e.g.
        ' "vers* mandant" gives "vers*" AND "mandant"; quoting keeps a trailing "*" as a prefix
        ' term.
        Dim terms = words.SelectMany(Function(w) If(w, String.Empty).Split(New Char() {" "c, ChrW(9), ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)) _
                         .Select(Function(w) """" & w.Replace("""", "") & """").ToList()
        Return String.Join(" AND ", terms)
    End Function

    Private Function Query(condition As String) As IEnumerable(Of String)
        Dim result As New List(Of String)
        ' An empty condition returns an empty list without calling the database.
        If String.IsNullOrEmpty(condition) Then Return result
        Return Execute(Function(c)
                           Using reader = Command(c, "SELECT Pfad FROM dbo.tblElo_Volltext WHERE CONTAINS(Inhalt, @condition)", "@condition", condition).ExecuteReader()
                               While reader.Read()
                                   result.Add(reader.GetString(0))
                               End While
                           End Using
                           Return result
                       End Function)
    End Function

    Public Function QueryDocuments(searchtext As String) As IEnumerable(Of String) Implements IFullTextEngine.QueryDocuments
        ' The single search text is split into words that must all occur.
        Return Query(AllOf({searchtext}))
    End Function

    Public Function QueryDocuments(orListOfAndListOfSearchText As IEnumerable(Of IEnumerable(Of String))) As IEnumerable(Of String) Implements IFullTextEngine.QueryDocuments
        ' Each inner list becomes one AND group; empty groups are dropped. For example
        ' {{"a","b"},{"c"}} gives ("a" AND "b") OR ("c"), and all-empty input gives no results.
        Dim parts = orListOfAndListOfSearchText.Select(Function(l) AllOf(l)).Where(Function(p) p.Length > 0).Select(Function(p) "(" & p & ")")
        Return Query(String.Join(" OR ", parts))
    End Function

    Public Function Identifier() As String Implements IFullTextEngine.Identifier
        Return "SQL"
    End Function

    Public Function IsUpToDate(filename As String, lastChangeDate As Date) As Boolean Implements IFullTextEngine.IsUpToDate
        ' A missing row counts as out of date; a stored date equal to or later than the given one
        ' counts as current.
        Return Execute(Function(c) CInt(Command(c, "SELECT COUNT(*) FROM dbo.tblElo_Volltext WHERE Pfad = @path AND Geaendert >= @changed",
                                               "@path", KeyOf(filename), "@changed", lastChangeDate).ExecuteScalar()) > 0)
    End Function

    ''' <summary>Whether the full-text index exists and is populated (not crawling).</summary>
    Public Function CheckIndex() As Boolean Implements IFullTextEngine.CheckIndex
        Dim args As New CancelEventArgs()
        RaiseEvent CancelLongOperation(Me, args)
        ' A handler that sets Cancel makes the check return False without querying.
        If args.Cancel Then Return False
        ' The query requires only that the index exists and that is_enabled is 1.
        Return Execute(Function(c) CInt(Command(c, "SELECT COUNT(*) FROM sys.fulltext_indexes WHERE object_id = OBJECT_ID('dbo.tblElo_Volltext') AND is_enabled = 1").ExecuteScalar()) > 0)
    End Function

    ''' <summary>The index is part of the database and is saved with its backup.</summary>
    Public Function createBackup(sBackupDir As String) As Boolean Implements IFullTextEngine.createBackup
        ' Nothing is written; the result is always False.
        Return False
    End Function

    ''' <summary>Drops the full-text index and the table (with bInclPath also the catalog).</summary>
    Public Function removeFullTextDB(bInclPath As Boolean) As Boolean Implements IFullTextEngine.removeFullTextDB
        Using connection As New SqlConnection(ConnectionString(True))
            connection.Open()
            ' The full-text index is dropped before its table; the optional catalog drop comes
            ' last, after the index in it is gone.
            Dim sql = "IF EXISTS (SELECT * FROM sys.fulltext_indexes WHERE object_id = OBJECT_ID('dbo.tblElo_Volltext')) DROP FULLTEXT INDEX ON dbo.tblElo_Volltext;
IF OBJECT_ID('dbo.tblElo_Volltext') IS NOT NULL DROP TABLE dbo.tblElo_Volltext;"
            If bInclPath Then sql &= vbCrLf & "IF EXISTS (SELECT * FROM sys.fulltext_catalogs WHERE name = '" & CatalogName & "') DROP FULLTEXT CATALOG " & CatalogName & ";"
            Command(connection, sql).ExecuteNonQuery()
        End Using
        Return True
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        ' The copy shares no connection, but handlers of CancelLongOperation are not carried over.
        Return New SqlFulltextEngine With {.DataPath = DataPath, .CommandTimeout = CommandTimeout}
    End Function
End Class
