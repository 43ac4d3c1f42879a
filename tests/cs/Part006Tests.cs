/*
 * Tests the E-Postfach core against a copy of the start data. The first test that touches Data
 * starts the runtime, and every test then works below the same root, so files one test writes
 * remain there for the others. Tests that only parse text or read paths run as they are. Tests
 * that go through CEPFFrameWork, its helpers, the account manager, the cleaner or documents first
 * clear the synchronization context.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using talrevik.business.epostfach.core.DataLayer;
using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Helper.EPFCleaner;
using talrevik.business.epostfach.core.Framework.Helper.EPFHelper;
using Xunit;

namespace Tests.Cs
{
    /// <summary>
    /// 006's E-Postfach core on a copy of start/data/ra (E-Postfach below dat/EPostfach), the runtime pointed at it as the start does.
    /// </summary>
    public class Part006Tests
    {
        /// <summary>
        /// Lazy runs Setup only once, thread-safely, even though xunit makes a new instance of the
        /// class for each test.
        /// </summary>
        private static readonly Lazy<string> Data = new Lazy<string>(Setup);
        private readonly string _root = Data.Value;

        private static string Setup()
        {
            Part039Tests.StartRuntimeOnCopyOfStartData();
            // The root is read only after the runtime has started, so it lies below the copied
            // data.
            return CEPFDataConvention.CEPFDocDirectoryDef.TheEPFRootDir;
        }

        /// <summary>
        /// The start runs its commands on a thread without a synchronization context. xunit's own context
        /// waits at the end of a test for every AsyncOperation begun in it, and the framework's events
        /// (CAsyncCall) begin one each that nothing completes: the test would never end.
        /// </summary>
        private static void AsTheStartRunsIt() => SynchronizationContext.SetSynchronizationContext(null);

        [Fact]
        public void Subject_CaseNumberWithMarkerFillsAkteAndBetreff()
        {
            var f = SubjectAnalyzer.GetEakteFieldsFromSubject("123/24# Mahnung", -1);
            Assert.Equal("123/24", f.Akte);
            Assert.Equal("Mahnung", f.Betreff);
            Assert.True(f.IsPrimaryLogic);
        }

        [Fact]
        public void Subject_RulesForCallerPostkorbMissingMarkerAndMissingCaseNumber()
        {
            var withKorb = SubjectAnalyzer.GetEakteFieldsFromSubject("123/24 Brief", 5);
            // A caller Postkorb of 5 is kept as given, and even without "#" the subject drops the
            // leading "123/24 ".
            Assert.Equal(5, withKorb.Postkorb);
            Assert.Equal("Brief", withKorb.Betreff);
            Assert.False(SubjectAnalyzer.GetEakteFieldsFromSubject("123/24 Brief", -1).IsAkteSet); // a case number needs "#"
            // Key:value words fill their own fields, here "pool:p01" sets Pool.
            var keys = SubjectAnalyzer.GetEakteFieldsFromSubject("pool:p01 betreff:Mahnung", -1);
            Assert.Equal("p01", keys.Pool);
            Assert.Equal("", keys.Akte);        // no case number: no "/"
            Assert.False(keys.IsAkteSet);
        }

        [Fact]
        public void DataConvention_NamesOfSerializedFilesDescriptionFoldersAndImportSources()
        {
            // A serialized name ends in "_<extension>.dat": the underscore turns back into a dot,
            // an empty extension leaves no dot, and a name without ".dat" gives "".
            Assert.Equal("Brief.pdf", CEPFDataConvention.CEPFFileNameDef.serializedFNameToDocFName("Brief_pdf.dat"));
            Assert.Equal("Brief", CEPFDataConvention.CEPFFileNameDef.serializedFNameToDocFName("Brief_.dat"));
            Assert.Equal("", CEPFDataConvention.CEPFFileNameDef.serializedFNameToDocFName("Brief.pdf"));
            Assert.True(CEPFDataConvention.CEPFFileNameDef.canAcceptFile(Path.Combine(_root, "00", "Brief.pdf")));
            // Files inside a document's "_FILES" folder, such as its envelope, are not accepted as
            // documents.
            Assert.False(CEPFDataConvention.CEPFFileNameDef.canAcceptFile(Path.Combine(_root, "00", "Brief.pdf_FILES", "envelope.xml")));
            // An inbox folder is refused as an import source and gives "", while another folder,
            // here the temp folder, comes back unchanged.
            Assert.Equal("", CEPFDataConvention.CEPFDocDirectoryDef.checkImportDirAllowness(Path.Combine(_root, "00")));
            Assert.Equal(Path.GetTempPath(), CEPFDataConvention.CEPFDocDirectoryDef.checkImportDirAllowness(Path.GetTempPath()));
        }

        [Fact]
        public void Environment_PathsAndPoolsComeFromTheRuntime()
        {
            AsTheStartRunsIt();
            var env = CEPFFrameWork.getInstance().theSelvoLioEnv;
            Assert.True(Directory.Exists(env.RADatPath));
            Assert.Equal("Hauptpool", env.RAPoolName);
            Assert.Equal(Path.Combine(env.RADatPath, "EPostfach"), _root);
            Assert.Equal(Path.Combine(env.RADatPath, "p01"), env.getAbsolutePoolPath("p01"));
            // The copied data holds two pools, and the pool keys are lower case even though the
            // pool's name is "Hauptpool".
            Assert.Equal(2, env.getDatenPools().Count);
            Assert.Contains("hauptpool", env.getDatenPools().Keys);
        }

        [Fact]
        public void Counter_CountsTheDocumentsOfAnInboxFolderIntoItsCache()
        {
            AsTheStartRunsIt();
            // Folder 06 is created here, so its count holds only the two files written below.
            Directory.CreateDirectory(Path.Combine(_root, "06"));
            File.WriteAllText(Path.Combine(_root, "06", "Brief.txt"), "Brief");
            File.WriteAllText(Path.Combine(_root, "06", "Fax.txt"), "Fax");
            int count = 0;
            // The count can lag behind the folder, so it is polled up to 50 times with 200 ms
            // pauses, about 10 seconds, until it reaches 2.
            for (int i = 0; i < 50 && count != 2; i++, Thread.Sleep(200))
                count = CEPFGeneralHelper.getFileCountContainingIn("06", false);
            Assert.Equal(2, count);
            // Counting leaves its cache file in the E-Postfach data subfolder.
            Assert.True(File.Exists(Path.Combine(CEPFDataConvention.CEPFDocDirectoryDef.TheEPFDataSubDir, "EPFCounterCache.xml")));
        }

        [Fact]
        public void AddFile_CopiesIntoTheInboxFolderUnderAFreeName()
        {
            AsTheStartRunsIt();
            // The Guid keeps the source name unique, so the two copies below are the only files in
            // 03 with this name.
            var src = Path.Combine(Path.GetTempPath(), "Fax-" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(src, "Fax");
            Assert.True(CEPFFrameWork.getInstance().simpleAddFileToEFach(src, "03"));
            // Adding the same file again does not overwrite the first copy: the second copy gets "
            // (2)" before its extension.
            Assert.True(CEPFFrameWork.getInstance().simpleAddFileToEFach(src, "03"));
            var name = Path.GetFileNameWithoutExtension(src);
            Assert.True(File.Exists(Path.Combine(_root, "03", name + ".txt")));
            Assert.True(File.Exists(Path.Combine(_root, "03", name + " (2).txt")));
            // An empty folder key is refused with false.
            Assert.False(CEPFFrameWork.getInstance().simpleAddFileToEFach(src, ""));
        }

        [Fact]
        public void IniFile_WritesReadsAndListsKeysWithoutKernel32()
        {
            var ini = new CIniFile(Path.Combine(_root, "_data", "test.ini"));
            ini.writeValue("S", "Zahl", 42);
            ini.writeValue("S", "Text", "abc");
            Assert.Equal(42, ini.readValue("S", "Zahl", 0));
            // A missing key gives back the default that was passed in.
            Assert.Equal("x", ini.readValue("S", "Fehlt", "x"));
            // readSection lists the keys in the order they were written.
            Assert.Equal(new[] { "Zahl", "Text" }, ini.readSection("S"));
        }

        [Fact]
        public void MaskFile_ReadsHeaderAndTabSeparatedEntries()
        {
            var file = Path.Combine(_root, "_data", "efach.msk");
            // The first line holds ;-separated settings, and each further line is a name, a tab
            // and a value.
            File.WriteAllText(file, "Default=1;ZWahl=0\r\nMandant\tM\r\nGegner\tG\r\n");
            var m = new CRAMaskenDatei(file);
            Assert.True(m.Default);
            // ZWahl=0 gives Ziffernwahl false, and only the two entry lines are counted, not the
            // header.
            Assert.False(m.Ziffernwahl);
            Assert.Equal(2, m.Count);
            Assert.Equal("G", m["Gegner"]);
        }

        [Fact]
        public void Pop3_ListsAccountsWithTheirAssignment()
        {
            AsTheStartRunsIt();
            // The manager reads the accounts from the copied data and is disposed at the end of
            // the block.
            using (var man = new CRAPop3AccountMan(_root))
            {
                Assert.Equal(3, man.Count);                    // "[Alle]" first
                var k1 = man[1];
                Assert.Equal("Kanzlei", k1.AccountName);
                Assert.Equal("pop.kanzlei.test", k1.Pop3Address);
                Assert.Equal("00", k1.AssignmentKey);
                Assert.Equal("Sekretariat", man[2].Pop3Address); // no address: the name
            }
        }

        [Fact]
        public void Factory_MakesRegisteredClassesAndNothingForUnknownIds()
        {
            AsTheStartRunsIt();
            var fm = CEPFFrameWork.getInstance().theFactoryMan;
            // A registered id yields an instance of its class, while an unknown id gives null
            // rather than throwing.
            Assert.IsType<CSelvoLioEnvironment>(fm.createInstance("DefaultSelvoLioEnvironment", new CXMLTag()));
            Assert.Null(fm.createInstance("KeineKlasse", new CXMLTag()));
        }

        [Fact]
        public void Cleaner_RemovesSettingsOfMissingInboxFoldersOnly()
        {
            AsTheStartRunsIt();
            var data = Path.Combine(_root, "_data");
            // The cleaner removes SETTINGS_07.INI because the data has no inbox folder 07, and
            // keeps SETTINGS_00.INI because folder 00 exists.
            File.WriteAllText(Path.Combine(data, "SETTINGS_07.INI"), "[x]\r\n");
            File.WriteAllText(Path.Combine(data, "SETTINGS_00.INI"), "[x]\r\n");
            new CEPFCleaner().start();
            Assert.False(File.Exists(Path.Combine(data, "SETTINGS_07.INI")));
            Assert.True(File.Exists(Path.Combine(data, "SETTINGS_00.INI")));
        }

        [Fact]
        public void Document_AttachmentIsCopiedIntoItsFolder()
        {
            AsTheStartRunsIt();
            var file = Path.Combine(_root, "00", "Brief-" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(file, "Brief");
            var att = Path.Combine(Path.GetTempPath(), "Anlage-" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(att, "Anlage");
            // Both the constructor and init get the file path, called in this order, and using
            // disposes the document after the checks.
            using (var doc = new CEPFDocument(file))
            {
                doc.init(file);
                // addAttachment copies the file into the document's attachment folder and lists it
                // in TheAttachments.
                doc.addAttachment(att);
                Assert.Single(doc.TheAttachments);
                Assert.True(File.Exists(Path.Combine(doc.sAttachmentDir, Path.GetFileName(att))));
                // This plain text document needs a preview file.
                Assert.True(doc.isPreviewFileRequired());
            }
        }
    }
}
