' Three console commands exercise output helpers. out-log writes one entry through a Logger bound
' to an absolute log path, flushes it, shuts down the log4net repository named after that file and
' then prints the file. out-unique prints a free file name, and out-settings prints four
' environment settings on one line.
Imports System.IO
Imports galvolin.common.out

''' <summary>Commands of 019_galvolincommonout: log files (log4net), unique file names, output settings.</summary>
Public Module Cmd019

    <Command("out-log", "<logfile> <info|warn|error> <text>  Logging.Logger: one entry through the embedded log4net template")>
    Public Function Log(args As String()) As Integer
        Need(args, 3, "out-log <logfile> <info|warn|error> <text>")
        ' GetFullPath makes the name absolute, so a relative argument and its absolute form name
        ' the same log; the repository shut down below is found by this same LogFilename.
        Dim logger As New Logging.Logger(Path.GetFullPath(args(0)))
        Select Case args(1)
            Case "warn" : logger.LogWarning(args(2))
            Case "error" : logger.LogError(args(2))
            ' Any level text other than warn or error, including a misspelt one, is logged as
            ' info.
            Case Else : logger.LogInfo(args(2))
        End Select
        logger.Flush()
        ' Shutting the repository down after Flush closes its appenders, so ReadAllText sees the
        ' complete file.
        log4net.LogManager.GetRepository(logger.LogFilename).Shutdown()
        Console.Write(File.ReadAllText(logger.LogFilename))
        Return 0
    End Function

    <Command("out-unique", "<dir> <name> <ext>  General.FileSystem.MakeUniqueFilename: the first free name (name, name (1), ...)")>
    Public Function Unique(args As String()) As Integer
        Need(args, 3, "out-unique <dir> <name> <ext>")
        Console.WriteLine(General.FileSystem.MakeUniqueFilename(args(0), args(1), args(2)))
        Return 0
    End Function

    <Command("out-settings", "  RMEnvironment: PDF save mode, preferred word processor, Office engines (no Office here)")>
    Public Function Settings(args As String()) As Integer
        Console.WriteLine("PDFSaveMode: " & RMEnvironment.PrintingSettings.PDFSaveMode().ToString() &
                          " | BevorzugteTV: " & RMEnvironment.TVSettings.BevorzugteTV.ToString() &
                          " | Word engine: " & RMEnvironment.MSOffice.WordPDFConversionEngine.ToString() &
                          " | Excel engine: " & RMEnvironment.MSOffice.ExcelPDFConversionEngine.ToString())
        Return 0
    End Function
End Module
