' Starts the runtime on a copy of start data and tests Functions: which channel it picks for an
' address, how a GO app send writes its export into go\exp, and what it does when there is nothing
' to send. The GO send reads an encrypted account file and a rabox.ini set up by the test, shows a
' recipient dialog that a timer closes, and fails at the absent GO mailer after its files are
' written, so the test checks those files. The LXB pair in modCommon is reached by reflection and
' checked by decrypting its result.
Imports System.IO
Imports System.Text
Imports galvolin.common.ramain
Imports Selvolio.Central.Documents.Channels
Imports talrevik.business.datenexport.crypt
Imports Xunit

''' <summary>Tests of 027_SelvolioCentralDocumentsChannels: the channel decision and the GO app send (file drop) of the
''' COM class Functions. Outside programs (GO mailer) and the error report (WPF) are not there: sending ends at them.</summary>
Public Class Part027Tests

    Private Shared ReadOnly DatDir As String

    Shared Sub New()
        Dim ra = Path.Combine(CopyOfStartData(), "ra")
        Dim reg As New RAclsRegistry()
        For Each v In {"DatPath=dat", "NetRAPath=dat", "ExePath=exe", "ExeRA=exe"}
            reg.WriteUserInformationString("Global", v.Split("="c)(0), Path.Combine(ra, v.Split("="c)(1)))
        Next
        reg.WriteUserInformationString("Global", "BenutzerNummer", "1")
        RARuntime.Instance.RARefresh()
        Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini())
        ' The dat folder of the copy, where the test documents and the go folders live.
        DatDir = Path.Combine(ra, "dat")
    End Sub

    <Fact>
    Public Sub GetChannelSetting_WithoutAddress_GivesPrinterUnlessAddressWindowOnly()
        Dim fn As New Functions()
        ' Address 0 gets the printer, and printing alone needs no sending.
        Assert.Equal(DocumentChannel.Printer, fn.GetChannelSetting(0))
        Assert.True(fn.HasChannelSetting(0))
        Assert.False(fn.IsSendingRequired)
        fn.SetProperty("CheckAdrWndOnly", True)
        ' With CheckAdrWndOnly set, address 0 gets no channel instead of the printer.
        Assert.Equal(DocumentChannel.None, fn.GetChannelSetting(0))
    End Sub

    <Fact>
    Public Sub SendFile_GoApp_WritesTheExportOfTheAccountPickedInTheDialog()
        Dim kdnr = GoApp.RaMainExtensions.GetKundennummer(RARuntime.Instance)
        Dim userDir = Path.Combine(DatDir, "Benutzer", "1")
        ' DeSync is active and two devices are given as id|name pairs split by a semicolon; they
        ' become DeviceID1=d1 and DeviceName2=Tablet in the export.
        File.WriteAllText(Path.Combine(userDir, "rabox.ini"), "[DeSync]" & vbCrLf & "aktiv=j" & vbCrLf & "[RMO-Dienste]" & vbCrLf & "RmoDevices=d1|Phone;d2|Tablet" & vbCrLf)
        Dim exp = Path.Combine(DatDir, "go", "exp")
        Directory.CreateDirectory(exp)
        ' The sync service's account file, encrypted with the customer number twice.
        Using plain As New MemoryStream(Encoding.UTF8.GetBytes("RMUserNumber=1" & vbCrLf & "Address=user@kanzlei.de" & vbCrLf)),
              target = File.Create(Path.Combine(exp, "!!1"))
            Dim err As Exception = Nothing
            ' The key comes from the customer number written twice in a row.
            Assert.True(New Cryptor().EncryptUnclosedStream(plain, target, PasswordHelper.GetNewKey(kdnr & kdnr), err))
        End Using
        Dim doc = Path.Combine(DatDir, "brief.pdf")
        File.WriteAllText(doc, "%PDF")

        Dim fn As New Functions()
        fn.SetProperty("betreff", "Vertrag")
        fn.SetProperty("ShowGoDialog", True)
        fn.SetProperty("empfaenger", "user@kanzlei.de")
        fn.SelectedChannels = DocumentChannel.GoApp
        ' The recipient dialog lists the valid accounts; OK takes the first.
        Dim timer As New Timer With {.Interval = 1000}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   Application.OpenForms(Application.OpenForms.Count - 1).DialogResult = DialogResult.OK
                               End Sub
        timer.Start()
        ' The GO mailer is not there; its failure goes to the (WPF) error report.
        Try
            ' The exception from the missing GO mailer is swallowed; the export exists by then.
            fn.SendFile(doc)
        Catch
        End Try

        ' The export is named after the recipient, followed by ~!Go diverse Akten.txt.
        Dim export = File.ReadAllText(Path.Combine(exp, "user@kanzlei.de~!Go diverse Akten.txt"))
        Assert.Contains("To=user@kanzlei.de", export)
        ' The subject is the betreff with ! in front.
        Assert.Contains("Subject=!Vertrag", export)
        Assert.Contains("DeviceID1=d1", export)
        Assert.Contains("DeviceName2=Tablet", export)
        Assert.Matches("File1=.*brief\.pdf", export)
        ' The document itself is copied to go\tmp.
        Assert.True(File.Exists(Path.Combine(DatDir, "go", "tmp", "brief.pdf")))
    End Sub

    <Fact>
    Public Sub SendFile_SendsNothingWhenNoFileExistsOrOnlyPrinting()
        Dim fn As New Functions()
        fn.SelectedChannels = DocumentChannel.GoApp
        ' Two missing files joined by | send nothing, and SendFile returns the selected channel
        ' unchanged.
        Assert.Equal(DocumentChannel.GoApp, fn.SendFile(Path.Combine(DatDir, "fehlt.pdf") & "|" & Path.Combine(DatDir, "fehlt2.pdf")))
        fn.SelectedChannels = DocumentChannel.Printer
        ' An empty path with only the printer selected returns the printer.
        Assert.Equal(DocumentChannel.Printer, fn.SendFile(""))
        ' No copy of the missing files may appear in go\tmp.
        Assert.False(Directory.Exists(Path.Combine(DatDir, "go", "tmp")) AndAlso Directory.GetFiles(Path.Combine(DatDir, "go", "tmp"), "fehlt*").Any())
    End Sub

    ''' <summary>modCommon's LXB pair (Friend, called by nothing yet; the start's chan-lxb reaches it the same way).</summary>
    <Fact>
    Public Sub LxbArchiveHoldsTheFilesAndIsEncryptedWithTheKeyOfThePassword()
        ' modCommon is Friend, so the type and its methods are reached by reflection.
        Dim m = GetType(Functions).Assembly.GetType("Selvolio.Central.Documents.Channels.modCommon")
        Dim a = Path.Combine(DatDir, "brief.txt"), b = Path.Combine(DatDir, "anlage.txt")
        File.WriteAllText(a, "Brief") : File.WriteAllText(b, "Anlage")
        ' ConvertToLxb takes the paths joined by | and returns the path of the archive it wrote.
        Dim lxb = CStr(m.GetMethod("ConvertToLxb").Invoke(Nothing, {a & "|" & b}))
        ' The archive is read before encryption, to compare with the decrypted bytes at the end.
        Dim plain = File.ReadAllBytes(lxb)
        Dim text = Encoding.ASCII.GetString(plain)
        ' PK starts a zip archive; the entries are numbered 001_ and 002_ in the order of the |
        ' list.
        Assert.StartsWith("PK", text)
        Assert.Contains("001_brief.txt", text)
        Assert.Contains("002_anlage.txt", text)
        ' EncryptLxbFile encrypts in place and returns the same path.
        Assert.Equal(lxb, m.GetMethod("EncryptLxbFile").Invoke(Nothing, {lxb, "geheim123"}))
        Dim back As New MemoryStream(), err As Exception = Nothing
        Using input = File.OpenRead(lxb)
            Assert.True(New Cryptor().DecryptUnclosedStream(input, back, PasswordHelper.GetNewKey("geheim123"), err))
        End Using
        Assert.Equal(plain, back.ToArray())
    End Sub
End Class
