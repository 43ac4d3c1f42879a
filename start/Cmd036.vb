' Commands for the legacy databases. One prints connection strings from the workstation's SQL
' settings; the other opens an Entity Framework context and counts one table of the chosen
' database. Both start the runtime first, because the strings come from its settings. The Pool
' helper turns the optional pool argument into the value the connection-string builders take.
Imports System.Data.Entity
Imports Selvolio.Data.Entity.Legacy

''' <summary>Commands of 036_SelvolioDataEntityLegacy: connection strings (LibFactory) and the EF contexts over the legacy databases.</summary>
Public Module Cmd036

    ''' <summary>The pool argument: absent or "-" is Nothing (pool from the workstation's paths), "''" the plain database.</summary>
    Private Function Pool(args As String(), index As Integer) As String
        ' Example: a missing argument or "-" gives Nothing, and any other text, "''" included, is
        ' passed through unchanged.
        Return If(args.Length > index AndAlso args(index) <> "-", args(index), Nothing)
    End Function

    <Command("ef-connstr", "<selvolio|selvolio-sql|eloakte|kalender> [pool|-] [mars] [admin]  connection string from the workstation's SQL settings (LibFactory)")>
    Public Function ConnStr(args As String()) As Integer
        Need(args, 1, "ef-connstr <selvolio|selvolio-sql|eloakte|kalender> [pool|-] [mars] [admin]")
        Cmd024.SetupSuite(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        ' The flags are matched exactly anywhere in the arguments, so their order does not matter.
        Dim mars = args.Contains("mars"), admin = args.Contains("admin")
        Select Case args(0)
            Case "selvolio" : Console.WriteLine(LibFactory.GetSelvolioConnectionString(Pool(args, 1), mars))
            ' Only the selvolio-sql string takes the admin flag; eloakte and kalender ignore the
            ' pool and both flags.
            Case "selvolio-sql" : Console.WriteLine(LibFactory.GetSelvolioSqlConnectionString(Pool(args, 1), admin, mars))
            Case "eloakte" : Console.WriteLine(LibFactory.GetEloAkteConnectionString())
            Case "kalender" : Console.WriteLine(LibFactory.GetKalenderConnectionString())
            Case Else : Throw New ArgumentException("unknown database: " & args(0))
        End Select
        Return 0
    End Function

    <Command("ef-query", "<selvolio|eloakte|kalender> [pool|-]  open the context and count tblAkten / tblElo__Knoten / Calendars")>
    Public Function Query(args As String()) As Integer
        Need(args, 1, "ef-query <selvolio|eloakte|kalender> [pool|-]")
        Cmd024.SetupSuite(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
        Try
            Select Case args(0)
                Case "selvolio"
                    Using context As New SelvoLioContext(LibFactory.GetSelvolioConnectionString(Pool(args, 1)))
                        ' Count on the DbSet sends a COUNT query to the server, so this line is
                        ' where connection failures surface.
                        Console.WriteLine("tblAkten: " & context.tblAkten.Count())
                    End Using
                Case "eloakte"
                    Using context As New RaEloakteContext(LibFactory.GetEloAkteConnectionString())
                        Console.WriteLine("tblElo__Knoten: " & context.tblElo__Knoten.Count())
                    End Using
                Case "kalender"
                    Using context As New RaKalenderContext(LibFactory.GetKalenderConnectionString())
                        Console.WriteLine("Calendars: " & context.Calendars.Count())
                    End Using
                ' The When filter lets this ArgumentException pass through instead of being
                ' printed as a database error.
                Case Else : Throw New ArgumentException("unknown database: " & args(0))
            End Select
            Return 0
        Catch ex As Exception When Not TypeOf ex Is ArgumentException
            ' SQL Server does not run here: print what the query met on its way to the server.
            Dim e = ex
            ' The whole InnerException chain is printed, outermost first, each entry with its full
            ' type name and message.
            While e IsNot Nothing
                Console.WriteLine(e.GetType().FullName & ": " & e.Message)
                e = e.InnerException
            End While
            Return 1
        End Try
    End Function
End Module
