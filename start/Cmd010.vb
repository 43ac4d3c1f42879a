' Exercises the word-processing helpers from the console: barcode round trip, deadline
' placeholders, inline calculations, attachment archives, XJustiz and EGVP export, printer
' settings and party-role placeholders. Most commands pass arguments straight in and print what
' comes back. The file-based ones resolve paths to full paths first and list what was written. The
' printer command opens a modal dialog and drives it with a timer that clicks refresh and OK.
Imports System.IO
Imports System.IO.Compression
Imports galvolin.tvp

''' <summary>Commands of 010_galvolintvp (word processing): file-number barcodes, deadline placeholders, calculations in text,
''' attachment archives, XJustiz messages.</summary>
Public Module Cmd010

    <Command("tvp-barcode", "<aktennr> <adressnr> <teilnummern>  barcode text of a case/address label and its decoding (clsBarcode)")>
    Public Function Barcode(args As String()) As Integer
        Need(args, 3, "tvp-barcode 12/03-4 56 7;89")
        ' The text is encoded, then decoded again into the three outputs, so the printout shows
        ' the round trip.
        Dim code = galvolin.tvp.Barcode.clsBarcode.FormatBarcodeString(args(0), args(1), args(2))
        Dim akte As String = Nothing, adresse As String = Nothing, teile As String = Nothing
        Dim ok = galvolin.tvp.Barcode.clsBarcode.DecodeBarcode(code, akte, adresse, teile)
        Console.WriteLine("Barcode: " & code & "  Akte: " & akte & "  Adresse: " & adresse & "  Teile: " & teile)
        Return If(ok, 0, 1)
    End Function

    <Command("tvp-frist", "<text>  replaces !FristNN placeholders by the due date, moved off weekends and holidays (Fristersetzung)")>
    Public Function Frist(args As String()) As Integer
        Need(args, 1, "tvp-frist ""Zahlung bis !Frist14""")
        Dim text = args(0)
        ' The call's return value is not used; whatever the call leaves in text is printed.
        Fristersetzung.Ersetze_Frist(text, True)
        Console.WriteLine(text)
        Return 0
    End Function

    <Command("tvp-rechne", "<text>  computes the calculations in a text block from ""&&"" on, e.g. (100+20), and puts in the results (TKalk)")>
    Public Function Rechne(args As String()) As Integer
        Need(args, 1, "tvp-rechne ""&&a Betrag (100+20) EUR""")
        Dim k As New galvolin.tvp.tkalk.TKalk()
        Dim fehler = k.BerechneUndErsetze(args(0))
        Console.WriteLine(k.BerechneterStrRTF)
        Console.WriteLine("Rechenfehler: " & fehler)
        ' Any nonzero error count gives exit code 1.
        Return If(fehler = 0, 0, 1)
    End Function

    <Command("tvp-zip", "<name> <file>...  packs attachments into the .zi_ archive of a mail and prints the hint text (Helper)")>
    Public Function Zip(args As String()) As Integer
        Need(args, 2, "tvp-zip Anlagen a.pdf b.pdf")
        ' Full paths resolve relative names against the current directory before the helper sees
        ' them.
        Dim files = args.Skip(1).Select(Function(f) Path.GetFullPath(f)).ToList()
        Dim archiv = Helper.GetTempZipFileArchiv(files, args(0))
        Console.WriteLine(archiv)
        ' The finished archive is reopened read-only to list each entry with its uncompressed
        ' length.
        Using z = ZipFile.OpenRead(archiv)
            For Each e In z.Entries
                Console.WriteLine("  " & e.FullName & " " & e.Length)
            Next
        End Using
        Console.WriteLine(Helper.GetTempZipFileArchivHinweisText(files, args(0)).Trim())
        Return 0
    End Function

    <Command("tvp-xjustiz", "<file.xml>  writes an empty XJustiz message with its HTML preview and reads it back (XmlFunctions)")>
    Public Function XJustiz(args As String()) As Integer
        Need(args, 1, "tvp-xjustiz nachricht.xml")
        Dim f As New XmlFunctions With {.Path = Path.GetFullPath(args(0))}
        ' An older file at the target is deleted first, so the read-back below cannot pick up
        ' stale content.
        If File.Exists(f.Path) Then File.Delete(f.Path)
        Dim xml = f.xml_serialize(New XJustiz_Daten())
        Console.WriteLine(xml)
        ' The preview path is the XML path with its extension changed to .htm.
        Console.WriteLine("Vorschau: " & Path.ChangeExtension(f.Path, ".htm"))
        Dim gelesen As New XJustiz_Daten()
        Dim rc = f.xml_deserialize(gelesen)
        Console.WriteLine("Gelesen: " & (rc = 0))
        ' The deserialization code becomes the exit code, so 0 means it read back.
        Return rc
    End Function

    <Command("tvp-egvp", "<outbox> <Nachricht.xml> <govello-id> <betreff> [anlage...]  writes an EGVP message, its attachments and govello.txt into a new folder of the outbox (clsErvVersand)")>
    Public Function Egvp(args As String()) As Integer
        Need(args, 4, "tvp-egvp ausgang Nachricht.xml gov:4711 ""Klage"" klage.pdf")
        Dim docs As New EGVPDocuments()
        ' Every argument after the subject is an attachment.
        For Each f In args.Skip(4)
            docs.Add(New clsEGVPDocument(New FileInfo(Path.GetFullPath(f))))
        Next
        ' CreateDirectory also accepts an existing folder; the trailing separator lets Substring
        ' below print paths relative to it.
        Dim root = Directory.CreateDirectory(args(0)).FullName & Path.DirectorySeparatorChar
        Dim fehler As String = Nothing
        ' The signature level is fixed to Fortgeschritten.
        Dim ok = EgvpWriterFactory.CreateWriter(root).EgvpExport(Path.GetFullPath(args(1)), docs, args(2), args(3), SignaturLevel.Fortgeschritten, fehler)
        Console.WriteLine(If(ok, "Exportiert:", "Fehler: " & fehler))
        ' All files under the outbox folder are sorted so the listing is stable.
        For Each f In Directory.GetFiles(root, "*", SearchOption.AllDirectories).OrderBy(Function(x) x)
            Console.WriteLine("  " & f.Substring(root.Length))
        Next
        Return If(ok, 0, 1)
    End Function

    <Command("tvp-drucker", "[close-ms]  central printer settings (frmZentraleDruckerEinstellungen): reads the installed printers and saves the list (PrinterSettings.xml)")>
    Public Function Drucker(args As String()) As Integer
        ' Default delay 1500 ms before the automatic clicks.
        Dim ms = If(args.Length > 0, CInt(args(0)), 1500)
        Dim ablage = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SELVOLIO", "Word")
        ' Makes sure the folder holding PrinterSettings.xml exists before the dialog saves to it.
        Directory.CreateDirectory(ablage)
        Using dlg As New galvolin.tvp.MSWord.ui.frmZentraleDruckerEinstellungen(Nothing, Nothing)
            ' After ms: "refresh" reads the installed printers, then OK saves them.
            Dim timer As New Timer With {.Interval = ms}
            AddHandler timer.Tick, Sub()
                                       ' Disposed first so the tick runs only once.
                                       timer.Dispose()
                                       dlg.btnRefreshPrinter.PerformClick()
                                       ' First throws if the dialog contains no XPSAbschluss bar.
                                       Dim bar = Descendants010(dlg).OfType(Of galvolin.ui.XPSAbschluss)().First()
                                       bar.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).PerformClick()
                                       ' Closes the dialog if the OK click left it open.
                                       If dlg.Visible Then dlg.Close()
                                   End Sub
            timer.Start()
            ' Blocks until the dialog closes; the timer ticks inside its message loop.
            Dim result = dlg.ShowDialog()
            Console.WriteLine("Ergebnis: " & result.ToString())
            For Each name In dlg.PrinterCacheNew.Keys
                Console.WriteLine("  Drucker: " & name & " (" & dlg.PrinterCacheNew(name).Trays.Count & " Schächte)")
            Next
            Dim datei = Path.Combine(ablage, "PrinterSettings.xml")
            If File.Exists(datei) Then Console.WriteLine(File.ReadAllText(datei))
            ' Returning inside Using still disposes the dialog.
            Return If(result = DialogResult.OK, 0, 1)
        End Using
    End Function

    Private Function Descendants010(parent As Control) As IEnumerable(Of Control)
        ' Depth-first: each control, then all of its descendants.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants010(c)))
    End Function

    <Command("tvp-parteirolle", "<aktiv 1-4> <passiv 1-4> <text>  fills the party-role placeholders (<@A1A> article, <@PP1A> pronoun, Mandant<@S1A> ending...) for the roles: 1 he, 2 she, 3 they, 4 they (female) (clsPartrollenplatzhalter)")>
    Public Function Parteirolle(args As String()) As Integer
        Need(args, 3, "tvp-parteirolle 2 3 ""<@A1A> Mandant<@S1A> verklagt <@a4P> Gegner. <@PP1A> fordert Zahlung.""")
        Dim text = args(2)
        ' Roles are converted with CInt; whatever the call leaves in text is printed.
        clsPartrollenplatzhalter.tartikel(CInt(args(0)), CInt(args(1)), text, False)
        Console.WriteLine(text)
        Return 0
    End Function
End Module
