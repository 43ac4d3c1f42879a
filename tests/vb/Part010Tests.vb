' Tests the word-processing helpers: label barcodes, deadline placeholders, attachment archives,
' message files and their outbox folders, HTML mail text, party-role articles, and calculations
' inside text. The shared constructor points the registry at a copy of the start data and restores
' it after the runtime has read it, so the runtime settings come from that copy. Tests that write
' files use a new folder under the temp path named by a GUID, so runs do not see each other's
' files.
Imports System.IO
Imports System.IO.Compression
Imports galvolin.common.ramain
Imports galvolin.tvp
Imports Xunit

''' <summary>010_galvolintvp (word processing): label barcodes, deadline placeholders, attachment archives, XJustiz messages, mail text.</summary>
Public Class Part010Tests

    ''' <summary>Starts the runtime on a data copy, as the program's start does (test classes run one at a time).</summary>
    Shared Sub New()
        ' Each value written is read first and restored after the runtime has read it; values that
        ' were empty or absent are deleted again.
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        Dim values As New Dictionary(Of String, String) From {
            {"DatPath", "dat"}, {"NetRAPath", "dat"}, {"Datpath", "dat"}, {"ExePath", "exe"}, {"ExeRA", "exe"}, {"Exera", "exe"}}
        Dim before As New Dictionary(Of String, String)
        For Each name In values.Keys.Concat({"BenutzerNummer", "Benutzernummer"})
            Dim old As String = Nothing
            reg.QueryUserInformationString("Global", name, old)
            before(name) = old
            reg.WriteUserInformationString("Global", name, If(values.ContainsKey(name), Path.Combine(ra, values(name)), "1"))
        Next
        RARuntime.Instance.RARefresh()
        RARuntime.Instance.RAReadPlatz_Benutzerini()
        For Each v In before
            If String.IsNullOrEmpty(v.Value) Then reg.DeleteUserInformationValue("Global", v.Key) Else reg.WriteUserInformationString("Global", v.Key, v.Value)
        Next
    End Sub

    <Fact>
    Public Sub LabelBarcodeDecodesToCaseAddressAndParts()
        Dim akte As String = Nothing, adresse As String = Nothing, teile As String = Nothing
        ' Case, address and parts come back through the three ByRef strings, with the parts joined
        ' by a semicolon.
        Assert.True(Barcode.clsBarcode.DecodeBarcode("00001203040000056007089", akte, adresse, teile))
        Assert.Equal("12/03-4", akte)
        Assert.Equal("0000056", adresse)
        Assert.Equal("7;89", teile)
        ' A label cut off on the left by one character is read from the next one on.
        Assert.True(Barcode.clsBarcode.DecodeBarcode("9" & "00001203000000056007", akte, adresse, teile))
        Assert.Equal("12/03", akte)
        ' A four-character string is not read as a label.
        Assert.False(Barcode.clsBarcode.DecodeBarcode("1234", akte, adresse, teile))
    End Sub

    <Fact>
    Public Sub DeadlinePlaceholderIsReplacedByADate()
        Dim text = "Zahlung bis !Frist14, Stellungnahme bis ^Frist7."
        ' Only the ! placeholder is replaced, and its day count goes with it; the ^ form is left
        ' as written.
        Fristersetzung.Ersetze_Frist(text, True)
        Assert.DoesNotContain("!Frist", text)
        Assert.Contains("^Frist7.", text)
        Assert.DoesNotContain("14,", text)
        ' A date 14 days on, moved off weekends and holidays, is never a Sunday.
        Assert.NotEqual(DayOfWeek.Sunday, Fristersetzung.KorrigiereDatum(Date.Today.AddDays(14), False).DayOfWeek)
    End Sub

    <Fact>
    Public Sub AttachmentsArePackedIntoTheMailArchive()
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim a = Path.Combine(dir, "Klage.txt"), b = Path.Combine(dir, "Anlage K1.txt")
        File.WriteAllText(a, "Klage")
        File.WriteAllText(b, "K1")
        Dim archiv = Helper.GetTempZipFileArchiv(New List(Of String) From {a, b}, "Anlagen")
        ' The archive name ends in .zi_ rather than .zip, yet ZipFile opens it as a zip archive.
        Assert.EndsWith("Anlagen.zi_", archiv)
        Using z = ZipFile.OpenRead(archiv)
            ' Entries carry the bare file names, in list order, without the folder.
            Assert.Equal({"Klage.txt", "Anlage K1.txt"}, z.Entries.Select(Function(e) e.FullName).ToArray())
        End Using
        Dim hinweis = Helper.GetTempZipFileArchivHinweisText(New List(Of String) From {a, b}, "Anlagen")
        Assert.Contains("Anlagen.zi_", hinweis)
        Assert.Contains("- Anlage K1.txt", hinweis)
        ' A Nothing list gives an empty hint rather than an exception.
        Assert.Equal(String.Empty, Helper.GetTempZipFileArchivHinweisText(CType(Nothing, List(Of String)), "Anlagen"))
    End Sub

    <Fact>
    Public Sub XJustizMessageIsWrittenAndReadBack()
        Dim f As New XmlFunctions With {.Path = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")}
        ' Serializing also writes the XML to f.Path and an .htm file beside it.
        Dim xml = f.xml_serialize(New XJustiz_Daten())
        Assert.Contains("xj_0100_basis_1_3.xsd", xml)
        Assert.True(File.Exists(f.Path))
        Assert.True(File.Exists(Path.ChangeExtension(f.Path, ".htm")))
        Dim gelesen As New XJustiz_Daten()
        ' Reading back returns 0 on success, and the empty object's register collection stays
        ' empty.
        Assert.Equal(0, f.xml_deserialize(gelesen))
        Assert.Equal(0, gelesen.Fachdaten_RegisterCollection.Count)
    End Sub

    <Fact>
    Public Sub MailTextBecomesHtmlWithBreaksAndSpaces()
        ' < becomes &lt;, each CRLF gets <br> in front of it, and of two spaces the second becomes
        ' &nbsp;.
        Assert.Equal("a&lt;b<br>" & vbCrLf & "c &nbsp;d", Helper.TextToHtml("a<b" & vbCrLf & "c  d"))
    End Sub

    <Fact>
    Public Sub EgvpMessageIsWrittenIntoTheOutboxWithItsControlFile()
        Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Dim nachricht = Path.Combine(dir, "Nachricht.xml"), anlage = Path.Combine(dir, "Klage.pdf")
        File.WriteAllText(nachricht, "<Nachricht/>")
        File.WriteAllText(anlage, "%PDF")
        Dim docs As New EGVPDocuments From {New clsEGVPDocument(New FileInfo(anlage))}
        ' The root is passed with a trailing separator, and the writer creates exactly one message
        ' folder below it.
        Dim root = Path.Combine(dir, "ausgang") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(root)
        Dim fehler As String = Nothing
        Dim writer = EgvpWriterFactory.CreateWriter(root)
        ' fehler receives the error text, which the assert shows if the export fails.
        Assert.True(writer.EgvpExport(nachricht, docs, "gov:4711", "Klage", SignaturLevel.Qualifiziert, fehler), fehler)
        Dim ordner = Directory.GetDirectories(root).Single()
        Assert.True(File.Exists(Path.Combine(ordner, "Nachricht.xml")))
        Assert.True(File.Exists(Path.Combine(ordner, "Nachricht.xsl")))
        Assert.True(File.Exists(Path.Combine(ordner, "attachments", "Klage.pdf")))
        Dim govello = File.ReadAllText(Path.Combine(ordner, "govello.txt"))
        Assert.Contains("id=gov:4711", govello)
        ' The control file carries the recipient id and ends with q for the qualified signature
        ' level.
        Assert.EndsWith("signiveau=q", govello)
        ' The control file always names Nachricht.xml, so another message file name is refused.
        Assert.False(writer.EgvpExport(anlage, docs, "gov:4711", "Klage", SignaturLevel.Qualifiziert, fehler))
        Assert.Contains("Nachricht.xml", fehler)
    End Sub

    <Fact>
    Public Sub PartyRolePlaceholdersFollowTheRolesOfBothParties()
        Dim text = "<@A1A> Mandant<@S1A> verklagt <@a4P> Gegner. <@PP1A> fordert Zahlung."
        clsPartrollenplatzhalter.tartikel(2, 3, text, False)
        ' With 2 and 3 the placeholders give "Die", "in", "die" and "Sie"; with 4 and 1 below they
        ' give "Die", "innen" and "den".
        Assert.Equal("Die Mandantin verklagt die Gegner. Sie fordert Zahlung.", text)
        text = "<@A1A> Mandant<@S1A> verklagt <@a4P> Gegner."
        clsPartrollenplatzhalter.tartikel(4, 1, text, False)
        Assert.Equal("Die Mandantinnen verklagt den Gegner.", text)
        ' An unknown role has no article: it shows as "??".
        text = "<@A1A> Mandant"
        clsPartrollenplatzhalter.tartikel(0, 1, text, False)
        Assert.Equal("?? Mandant", text)
    End Sub

    <Fact>
    Public Sub CalculationsInATextBlockAreReplacedByTheirResults()
        Dim k As New tkalk.TKalk()
        ' BerechneUndErsetze returns the number of errors; the bracketed sum becomes 120 with two
        ' decimals, with either separator accepted.
        Assert.Equal(0, k.BerechneUndErsetze("&&a Betrag (100+20) EUR"))
        Assert.Matches("^&&a Betrag 120[.,]00 EUR$", k.BerechneterStrRTF)
        ' A division by zero is counted as an error and leaves no number.
        Dim fehler As New tkalk.TKalk()
        Assert.Equal(1, fehler.BerechneUndErsetze("&&a Quote (1/0)"))
        Assert.DoesNotMatch("[0-9]", fehler.BerechneterStrRTF)
        ' Without "&&" nothing is calculated.
        k.BerechneUndErsetze("Betrag (100+20) EUR")
        Assert.Equal("Betrag (100+20) EUR", k.BerechneterStrRTF)
    End Sub
End Class
