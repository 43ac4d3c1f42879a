' Console commands that read the central runtime through its static helpers and print what they
' return, each returning 0. Most take the current pool shortcut and user number from RMHelper and
' pass them, with a case number or a date range from the arguments, to the case, rights,
' confidentiality and calendar helpers. Two commands write files: central-nam refreshes the pool's
' name index and central-crypt writes its output file. No command here calls a setup step before
' using the helpers.
Imports System.IO
Imports SELVOLIO.Central
Imports SELVOLIO.Central.Masks

''' <summary>Commands of 030_SELVOLIOCentral: the facade over the runtime (paths, users, editions), case files and
''' rights, calendar export, name index, text blocks, mask definitions, file crypt, SQL settings.</summary>
Public Module Cmd030

    <Command("central-env", "  paths, pool, current user, licence number and edition flags of RMHelper")>
    Public Function Env030(args As String()) As Integer
        Console.WriteLine("Installed: " & RMHelper.IsSELVOLIOInstalled())
        Console.WriteLine("DatPath:   " & RMHelper.GetDatPath())
        Console.WriteLine("PoolPath:  " & RMHelper.GetPoolPath() & " (pool '" & RMHelper.GetRMCurrentPoolShortcut() & "')")
        Console.WriteLine("User:      " & RMHelper.GetRMCurrentUserNumber() & " " & RMHelper.GetRMCurrentUserName())
        Console.WriteLine("Licence:   " & RMHelper.GetRMLicenseNumber())
        Console.WriteLine("RM1/RM8/Compact/Internet: " & RMHelper.IsRM1() & "/" & RMHelper.IsRM8() & "/" & RMHelper.IsRMCompact() & "/" & RMHelper.IsRMInternetWorkplace())
        Return 0
    End Function

    <Command("central-users", "  users and clerks (RMHelper.GetRMUserShortInfoList / GetRMSBShortInfoList)")>
    Public Function Users030(args As String()) As Integer
        For Each u In RMHelper.GetRMUserShortInfoList()
            Console.WriteLine("User " & u.Number & " " & u.ShortCut & " " & u.Name)
        Next
        For Each sb In RMHelper.GetRMSBShortInfoList()
            Console.WriteLine("SB   " & sb.ToString())
        Next
        Return 0
    End Function

    <Command("central-reference", "<case-nr>  case file: description, clerk, rights and confidentiality of the current user")>
    Public Function Reference030(args As String()) As Integer
        Need(args, 1, "central-reference <case-nr>")
        Dim pool = RMHelper.GetRMCurrentPoolShortcut()
        Dim user = RMHelper.GetRMCurrentUserNumber()
        ' The case is fetched once through the buffered lookup, and that one object feeds Check,
        ' the short description and the clerk list; the rights and confidentiality checks take the
        ' pool and case number again instead.
        Dim akte = RMReferenceHelper.GetBufferedReference(pool, args(0))
        Console.WriteLine("Exists:    " & RMReferenceHelper.Check(akte))
        Console.WriteLine("Short:     " & RMReferenceHelper.GetReferenceShortDescription(akte, "<none>"))
        Console.WriteLine("SB:        " & String.Join(", ", RMReferenceHelper.GetReferenceSBs(akte)))
        Console.WriteLine("May view:  " & RMRightHelper.CanViewOrEditReference(user, RMHelper.GetDatPath(), pool, args(0)))
        Console.WriteLine("Protected: " & RMConfidentiality.IsProtectedReference(pool, args(0), user))
        Return 0
    End Function

    <Command("central-calendar", "<rmo-nr|sb> <from yyyy-MM-dd> <to yyyy-MM-dd>  case files of the exported appointments and deadlines")>
    Public Function Calendar030(args As String()) As Integer
        Need(args, 3, "central-calendar <rmo-nr|sb> <from> <to>")
        Dim pool = RMHelper.GetRMCurrentPoolShortcut()
        ' Date.Parse follows the current culture; a malformed date throws FormatException before
        ' either lookup runs.
        Dim from = Date.Parse(args(1)), till = Date.Parse(args(2))
        ' The same first argument, an RMO number or a clerk, and the same range serve both the
        ' appointment and the deadline lookups.
        For Each r In RMCalendarHelper.FindAppointmentReferences(args(0), pool, from, till)
            Console.WriteLine("Appointment: " & r.ParsedReferenceNumber & " " & r.ShortDescription)
        Next
        For Each r In RMCalendarHelper.FindDeadlineReferences(args(0), pool, from, till)
            Console.WriteLine("Deadline:    " & r.ParsedReferenceNumber & " " & r.ShortDescription)
        Next
        Return 0
    End Function

    <Command("central-nam", "[force]  refresh the name index files of the current pool (once a day unless forced)")>
    Public Function Nam030(args As String()) As Integer
        ' The handler is attached before the update starts, so progress raised while it runs is
        ' printed.
        AddHandler RMNAMFilesUpdater.UpdateProgress, Sub(s, e) Console.WriteLine("Progress: " & e.ToString())
        ' Only the exact, case-sensitive word 'force' sets the third argument; any other first
        ' argument behaves like none, so the once-a-day limit stays in effect.
        RMNAMFilesUpdater.UpdateNAMFiles(RMHelper.GetDatPath(), RMHelper.GetRMCurrentPoolShortcut(), args.Length > 0 AndAlso args(0) = "force")
        Console.WriteLine("Done")
        Return 0
    End Function

    <Command("central-phrase", "<file>  a text block as plain text and HTML (RMPhrase)")>
    Public Function Phrase030(args As String()) As Integer
        Need(args, 1, "central-phrase <file>")
        Dim phrase As New RMPhrase()
        Console.WriteLine("Loaded: " & phrase.Load(args(0)))
        Console.WriteLine("Text: " & phrase.ToText())
        Console.WriteLine("HTML: " & phrase.ToHtml())
        Return 0
    End Function

    <Command("central-msk", "<definition>  a mask list line (Type<TAB>File<TAB>/Comment<TAB>Key=Value;...) read by RMMSKInfo")>
    Public Function Msk030(args As String()) As Integer
        Need(args, 1, "central-msk <definition>")
        ' A shell passes a tab as the two characters \t, so they are replaced with a real tab
        ' before parsing: 'Type\tFile\t/Comment\tKey=Value' becomes four tab-separated fields.
        Dim info As New RMMSKInfo(args(0).Replace("\t", vbTab))
        Console.WriteLine("Valid: " & info.IsValid() & " | Type: " & info.MSKType.ToString() & " | File: " & info.FileName & " | Comment: " & info.Comment)
        Console.WriteLine("Columns: " & info.ColumnCount & " | Captions: " & String.Join(", ", info.ColumnCaptions) & " | Visible: " & String.Join(", ", info.VisibleColumnIndexes) & " | MaxRows: " & info.MaxRows)
        Return 0
    End Function

    <Command("central-crypt", "enc|dec <in-file> <out-file> <password>  encrypt or decrypt a file (RMCrypt)")>
    Public Function Crypt030(args As String()) As Integer
        Need(args, 4, "central-crypt enc|dec <in-file> <out-file> <password>")
        ' Only the exact word 'dec' decrypts; 'enc' and any other first word encrypt.
        If args(0) = "dec" Then
            Console.WriteLine("Decrypted: " & RMCrypt.DecryptFile(args(1), args(2), args(3)))
            Return 0
        End If
        Dim failure As Exception = Nothing
        ' Encryption works on streams: the output file is created, replacing one of the same name,
        ' before Encrypt runs, and Using closes both even when it fails. The failure comes back
        ' through the last argument rather than as an exception.
        Using input = File.OpenRead(args(1)), output = File.Create(args(2))
            Console.WriteLine("Encrypted: " & RMCrypt.Encrypt(input, output, args(3), failure) & If(failure Is Nothing, "", " " & failure.Message))
        End Using
        Return 0
    End Function

    <Command("central-sql", "  SQL Server settings of the workplace (RMSQLServerInfo.Load; no connection is opened)")>
    Public Function Sql030(args As String()) As Integer
        Dim info = RMSQLServerInfo.Load()
        Console.WriteLine("DataSource: " & info.DataSource & " | Integrated: " & info.IntegratedSecurity & " | User: " & info.UserName & " | Port: " & info.SQLServerPort)
        Return 0
    End Function

    <Command("central-combo", "  combo items of users, clerks and departments (RMComboBoxHelper)")>
    Public Function Combo030(args As String()) As Integer
        ' Users, clerks and departments are joined into one sequence and printed in that order,
        ' each through its ToString.
        For Each item In RMComboBoxHelper.CreateComboBoxItems_RMUsers().Concat(RMComboBoxHelper.CreateComboBoxItems_RMSBs()).Concat(RMComboBoxHelper.CreateComboBoxItems_RMReferate())
            Console.WriteLine(item.ToString())
        Next
        Return 0
    End Function
End Module
