' Console commands for the per-user protocol, its user lookups and the file locker; each takes
' string arguments and returns 0. Write, Read, Purge and Users first call Setup, which starts the
' runtime from the data folder beside the executable and stores the absolute path data\ra\dat
' under the user's registry settings. LockFile skips Setup and works on any path it is given.
Imports System.IO
Imports galvolin.common.ramain
Imports SELVOLIO.Central.EWF.Protocol

''' <summary>Commands of 029_SELVOLIOCentralEWFProtocol: the per-user EWF protocol, its users and the lock file.</summary>
Public Module Cmd029

    ''' <summary>The runtime as the start sets it up, and the install check's value (HKCU\...\Global "Netrapath", in this spelling).</summary>
    Private Sub Setup()
        Dim data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        ' Throws instead of returning an error code, so no protocol call runs against a runtime
        ' that failed to start.
        If Not SetupSuite(data) Then Throw New InvalidOperationException("the runtime did not start")
        Call New RAclsRegistry().WriteUserInformationString("Global", "Netrapath", Path.Combine(Path.GetFullPath(data), "ra", "dat"))
    End Sub

    Private Sub Print(e As EWFProtocolEntry)
        Console.WriteLine(e.Date.ToString("yyyy-MM-dd HH:mm:ss") & " | " & e.RMUserNumber & " | " & e.RMUserName & " | " & e.Action & " | " & e.Application & " | " & e.Source & " | " & e.Way & " | " & e.Destination & " | " & e.InfoText & " | " & e.State)
    End Sub

    <Command("ewf-write", "<user-nr> <user-name> <application> <action> <source> <destination> <info> <state> [way]  append a protocol entry")>
    Public Function Write(args As String()) As Integer
        Need(args, 8, "ewf-write <user-nr> <user-name> <application> <action> <source> <destination> <info> <state> [way]")
        Setup()
        Dim protocol As New EWFProtocol(CInt(args(0)), args(1), args(2))
        ' A ninth argument is the optional way, passed third between source and destination:
        ' 'ewf-write 7 A App Act S D I St W' calls Write(Act, S, W, D, I, St), while eight
        ' arguments call Write(Act, S, D, I, St).
        If args.Length > 8 Then
            protocol.Write(args(3), args(4), args(8), args(5), args(6), args(7))
        Else
            protocol.Write(args(3), args(4), args(5), args(6), args(7))
        End If
        Console.WriteLine(protocol.ProtocolFile)
        ' Reads the protocol file back so the output shows its last line as stored.
        Console.WriteLine(File.ReadAllLines(protocol.ProtocolFile).Last())
        Return 0
    End Function

    <Command("ewf-read", "<user-nr> [application]  a user's protocol of the last two years")>
    Public Function Read(args As String()) As Integer
        Need(args, 1, "ewf-read <user-nr> [application]")
        Setup()
        For Each e In EWFProtocol.GetEntries(CInt(args(0)), If(args.Length > 1, args(1), ""))
            Print(e)
        Next
        Return 0
    End Function

    <Command("ewf-purge", "<user-nr>  delete the yearly protocol files from 2022 up to three years back")>
    Public Function Purge(args As String()) As Integer
        Need(args, 1, "ewf-purge <user-nr>")
        Setup()
        ' Wait blocks until the delete task finishes, so the listing below sees the purged folder;
        ' a failure inside the task surfaces here wrapped in an AggregateException.
        EWFProtocol.DeleteOutdatedProtocolFilesAsync(CInt(args(0))).Wait()
        For Each f In Directory.GetFiles(EWFProtocol.GetProtocolPath(CInt(args(0))), "EWFProtocol*")
            Console.WriteLine("left: " & Path.GetFileName(f))
        Next
        Return 0
    End Function

    <Command("ewf-users", "[user-nr]  the users for display, one user and the current user's number")>
    Public Function Users(args As String()) As Integer
        Setup()
        For Each u In EWFProtocolHelper.GetRMUserShortInfos()
            Console.WriteLine(u.DisplayText)
        Next
        If args.Length > 0 Then
            Dim one = EWFProtocolHelper.GetRMUserShortInfo(CInt(args(0)))
            Console.WriteLine("User " & args(0) & ": " & If(one Is Nothing, "(none)", one.ToString()))
        End If
        Console.WriteLine("Current: " & EWFProtocolHelper.GetRMCurrentUserNumber())
        Return 0
    End Function

    <Command("ewf-lock", "<file> <content>  lock a file, lock it again, unlock it")>
    Public Function LockFile(args As String()) As Integer
        Need(args, 2, "ewf-lock <file> <content>")
        ' Lock and Unlock each run twice on the same path, so the output shows what a repeated
        ' call returns and whether unlocking leaves the file in place.
        Console.WriteLine("Lock: " & Locker.Lock(args(0), args(1)))
        Console.WriteLine("IsLocked: " & Locker.IsLocked(args(0)) & ", IsLockedByMe: " & Locker.IsLockedByMe(args(0)))
        Console.WriteLine("Lock again: " & Locker.Lock(args(0), args(1)))
        Console.WriteLine("Unlock: " & Locker.Unlock(args(0)) & ", IsLockedByMe: " & Locker.IsLockedByMe(args(0)) & ", exists: " & File.Exists(args(0)))
        Console.WriteLine("Unlock again: " & Locker.Unlock(args(0)))
        Return 0
    End Function
End Module
