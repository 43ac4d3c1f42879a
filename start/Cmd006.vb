' Console commands that drive the E-Postfach core through CEPFFrameWork's instance and its helper
' classes, printing what each call produced. Most commands take their paths from
' CEPFDataConvention, so they inspect the same inbox root, data folder and settings file the
' framework uses. epf-factory loads the implementation DLLs before asking the factory manager.
' epf-count triggers the counter service, polls for its cache file and then reads the cached
' count. Managers and documents are opened in Using blocks so they are disposed once their output
' is printed.
Imports System.IO
Imports talrevik.business.epostfach.core.DataLayer
Imports talrevik.business.epostfach.core.DataLayer.Document
Imports talrevik.business.epostfach.core.DataLayer.ElementarData
Imports talrevik.business.epostfach.core.Framework
Imports talrevik.business.epostfach.core.Framework.Helper
Imports talrevik.business.epostfach.core.Framework.Helper.EPFCleaner
Imports talrevik.business.epostfach.core.Framework.Helper.EPFHelper

''' <summary>Commands of 006_talrevikbusinessepostfachcore: the E-Postfach core (plug-in factory, environment,
''' subject analysis, inbox folders, counters, cleaning, POP3 accounts, mask files, documents, mail import).</summary>
Public Module Cmd006

    <Command("epf-factory", "<class-id> [implementation]  instance the framework's factory manager makes for a class ID")>
    Public Function EpfFactory(args As String()) As Integer
        Need(args, 1, "epf-factory <class-id> [implementation]")
        Dim fw = CEPFFrameWork.getInstance()
        fw.loadEPFImplDlls()
        Dim xml As New CXMLTag()
        ' The implementation name reaches createInstance inside an XML tag under the key
        ' Implementation. It is 'Default' when no second argument is given.
        xml.setValue("Implementation", If(args.Length > 1, args(1), "Default"))
        Dim obj = fw.theFactoryMan.createInstance(args(0), xml)
        Console.WriteLine(args(0) & " -> " & If(obj Is Nothing, "(none)", obj.GetType().FullName))
        Return If(obj Is Nothing, 1, 0)
    End Function

    <Command("epf-env", "  RA paths, pools and mask file of the host environment")>
    Public Function EpfEnv(args As String()) As Integer
        Dim e = CEPFFrameWork.getInstance().theSelvoLioEnv
        Console.WriteLine("RADatPath: " & e.RADatPath)
        Console.WriteLine("RAPoolPath: " & e.RAPoolPath & " (" & e.RAPoolName & ")")
        Console.WriteLine("RAMaskenFilePath: " & e.RAMaskenFilePath)
        For Each kv In e.getDatenPools()
            Console.WriteLine("Pool " & kv.Key & ": " & kv.Value)
        Next
        Console.WriteLine("E-Postfach: " & CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir)
        Return 0
    End Function

    <Command("epf-subject", "<subject> [postkorb]  filing fields parsed from a mail subject")>
    Public Function EpfSubject(args As String()) As Integer
        Need(args, 1, "epf-subject <subject> [postkorb]")
        ' Without a second argument, -1 is passed as the postkorb number.
        Dim f = SubjectAnalyzer.GetEakteFieldsFromSubject(args(0), If(args.Length > 1, CInt(args(1)), -1))
        Console.WriteLine(f.ToString() & ", Ordner: " & f.Ordner & ", Schlagwort: " & f.Schlagwort & ", primary: " & f.IsPrimaryLogic)
        Return 0
    End Function

    <Command("epf-addfile", "<file> <e-fach-id>  copies a file into an inbox folder")>
    Public Function EpfAddFile(args As String()) As Integer
        Need(args, 2, "epf-addfile <file> <e-fach-id>")
        Dim ok = CEPFFrameWork.getInstance().simpleAddFileToEFach(args(0), args(1))
        ' The folder listed is the inbox root joined with the e-fach ID, and it is listed whether
        ' or not the add succeeded.
        Dim dir = Path.Combine(CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir, args(1))
        Console.WriteLine(If(ok, "Added to ", "Not added to ") & dir)
        For Each f In Directory.GetFiles(dir)
            Console.WriteLine("  " & Path.GetFileName(f))
        Next
        Return If(ok, 0, 1)
    End Function

    <Command("epf-count", "<e-fach-id>  documents of an inbox folder: counted now and from the counter service's cache")>
    Public Function EpfCount(args As String()) As Integer
        Need(args, 1, "epf-count <e-fach-id>")
        ' __getFileCountContainingIn supplies the "counted now" figure, while the plain
        ' getFileCountContainingIn below supplies the cached one.
        Console.WriteLine("Counted: " & CEPFGeneralHelper.__getFileCountContainingIn(args(0), False))
        ' The result of this first call is discarded. The call comes before the wait so the cache
        ' file has a chance to appear before the count is read again.
        CEPFGeneralHelper.getFileCountContainingIn(args(0), False)
        ' Checks for EPFCounterCache.xml in the data subfolder every 100 ms, for at most 50 tries
        ' (about 5 seconds), and stops as soon as the file exists.
        For i = 1 To 50
            If File.Exists(Path.Combine(CEPFDataConvention.CEPFDocDirectoryDef.TheEPFDataSubDir, "EPFCounterCache.xml")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' The count is read after the wait whether or not the file appeared. After a timeout, the
        ' printed value is whatever the call returns without the cache file.
        Dim cached = CEPFGeneralHelper.getFileCountContainingIn(args(0), False)
        Console.WriteLine("Cached: " & cached)
        Return 0
    End Function

    <Command("epf-clean", "  runs the E-Postfach housekeeping (orphan files, folders and settings) once")>
    Public Function EpfClean(args As String()) As Integer
        Dim c As New CEPFCleaner()
        ' The text of each progress event is printed as the cleaner raises it.
        AddHandler c.OnProgress, Sub(s, e) Console.WriteLine(e.TheProgressText)
        Console.WriteLine("Interval: " & c.TheCleaningInterval.ToString() & ", due: " & c.TheDueCleaningDate.ToString("yyyy-MM-dd"))
        c.start()
        ' After start, the last cleaning date is read from the E-Postfach settings INI, section
        ' EPFCleaner-1.0, with an empty default when the key is absent.
        Console.WriteLine("Last cleaning: " & New CIniFile(CEPFDataConvention.CEPFFileNameDef.TheEPFSettingIni).readValue("EPFCleaner-1.0", "LastCleaningDate", ""))
        Return 0
    End Function

    <Command("epf-pop3", "  POP3 accounts of the E-Postfach and the inbox folder each is assigned to")>
    Public Function EpfPop3(args As String()) As Integer
        Using man As New CRAPop3AccountMan(CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir)
            For i = 0 To man.Count - 1
                Dim acc = man(i)
                ' Per the command's help, AssignmentKey names the inbox folder the account is
                ' assigned to.
                Console.WriteLine(acc.AccountKey & ": " & acc.AccountName & " <" & acc.Pop3Address & "> -> " & acc.AssignmentKey)
            Next
        End Using
        Return 0
    End Function

    <Command("epf-mask", "<mask-file>  entries of an E-Fach mask file")>
    Public Function EpfMask(args As String()) As Integer
        Need(args, 1, "epf-mask <mask-file>")
        Dim m As New CRAMaskenDatei(args(0))
        Console.WriteLine("Default: " & m.Default & ", Ziffernwahl: " & m.Ziffernwahl)
        For i = 0 To m.Count - 1
            ' Keys and values are read at the same index, pairing getKey(i) with the default
            ' indexer m(i).
            Console.WriteLine(m.getKey(i) & " = " & m(i))
        Next
        Return 0
    End Function

    <Command("epf-doc", "<file> [attachment...]  a document of an inbox folder with its filing fields and attachments")>
    Public Function EpfDoc(args As String()) As Integer
        Need(args, 1, "epf-doc <file> [attachment...]")
        Using d As New CEPFDocument(args(0))
            ' init receives the same path the constructor was given, and it runs before any
            ' attachment is added.
            d.init(args(0))
            For Each a In args.Skip(1)
                d.addAttachment(a)
            Next
            Console.WriteLine(d.TheDocumentFile & ": " & d.DocumentTypeName & ", date " & d.dtDatum.ToString("yyyy-MM-dd") &
                              ", documents " & d.underlyingDocCount & ", preview required: " & d.isPreviewFileRequired())
            For Each att In d.TheAttachments.Values
                Console.WriteLine("  attachment " & att.TheDocumentFile)
            Next
        End Using
        Return 0
    End Function

    <Command("epf-msg", "<msg-file>  extracts a saved mail into the E-Postfach convention (envelope, attachments, preview)")>
    Public Function EpfMsg(args As String()) As Integer
        Need(args, 1, "epf-msg <msg-file>")
        Dim ok = New COutlookApplication().extractToEPFConvention(args(0))
        ' A CEPFFile is opened on the same msg path after extraction, to print its description
        ' folder and the entries of its ISO envelope.
        Dim f As New CEPFFile(args(0))
        Console.WriteLine(If(ok, "Extracted: ", "Not extracted: ") & f.sDescriptionDir)
        For Each kv In f.getIsoEnvelope().TheIsoEntryValueMap
            Console.WriteLine("  " & kv.Key & " = " & kv.Value)
        Next
        Return If(ok, 0, 1)
    End Function

    <Command("epf-outlook", "  folders of the mail client (runs up to the Outlook call)")>
    Public Function EpfOutlook(args As String()) As Integer
        For Each f In New COutlookApplication().getFolders()
            Console.WriteLine(f.TheFolderPath)
        Next
        Return 0
    End Function

End Module
