' Loads and saves ComfoBox pick-list definitions and their options. Every command first runs
' Cmd024.SetupSuite on the data folder beside the program and exits with 1 if that fails. Load
' resolves the argument and hands back, through ByRef, the service it used, so a later save goes
' through the same service. combo-save rebuilds the rows from the arguments. combo-options changes
' the drop-down and default settings. Both print the stored files afterwards.
Imports System.IO
Imports galvolin.common.ramain
Imports Selvolio.RaComfoBox.DataProvider.Model

''' <summary>Commands of 046_SelvolioRaComfoBoxDataProviderMo: the ComfoBox pick lists (mas\masken.dat, *.msk).</summary>
Public Module Cmd046

    Private Function Setup() As Boolean
        ' The data folder is the "data" subfolder of the program's base directory.
        Return Cmd024.SetupSuite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))
    End Function

    ''' <summary>A number is a mask id (through the factory, so merged ids too), else a mask name.</summary>
    Private Function Load(idOrName As String, ByRef service As IComfoBoxService) As RaComfoBoxDefinition
        Dim id As Integer
        If Integer.TryParse(idOrName, id) Then
            service = RaComfoBoxDefinitionServiceFactory.Create(id)
            Return service.GetDefinitionById(id)
        End If
        ' A non-numeric argument is looked up by name with a plain service.
        service = New RaComfoBoxDefinitionService()
        Return service.GetDefinitionByName(idOrName)
    End Function

    Private Sub Show(definition As RaComfoBoxDefinition)
        Console.WriteLine("Id " & definition.Id & " " & definition.Name & " """ & definition.Title & """ from " & definition.SourceInfo)
        Console.WriteLine("Columns: " & String.Join(", ", definition.ColumnDefinitions.Select(Function(c) c.Name & "(" & c.DataSize & ")")))
        Console.WriteLine("MaxRows " & definition.MaxRows & ", NumberChoice " & definition.NumberChoice & ", DropDownByFocus " & definition.DropDownByFocus & ", Default " & definition.DefaultValue)
        Dim selected As Integer
        ' CreateContent returns the table and sets the selected row index through its ByRef
        ' argument.
        Dim table = definition.CreateContent(selected)
        Console.WriteLine(String.Join(" | ", table.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName)))
        For Each row As DataRow In table.Rows
            Console.WriteLine(String.Join(" | ", row.ItemArray))
        Next
        Console.WriteLine("Selected row: " & selected)
    End Sub

    <Command("combo-load", "<id|name>  a pick list (masken.dat, .msk, Masken.ini) and its content table")>
    Public Function LoadList(args As String()) As Integer
        Need(args, 1, "combo-load <id|name>")
        If Not Setup() Then Return 1
        Dim service As IComfoBoxService = Nothing
        Dim definition = Load(args(0), service)
        If definition Is Nothing Then
            Console.WriteLine("No pick list " & args(0))
            Return 1
        End If
        Show(definition)
        Return 0
    End Function

    <Command("combo-save", "<id|name> [+] [row ...]  save rows (columns split by '|'; + adds them to the loaded rows); 10000 the merged list")>
    Public Function SaveList(args As String()) As Integer
        Need(args, 1, "combo-save <id|name> [+] [row ...]")
        If Not Setup() Then Return 1
        Dim service As IComfoBoxService = Nothing
        Dim definition = Load(args(0), service)
        If definition Is Nothing Then
            ' An unknown list is handed on as it is, so the service gives its own answer.
            definition = New RaComfoBoxDefinition()
            service = New RaComfoBoxDefinitionService()
        End If
        Dim rows = args.Skip(1).ToList()
        ' A "+" as the first row argument switches to appending; without it, the given rows
        ' replace the loaded ones.
        Dim append = rows.Count > 0 AndAlso rows(0) = "+"
        ' At least one column, even for a definition with no column definitions, such as a new
        ' empty one.
        Dim cols = Math.Max(1, definition.ColumnDefinitions.Count)
        ' Each row is split at "|" and padded with empty strings to the column count; extra fields
        ' are kept. With 3 columns, "a|b" becomes a, b, "" and "a|b|c|d" keeps four fields.
        Dim given = rows.Skip(If(append, 1, 0)).Select(Function(r) r.Split("|"c).Concat(Enumerable.Repeat("", cols)).Take(Math.Max(cols, r.Split("|"c).Length)).ToArray())
        ' ToList runs the lazy query before Rows is assigned, so appending reads the rows as they
        ' were loaded.
        definition.Rows = If(append, definition.Rows.Concat(given), given).ToList()
        ' Waits for the asynchronous save to finish before the file is read back.
        service.SaveDefinitionAsync(definition, False).GetAwaiter().GetResult()
        Console.WriteLine(definition.SourceInfo & ":")
        ' The list file is read back as code page 1252.
        Console.Write(System.IO.File.ReadAllText(definition.SourceInfo, System.Text.Encoding.GetEncoding(1252)))
        Return 0
    End Function

    <Command("combo-options", "<id|name> <J|N> [default]  save the user's options (Masken.ini) and the list's first line")>
    Public Function SaveOptions(args As String()) As Integer
        Need(args, 2, "combo-options <id|name> <J|N> [default]")
        If Not Setup() Then Return 1
        Dim service As IComfoBoxService = Nothing
        Dim definition = Load(args(0), service)
        If definition Is Nothing Then
            Console.WriteLine("No pick list " & args(0))
            Return 1
        End If
        ' Only an exact "J" turns drop-down-on-focus on; anything else turns it off.
        definition.DropDownByFocus = args(1) = "J"
        ' Without a third argument, the default is set to Nothing.
        definition.DefaultValue = If(args.Length > 2, args(2), Nothing)
        service.SaveOptionsAsync(definition).GetAwaiter().GetResult()
        ' The user's Masken.ini path is built from the pool path, "Benutzer" and the current
        ' user's number, then the file is printed.
        Dim ini = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer", RARuntime.Instance.RABenutzer.lNummer.ToString(), "Masken.ini")
        Console.WriteLine(ini & ":")
        Console.WriteLine(System.IO.File.ReadAllText(ini))
        Console.WriteLine(definition.SourceInfo & ": " & System.IO.File.ReadAllLines(definition.SourceInfo, System.Text.Encoding.GetEncoding(1252))(0))
        Return 0
    End Function
End Module
