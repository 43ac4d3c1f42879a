' Console commands for the E-Versand program. ev-params parses a key=value parameter file through
' Program.ReadStartParams and prints the dispatch it describes. ev-officeapp builds attachments
' from file paths and hands them to Send.OfficeApp, comparing the outbox file count before and
' after.
Imports System.IO
Imports Selvolio.Central.EVersand

''' <summary>Commands of 028's program (Selvolio.Central.EVersand.exe): what a caller hands over, and the Office-app channel.</summary>
Public Module Cmd028Main

    <Command("ev-params", "<parameterfile>  the dispatch a parameter file of 012 (key=value lines) hands the E-Versand program (StartParams)")>
    Public Function EvParams(args As String()) As Integer
        Need(args, 1, "ev-params eversand.dat")
        ' The lines are decoded with Encoding.Default.
        Dim p = Selvolio.Central.EVersand.Program.ReadStartParams(File.ReadAllLines(args(0), System.Text.Encoding.Default))
        Console.WriteLine("Akte: " & p.AktenNr & "  Adresse: " & p.AdressNr & "  Betreff: " & p.Subject & "  Dateien löschen: " & p.DeleteFiles)
        For Each a In p.DocumentList
            Console.WriteLine("  " & a.Typ.ToString() & ": " & a.Dateipfad)
        Next
        Return 0
    End Function

    <Command("ev-officeapp", "<aktennr> <adressnr> <datei> [datei...]  hands documents to the Office app: manifest and files packed into the outbox (Send.OfficeApp)")>
    Public Function EvOfficeApp(args As String()) As Integer
        Need(args, 3, "ev-officeapp 12/26 5 brief.pdf")
        ' The first file becomes the Schriftsatz and every later one an Anlage. Paths are made
        ' absolute, and each title is the file name without its extension.
        Dim anlagen = args.Skip(2).Select(Function(f, i) New Anlage(Path.GetFullPath(f), Path.GetFileNameWithoutExtension(f), If(i = 0, Anlage.AnlagenTyp.Schriftsatz, Anlage.AnlagenTyp.Anlage))).ToList()
        Dim outbox = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "OfficeApp", "Outbox")
        ' A missing outbox counts as 0 files, so a newly created package shows as a rise in the
        ' count.
        Dim before = If(Directory.Exists(outbox), Directory.GetFiles(outbox).Length, 0)
        Dim ok = New Send().OfficeApp(args(0), CInt(args(1)), anlagen)
        Console.WriteLine("übergeben: " & ok & "  Pakete im Postausgang: " & before & " -> " & If(Directory.Exists(outbox), Directory.GetFiles(outbox).Length, 0))
        ' The exit code is 0 only when OfficeApp reports success.
        Return If(ok, 0, 1)
    End Function

End Module
