' Runs MSSQLFunktionen through the suite's setup with no reachable SQL Server, checking what each
' job does before and at the connection. The shared constructor writes four registry values
' pointing at a copied data tree, loads the runtime, and restores the old values in a Finally.
' Funktionen builds a fresh instance and, when given a list, records every Progress value into it,
' so facts can compare the reported steps. Each fact asserts whether a job throws, returns False,
' or wraps the failure.
Imports System.IO
Imports Xunit
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.database
Imports galvolin.common.ramain

''' <summary>015 galvolin.common.database: MSSQLFunktionen on the suite set up as the start does it.
''' No SQL Server runs here: each job runs up to the connection and returns what came back.</summary>
Public Class Part015Tests

    ''' <summary>The runtime on a copy of start/data (as Cmd024.SetupSuite, once a run); the registry values are restored once read.</summary>
    Shared Sub New()
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        Dim names = {"DatPath", "ExePath", "NetRAPath", "BenutzerNummer"}
        Dim values = {Path.Combine(ra, "dat"), Path.Combine(ra, "exe"), Path.Combine(ra, "dat"), "1"}
        ' One slot per entry of names; Nothing stays when the key was absent and is written back
        ' as "".
        Dim old(3) As String
        For i = 0 To 3
            reg.QueryUserInformationString("Global", names(i), old(i))
            reg.WriteUserInformationString("Global", names(i), values(i))
        Next
        Try
            RARuntime.Instance.RARefresh()
            RARuntime.Instance.RAReadPlatz_Benutzerini()
        Finally
            For i = 0 To 3
                reg.WriteUserInformationString("Global", names(i), If(old(i), ""))
            Next
        End Try
    End Sub

    Private Shared Function Funktionen(Optional progress As List(Of Integer) = Nothing) As MSSQLFunktionen
        Dim f As New MSSQLFunktionen()
        ' Progress values are appended in the order they are raised.
        If progress IsNot Nothing Then AddHandler f.Progress, Sub(v) progress.Add(v)
        Return f
    End Function

    <Fact>
    Public Sub CreateDatabase_TakesTheServerFromSqlIniAndFailsAtTheConnection()
        Dim f = Funktionen()
        Assert.Equal("localhost", f.SQLServer)
        Assert.Equal("RAAdmin", f.SAUser)
        Assert.ThrowsAny(Of Exception)(Function() f.CreateDatabase("ENT015"))
    End Sub

    <Fact>
    Public Sub DatabaseExists_PassesTheConnectionFailureOn()
        Assert.ThrowsAny(Of Exception)(Function() Funktionen().DatabaseExists("ENT015"))
    End Sub

    <Fact>
    Public Sub RunScript_MissingFileIsFalseWithoutConnecting_OtherFailuresAreFalse()
        Dim progress As New List(Of Integer)
        Dim f = Funktionen(progress:=progress)
        ' A random file name that cannot exist: RunScript returns False, and no progress is
        ' reported, as checked below.
        Assert.False(f.RunScript("ENT015", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".sql")))
        Dim script = Path.Combine(CopyOfStartData(), "t.sql")
        ' Two batches separated by GO; the connection failure still ends as False, not as an
        ' exception.
        File.WriteAllText(script, "SELECT 1" & vbCrLf & "GO" & vbCrLf & "SELECT 2")
        Assert.False(f.RunScript("ENT015", script))
        Assert.False(f.ExecuteScript("ENT015", "SELECT 1"))
        Assert.Empty(progress)
    End Sub

    <Fact>
    Public Sub CreateServerLogins_ReportsEachUserBeforeConnecting()
        Dim progress As New List(Of Integer)
        Dim f = Funktionen(progress:=progress)
        Assert.False(f.CreateServerLogins())
        ' User i of 250 reports CInt(100 × i / 250): user 1 gives 0, user 125 gives 50, user 250
        ' gives 100, all before any connection fails.
        Assert.Equal(Enumerable.Range(1, 250).Select(Function(i) CInt(100 * i / 250)), progress)
        progress.Clear()
        Assert.ThrowsAny(Of Exception)(Sub() f.CreateServerLoginsIfNotExists())
        ' The "if not exists" variant throws at the connection, but only after reporting all 250
        ' users.
        Assert.Equal(250, progress.Count)
    End Sub

    <Fact>
    Public Sub LoginPasswords_FollowTheUserNumber()
        ' MakeUserAndPWD is the rule that CreateServerLogins and CreateDatabaseLogins write into their scripts;
        ' start/data's sql.ini has UseStrongPassword=0 (the runtime keeps the file it read at the start).
        Dim make = GetType(MSSQLFunktionen).GetMethod("MakeUserAndPWD", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' ByRef outputs of a method called through reflection are written back into this array, so
        ' slots 1 and 2 hold the user and password.
        Dim args As Object() = {7, "", ""}
        make.Invoke(Funktionen(), args)
        ' User number 7 becomes "RA007" as the user and "007RA" as the password.
        Assert.Equal({"RA007", "007RA"}, {args(1), args(2)})
    End Sub

    <Fact>
    Public Sub CreateDatabaseLogins_ProgressTo90ThenFalseAnd100()
        Dim progress As New List(Of Integer)
        Assert.False(Funktionen(progress:=progress).CreateDatabaseLogins("ENT015"))
        ' The 250th report (index 249) is 90, and a last report of 100 follows the failure.
        Assert.Equal(90, progress(249))
        Assert.Equal(100, progress.Last())
    End Sub

    <Fact>
    Public Sub Versions_CreateWrapsTheFailure_CheckAndSaveFail()
        Dim f = Funktionen()
        ' The connection failure is wrapped in a RADatabaseException naming the method and
        ' database, with the cause kept as InnerException.
        Dim ex = Assert.Throws(Of RADatabaseException)(Function() f.CreateVersionsVerwaltung("ENT015"))
        Assert.Equal("Error in executing the method CreateVersionsVerwaltung for the database 'ENT015'.", ex.Message)
        Assert.NotNull(ex.InnerException)
        Assert.ThrowsAny(Of Exception)(Function() f.VersionIsInstalled("ENT015", "1.0", "a.sql"))
        Assert.ThrowsAny(Of Exception)(Function() f.SpeicherVersion("ENT015", "1.0", "a.sql"))
    End Sub

    <Fact>
    Public Sub Konvertierungsstand_GetAndSetFailAtTheConnection()
        Dim f = Funktionen()
        Assert.ThrowsAny(Of Exception)(Function() f.GetKonvertierungsstand("ENT015", "KOSTEN"))
        Assert.ThrowsAny(Of Exception)(Function() f.SetKonvertierungsstand("ENT015", "KOSTEN", 2))
    End Sub
End Class
