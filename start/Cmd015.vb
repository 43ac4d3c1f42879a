' Console commands over MSSQLFunktionen, run against the server the suite setup names. Each
' command first calls Db, which sets the suite up from the data folder beside the program, builds
' the object and hooks its events. It then hands one database call to Run, which prints the
' collected progress values and then either the result or the exception. Every command returns 1
' when setup fails or the call throws, and 0 otherwise.
Imports System.IO
Imports galvolin.common.database

''' <summary>Commands of 015_galvolincommondatabase: MSSQLFunktionen against the SQL Server that benutzer\sql.ini names.</summary>
Public Module Cmd015

    ''' <summary>
    ''' The Progress event fills this list and PrintProgress reads it; it is module-wide and not
    ''' cleared here, so values from earlier commands in the same process stay in it.
    ''' </summary>
    Private ReadOnly Progress As New List(Of Integer)

    ''' <summary>Sets the suite up (Cmd024) and makes MSSQLFunktionen, printing its events.</summary>
    Private Function Db(args As String(), count As Integer, usage As String) As MSSQLFunktionen
        Need(args, count, usage)
        ' When setup fails Db returns Nothing, and each caller turns that into exit code 1.
        If Not Cmd024.SetupSuite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")) Then Return Nothing
        Dim f As New MSSQLFunktionen()
        Console.WriteLine("Server: " & f.SQLServer & ", sa: " & f.SAUser)
        ' Progress values are only collected during the job and are printed once it ends.
        AddHandler f.Progress, Sub(v) Progress.Add(v)
        AddHandler f.ExecuteNonQuery, Sub(s, e) Console.WriteLine(" ExecuteNonQuery: " & e.AffectedRows & " rows")
        Return f
    End Function

    ''' <summary>Runs one job and prints what came back: its result or the exception with its inner error.</summary>
    Private Function Run(job As Func(Of Object)) As Integer
        Try
            Dim r = job()
            PrintProgress()
            ' A job that returns Nothing prints "(done)".
            Console.WriteLine("Result: " & If(r, "(done)").ToString())
            Return 0
        Catch ex As Exception
            PrintProgress()
            Console.WriteLine(ex.GetType().Name & ": " & ex.Message)
            ' Only one level of inner exception is printed.
            If ex.InnerException IsNot Nothing Then Console.WriteLine("  inner " & ex.InnerException.GetType().Name & ": " & ex.InnerException.Message)
            Return 1
        End Try
    End Function

    Private Sub PrintProgress()
        If Progress.Count = 0 Then Return
        ' Prints the count, the first four values and, when there are more, the last one; e.g.
        ' eleven events 0, 10, ..., 100 print "0 10 20 30 ... 100".
        Console.WriteLine("Progress: " & Progress.Count & " events: " & String.Join(" ", Progress.Take(4)) & If(Progress.Count > 4, " ... " & Progress.Last(), ""))
    End Sub

    <Command("db-create", "<database>  create the database if missing (CreateDatabase)")>
    Public Function Create(args As String()) As Integer
        Dim f = Db(args, 1, "db-create <database>")
        Return If(f Is Nothing, 1, Run(Function() f.CreateDatabase(args(0))))
    End Function

    <Command("db-exists", "<database>  is the database there (DatabaseExists)")>
    Public Function Exists(args As String()) As Integer
        Dim f = Db(args, 1, "db-exists <database>")
        Return If(f Is Nothing, 1, Run(Function() f.DatabaseExists(args(0))))
    End Function

    <Command("db-script", "<database> <file> | <database> -e <T-SQL>  run a script split on GO lines (RunScript / ExecuteScript)")>
    Public Function Script(args As String()) As Integer
        Dim f = Db(args, 2, "db-script <database> <file> | <database> -e <T-SQL>")
        If f Is Nothing Then Return 1
        ' With -e, all arguments after it are joined with CRLF into one script text.
        If args(1) = "-e" Then Return Run(Function() f.ExecuteScript(args(0), String.Join(vbCrLf, args.Skip(2))))
        Return Run(Function() f.RunScript(args(0), args(1)))
    End Function

    <Command("db-logins", "[ifmissing]  create the server logins RA001..RA250 (CreateServerLogins / CreateServerLoginsIfNotExists)")>
    Public Function Logins(args As String()) As Integer
        Dim f = Db(args, 0, "db-logins [ifmissing]")
        If f Is Nothing Then Return 1
        ' CreateServerLoginsIfNotExists gives no value, so the lambda returns Nothing and Run
        ' prints "(done)".
        If args.Length > 0 AndAlso args(0) = "ifmissing" Then Return Run(Function()
                                                                              f.CreateServerLoginsIfNotExists()
                                                                              Return Nothing
                                                                          End Function)
        Return Run(Function() f.CreateServerLogins())
    End Function

    <Command("db-grant", "<database>  app role, role SELVOLIO, 250 users and grants (CreateDatabaseLogins)")>
    Public Function Grant(args As String()) As Integer
        Dim f = Db(args, 1, "db-grant <database>")
        Return If(f Is Nothing, 1, Run(Function() f.CreateDatabaseLogins(args(0))))
    End Function

    <Command("db-version", "<database> create | check <version> <script> | save <version> <script>  version bookkeeping")>
    Public Function Version(args As String()) As Integer
        Dim f = Db(args, 2, "db-version <database> create | check <version> <script> | save <version> <script>")
        If f Is Nothing Then Return 1
        ' create needs only the database name, so the check for four arguments comes after it.
        If args(1) = "create" Then Return Run(Function() f.CreateVersionsVerwaltung(args(0)))
        Need(args, 4, "db-version <database> check|save <version> <script>")
        If args(1) = "check" Then Return Run(Function() f.VersionIsInstalled(args(0), args(2), args(3)))
        ' Any second argument other than create or check saves the version.
        Return Run(Function() f.SpeicherVersion(args(0), args(2), args(3)))
    End Function

    <Command("db-kstand", "<database> <module> [stand]  read (or set) a module's conversion stand (Get/SetKonvertierungsstand)")>
    Public Function KStand(args As String()) As Integer
        Dim f = Db(args, 2, "db-kstand <database> <module> [stand]")
        If f Is Nothing Then Return 1
        ' A third argument sets the stand, parsed with CInt; without one the stand is read.
        If args.Length > 2 Then Return Run(Function() f.SetKonvertierungsstand(args(0), args(1), CInt(args(2))))
        Return Run(Function() f.GetKonvertierungsstand(args(0), args(1)))
    End Function
End Module
