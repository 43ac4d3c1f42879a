Imports System.IO
Imports galvolin.common.ramain

''' <summary>Commands of 024_galvolincommonramain: the suite's runtime (RARuntime) and its jobs.</summary>
Public Module Cmd024

    ''' <summary>
    ''' Sets the suite up as its main program does: points the workstation's registry values
    ''' (HKCU\Software\SELVOLIO\SELVOLIO\Global, Mono's registry) at dataDir\ra and starts RARuntime.
    ''' </summary>
    Public Function SetupSuite(dataDir As String) As Boolean
        Dim ra = Path.Combine(Path.GetFullPath(dataDir), "ra")
        Dim reg As New RAclsRegistry()
        reg.WriteUserInformationString("Global", "DatPath", Path.Combine(ra, "dat"))
        reg.WriteUserInformationString("Global", "ExePath", Path.Combine(ra, "exe"))
        reg.WriteUserInformationString("Global", "NetRAPath", Path.Combine(ra, "dat"))
        reg.WriteUserInformationString("Global", "BenutzerNummer", "1")
        Dim ok = RARuntime.Instance.RAReadPlatz_Benutzerini()
        If Not ok Then Console.WriteLine("Setup failed: " & RARuntime.Instance.RAErrorString)
        Return ok
    End Function

    Private Function DataDir() As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
    End Function

    <Command("ra-setup", "[data-dir]  start the runtime on the data folder; print paths, user and parameters")>
    Public Function Setup(args As String()) As Integer
        If Not SetupSuite(If(args.Length > 0, args(0), DataDir())) Then Return 1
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
End Module
