' Commands drive the suite's runtime, a singleton reached through RARuntime.Instance that is
' configured from per-user registry values. SetupSuite writes those values for a data folder,
' refreshes the runtime and reads the workstation and user settings, and it remembers the folder
' so that repeated calls return at once. Runtime wraps SetupSuite with the default data folder
' beside the executable and throws if setup fails. Every command except ra-filetype calls one of
' the two first. The commands then work on ini files, registry values, users and rights, licence
' data, case locks, data pools, module versions, the address protocol or program starts.
Imports System.IO
Imports galvolin.common.contracts
Imports galvolin.common.ramain

''' <summary>Commands of 024_galvolincommonramain: the suite's runtime (RARuntime) and its jobs.</summary>
Public Module Cmd024

    ''' <summary>
    ''' Sets the suite up as its main program does: points the workstation's registry values
    ''' (HKCU\Software\SELVOLIO\SELVOLIO\Global, Mono's registry) at dataDir\ra and starts RARuntime.
    ''' </summary>
    Public Function SetupSuite(dataDir As String) As Boolean
        ' GetFullPath before Combine makes the cached key absolute, so 'data' and its full path
        ' count as the same folder.
        Dim ra = Path.Combine(Path.GetFullPath(dataDir), "ra")
        ' Set up once a folder: the start does it before every command, some commands again on another folder.
        If ra = setUpOn Then Return True
        Dim reg As New RAclsRegistry()
        reg.WriteUserInformationString("Global", "DatPath", Path.Combine(ra, "dat"))
        reg.WriteUserInformationString("Global", "ExePath", Path.Combine(ra, "exe"))
        reg.WriteUserInformationString("Global", "NetRAPath", Path.Combine(ra, "dat"))
        reg.WriteUserInformationString("Global", "ExeRA", Path.Combine(ra, "exe"))
        reg.WriteUserInformationString("Global", "BenutzerNummer", "1")
        ' The logging part (021) and 029 read these names in this spelling; Mono's registry tells case apart.
        reg.WriteUserInformationString("Global", "Datpath", Path.Combine(ra, "dat"))
        reg.WriteUserInformationString("Global", "Exera", Path.Combine(ra, "exe"))
        reg.WriteUserInformationString("Global", "Benutzernummer", "1")
        reg.WriteUserInformationString("Global", "Netrapath", Path.Combine(ra, "dat"))
        ' The pool's case files are in the participant model (Konvertierungsstand.Beteiligungsmodell = 46).
        reg.WriteUserInformationString("Global", "Konvertierungsstand", "46")
        ' The runtime reads its paths once; RARefresh makes it read them again for another folder.
        RARuntime.Instance.RARefresh()
        ' This reads the workstation and user settings under the new paths, and its result decides
        ' whether the folder is cached.
        Dim ok = RARuntime.Instance.RAReadPlatz_Benutzerini()
        If Not ok Then Console.WriteLine("Setup failed: " & RARuntime.Instance.RAErrorString)
        ' On failure the cache is cleared, so the next call repeats the whole setup instead of
        ' returning True.
        setUpOn = If(ok, ra, Nothing)
        Return ok
    End Function

    ''' <summary>
    ''' Holds the full ra folder of the last successful setup, or Nothing; it is shared by every
    ''' command in the process.
    ''' </summary>
    Private setUpOn As String

    Private Function Runtime() As RARuntime
        ' The default folder is 'data' beside the executable; after a successful first call on
        ' that folder, later calls return at once.
        If Not SetupSuite(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")) Then Throw New InvalidOperationException("the runtime did not start")
        Return RARuntime.Instance
    End Function

    <Command("ra-setup", "[data-dir]  start the runtime on the data folder; print paths, user and parameters")>
    Public Function Setup(args As String()) As Integer
        ' ra-setup may name another folder, in which case SetupSuite rewrites the registry and
        ' refreshes the runtime for it.
        If Not SetupSuite(If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data"))) Then Return 1
        ' The printed paths, SQL server, user and parameter come from the runtime that this setup
        ' just refreshed.
        With RARuntime.Instance
            Console.WriteLine("DatPath:  " & .RAPlatz.sDatPath)
            Console.WriteLine("PoolPath: " & .RAPlatz.sPoolPath)
            Console.WriteLine("ExePath:  " & .RAPlatz.sExePath)
            Console.WriteLine("SQL:      " & .RAPlatz.sSQLServerName & " / " & .RAPlatz.sSQLServerBenutzer)
            Console.WriteLine("User:     " & .RABenutzer.lNummer & " " & .RABenutzer.sName)
            Console.WriteLine("RADat(199): " & .RADat(199))
        End With
        Return 0
    End Function

    <Command("ra-ini", "get <section> <entry> <default> <ini> | int ... | bool ... | set <file> <section> <entry> <value> | put <section> <entry> <value> <ini>")>
    Public Function Ini(args As String()) As Integer
        Need(args, 4, "ra-ini get|int|bool|set|put ...")
        Dim rt = Runtime()
        Select Case args(0)
            ' get, int, bool and put take the ini file as their fifth argument, after section,
            ' entry and default or value.
            Case "get" : Console.WriteLine(rt.RAGetProfile(args(1), args(2), args(3), args(4)))
            Case "int" : Console.WriteLine(rt.RAGetProfileInteger(args(1), args(2), CInt(args(3)), args(4)))
            ' CBool follows VB conversion rules, so 'True', 'false', '-1' or '0' are all accepted
            ' as the default.
            Case "bool" : Console.WriteLine(rt.RAGetProfileBoolean(args(1), args(2), CBool(args(3)), args(4)))
            Case "set"
                Need(args, 5, "ra-ini set <file> <section> <entry> <value>")
                ' After Save a new IniReader reads the file again, so the printout shows what
                ' reached the disk rather than the in-memory reader.
                Dim reader As New IniReader(args(1))
                reader.SetEntry(args(2), args(3), args(4))
                reader.Save()
                For Each e In New IniReader(args(1)).GetEntries(args(2))
                    Console.WriteLine(e.Key & "=" & e.Value)
                Next
            Case "put"
                rt.RAPutProfile(args(1), args(2), args(3), args(4))
                Console.WriteLine("written")
        End Select
        Return 0
    End Function

    <Command("ra-reg", "<value-name>  a value of HKCU\Software\SELVOLIO\SELVOLIO\Global (RAclsRegistry and RARegistry)")>
    Public Function Reg(args As String()) As Integer
        Need(args, 1, "ra-reg <value-name>")
        Runtime()
        Dim value As String = String.Empty
        ' The same value is read through both registry classes so their results can be compared
        ' side by side.
        Dim rc = New RAclsRegistry().QueryUserInformationString("Global", args(0), value)
        Dim value2 As String = String.Empty
        Dim found = RARegistry.CurrentUser.TryGetValue(args(0), value2)
        Console.WriteLine("RAclsRegistry: " & rc & " " & value)
        Console.WriteLine("RARegistry:    " & found & " " & value2)
        Return 0
    End Function

    <Command("ra-users", "[right-number]  the user list (benutzer.ini, rechte.ini) and the current user's rights")>
    Public Function Users(args As String()) As Integer
        Dim rt = Runtime()
        Using list As New RABenutzerListe(True, False)
            For Each user As IRABenutzer In list
                ' With a right number, each user's line ends with that right; the integer is cast
                ' straight to Rechtvariable, so any number is passed on.
                Console.WriteLine(user.ToString().Trim() & If(args.Length > 0, " right " & args(0) & ": " & user.HatProgrammRechtI(CType(CInt(args(0)), Rechtvariable)), ""))
            Next
        End Using
        Console.WriteLine("Current: " & rt.RABenutzer.lNummer & " " & rt.RABenutzer.sName)
        If args.Length > 0 Then Console.WriteLine("RAIsRecht(" & args(0) & "): " & rt.RAIsRecht(CType(CInt(args(0)), Rechtvariable)))
        Console.WriteLine("RAIsRechtII(RECHT_KANZLEI_UEBERSICHT): " & rt.RAIsRechtII(RARechteII.RECHT_KANZLEI_UEBERSICHT))
        Return 0
    End Function

    <Command("ra-licence", "[customer-number]  licence state after RAbStartModul(MOD_MAIN); check digits of a customer number")>
    Public Function Licence(args As String()) As Integer
        Dim rt = Runtime()
        ' The licence fields below are read after this RAbStartModul call, as the command's help
        ' describes.
        Console.WriteLine("RAbStartModul(0): " & rt.RAbStartModul(0, 0))
        Dim lizenz = rt.RALizenz
        Console.WriteLine("Licence: " & Trim(lizenz.Nam) & ", demo=" & lizenz.Demo & ", seats=" & lizenz.Anzahl & ", files=" & lizenz.Akten)
        Console.WriteLine("RAlLizenz2001: " & rt.RAlLizenz2001 & ", seats licensed: " & rt.RAlLizensierteArbeitsplaetze)
        ' Counts the set bits over the characters of Modul: each character code is turned into a
        ' binary string and its '1's are counted, e.g. 'A' (65, 1000001) adds 2; a Nothing Modul
        ' counts 0.
        Console.WriteLine("Module bits set: " & (From c In If(lizenz.Modul, "") Select Convert.ToString(AscW(c), 2).Count(Function(b) b = "1"c)).Sum())
        Console.WriteLine("RAb_ModulIstLizenziert(12): " & rt.RAb_ModulIstLizenziert(12))
        If args.Length > 0 Then Console.WriteLine("RACheckKndNr(" & args(0) & "): " & rt.RACheckKndNr(args(0)))
        Return 0
    End Function

    <Command("ra-seats", "[lock <case-number> | unlock <case-number>]  users holding a seat; take or drop a case lock")>
    Public Function Seats(args As String()) As Integer
        Runtime()
        If args.Length >= 2 Then
            Dim locks As New RAclsSperren()
            Dim ka As Short
            Dim record As New RAclsLockDat()
            ' ka is passed to OpenLock and then to every later lock call, ending with
            ' CloseLockDat, on both the lock and the unlock paths.
            locks.OpenLock(args(1), ka)
            If args(0) = "lock" Then
                record.lBenutzerNr = RARuntime.Instance.RABenutzer.lNummer
                ' The record stored for a new lock holds the current user's number and a count of
                ' 1.
                record.lWieOft = 1
                locks.PutLock(args(1), ka, record)
            Else
                Dim text As String = String.Empty
                ' Any first argument other than 'lock' takes the unlock path.
                locks.LoeschLock(args(1), 0, text)
            End If
            ' The record is read back after the change, so the printout shows the stored state.
            locks.GetLock(args(1), ka, record)
            locks.CloseLockDat(ka)
            Console.WriteLine("Lock " & args(1) & ": user " & record.lBenutzerNr & ", count " & record.lWieOft)
        End If
        Console.WriteLine("Active users: " & String.Join(",", New RACheck().GetActiveUsers(ActiveUserType.eAUTypeRA, False)))
        Return 0
    End Function

    <Command("ra-pools", "[write]  the data pools of <Dat>\standard\pool.txt; write the list and the pool files back")>
    Public Function Pools(args As String()) As Integer
        Runtime()
        Dim list As New DatenPoolCollection()
        ' Each pool is printed with its name, path and active flag.
        For Each pool As DatenPoolInfo In list
            Console.WriteLine(pool.sDatenPoolName & " | " & pool.sPath & " | active=" & pool.bAktiv)
        Next
        If args.Length > 0 AndAlso args(0) = "write" Then
            ' The list file is saved first, then the pool files, and each call's result is
            ' printed.
            Console.WriteLine("WritePoolTXT: " & list.WritePoolTXT() & ", DatenPoolsSpeichern: " & list.DatenPoolsSpeichern())
        End If
        Return 0
    End Function

    <Command("ra-version", "<module> <feature> <version>  request a module version and run a migration (RAModuleVersionControl.ini)")>
    Public Function Version(args As String()) As Integer
        Need(args, 3, "ra-version <module> <feature> <version>")
        Runtime()
        ' CInt converts the version, so a non-numeric argument throws before the controller is
        ' built.
        Dim control As New RAVersionControl.CRAVersionControl(args(0), args(1), CInt(args(2)))
        ' The calls run in the order request, begin running, begin migration and end migration,
        ' and each result is printed.
        Console.WriteLine("requireVersion: " & control.requireVersion(True).ToString())
        Console.WriteLine("beginRunningVersion: " & control.beginRunningVersion("start"))
        Console.WriteLine("beginMigration: " & control.beginMigration().ToString())
        Console.WriteLine("endMigration: " & control.endMigration(True))
        Return 0
    End Function

    <Command("ra-addrprot", "<address-number> <access-type> <comment> [temp]  a line of the address change protocol")>
    Public Function AddressProtocol(args As String()) As Integer
        Need(args, 3, "ra-addrprot <address-number> <access-type> <comment> [temp]")
        Runtime()
        ' Any fourth argument marks the address as temporary, whatever its text.
        Dim entry As New AddressProtocolEntry(args(0), args(2)) With {.AccessType = args(1), .IsTemporaryAddress = args.Length > 3}
        ' The factory is created late-bound by name through CreateObject, so Instance and Write
        ' are resolved at run time.
        Dim factory = CreateObject("galvolin.common.ramain.AddressProtocolWriterFactory")
        factory.Instance.Write(entry)
        ' Protocol files of temporary addresses are read from zadr under the pool path, all others
        ' from adr.
        Dim folder = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, If(entry.IsTemporaryAddress, "zadr", "adr"))
        For Each f In Directory.GetFiles(folder)
            ' The last line of each file in that folder is printed to show the entry just written.
            Console.WriteLine(f & ": " & File.ReadAllLines(f).Last())
        Next
        Return 0
    End Function

    <Command("ra-filetype", "<file>  the file type by content, and its extension")>
    Public Function FileKind(args As String()) As Integer
        Need(args, 1, "ra-filetype <file>")
        ' The file type is found from the file's content and then mapped to its extension.
        Dim type = RAFileHelper.GetFileType(args(0))
        Console.WriteLine(type.ToString() & " " & RAFileHelper.GetFileExtension(type))
        Return 0
    End Function

    <Command("ra-exec", "<program-or-document>  start a program or document (Win32: runs up to CreateProcess/ShellExecute)")>
    Public Function Exec(args As String()) As Integer
        Need(args, 1, "ra-exec <program-or-document>")
        Runtime()
        Console.WriteLine("RAExecute: " & New RAclsProgramStart().RAExecute(args(0)).ToString())
        Console.WriteLine("RASendTo32RA: " & RARuntime.Instance.RASendTo32RA())
        Return 0
    End Function
End Module
