/*
 * Checks the pick-list (mask) definitions. It covers loading columns, rows, titles and user
 * options; lookup by name or id; and saving rows and options back to the .msk files and the user's
 * Masken.ini. It also covers merged lists over several masks, the content table, and retrying
 * locked files. All tests share one copy of start/data in the temp folder, made once by Setup
 * through a static Lazy, and the registry and runtime point at it before any service is created.
 * The saving tests change that shared copy, so they compare files with what they read at their own
 * start.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using galvolin.common.contracts;
using galvolin.common.ramain;
using Selvolio.RaComfoBox.DataProvider;
using Selvolio.RaComfoBox.DataProvider.Model;
using Xunit;

namespace Tests.Cs
{
    /// <summary>
    /// 046's pick lists on a copy of start/data: the runtime (024) is pointed at the copy as the start does.
    /// </summary>
    public class Part046Tests
    {
        /// <summary>
        /// The mask files are read as Windows-1252, for umlauts such as the one in Übergabe.
        /// </summary>
        private static readonly Encoding Cp1252 = Encoding.GetEncoding(1252);
        /// <summary>
        /// Static and lazy, so the copy and the runtime switch happen once per run, the first time
        /// a test instance reads Data.
        /// </summary>
        private static readonly Lazy<string> Data = new Lazy<string>(Setup);
        private readonly string _mas = Data.Value;

        /// <summary>Once a run: the runtime reads its paths again only after RARefresh.</summary>
        private static string Setup()
        {
            // Five levels up from the test binaries to the folder that holds start/data.
            var source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data");
            // A new GUID folder per run, so no earlier copy is reused.
            var target = Path.Combine(Path.GetTempPath(), "enterprise-test-" + Guid.NewGuid().ToString("N"));
            foreach (var f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                // The file's path relative to source, recreated under target.
                var dest = Path.Combine(target, f.Substring(source.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(dest));
                File.Copy(f, dest);
            }
            var dat = Path.Combine(target, "ra", "dat");
            var reg = new RAclsRegistry();
            // These registry values give the runtime its data, program and network paths and the
            // user number 1.
            reg.WriteUserInformationString("Global", "DatPath", dat);
            reg.WriteUserInformationString("Global", "ExePath", Path.Combine(target, "ra", "exe"));
            reg.WriteUserInformationString("Global", "NetRAPath", dat);
            reg.WriteUserInformationString("Global", "ExeRA", Path.Combine(target, "ra", "exe"));
            reg.WriteUserInformationString("Global", "BenutzerNummer", "1");
            RARuntime.Instance.RARefresh();   // another test may have started the runtime on other paths
            Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini());
            // Confirms that the runtime took the copy's path and not one from an earlier start.
            Assert.Equal(dat, RARuntime.Instance.RAPlatz.sDatPath);
            return Path.Combine(dat, "mas");
        }

        private string[] Lines(string file) => File.ReadAllLines(Path.Combine(_mas, file), Cp1252);

        [Fact]
        public void LoadPickList_ReadsMaskRowsAndUserOptions()
        {
            var definition = RaComfoBoxDefinitionServiceFactory.Create(12).GetDefinitionById(12);
            Assert.Equal(new[] { "Kurz", "Text" }, definition.ColumnDefinitions.Select(c => c.Name));
            Assert.Equal(new[] { "Herr", "Frau", "Damen" }, definition.Rows.Select(r => r[0]));
            Assert.Equal("Anrede/Briefanrede", definition.Title); // the mask's first line names none
            Assert.True(definition.DropDownByFocus);          // Masken.ini [anrede]
            Assert.Equal("Frau", definition.DefaultValue);    // Masken.ini wins over the mask's first line
            // CreateContent returns the table and, through selected, the index of the default row:
            // Frau is row 1.
            var table = definition.CreateContent(out int selected);
            Assert.Equal(1, selected);
            // The display column joins the row's cells with a tab.
            Assert.Equal("Frau\tSehr geehrte Frau", table.Rows[1]["DisplayMemberPath"]);
        }

        [Fact]
        public void LoadPickList_NamesIdsAndMissingFiles()
        {
            var service = new RaComfoBoxDefinitionService();
            var second = service.GetDefinitionByName("Anrede1");
            // Anrede1 is no fixed mask; it resolves to the user-defined id read from eigene.msk.
            Assert.Equal((int)XPMasken.COM_MASK_USER_DEF, second.Id);
            Assert.Equal(Path.Combine(_mas, "eigene.msk"), second.SourceInfo);
            Assert.Equal(new[] { "Liebe Kollegin" }, second.Rows.Single());
            Assert.Equal("KorG", service.GetDefinitionByName("KorG").Title); // named by the mask's first line
            Assert.Null(service.GetDefinitionByName("Unbekannt"));
            // Unknown names and ids give null, not an exception.
            Assert.Null(service.GetDefinitionById(99));

            Assert.False(File.Exists(Path.Combine(_mas, "neu.msk")));
            // Id 20 has no file yet, and asking for it creates an empty neu.msk.
            Assert.Empty(service.GetDefinitionById(20).Rows);
            Assert.True(File.Exists(Path.Combine(_mas, "neu.msk")));
        }

        [Fact]
        public void SaveRows_RewritesTheMaskKeepingItsFormatLine()
        {
            var service = new RaComfoBoxDefinitionService();
            var before = Lines("brief.msk");
            var definition = service.GetDefinitionById(30);
            definition.Rows = new List<string[]> { new[] { "Bote", "durch Boten" }, new[] { "Übergabe", "persönlich" } };
            service.SaveDefinitionAsync(definition, false).Wait();
            // Rows are written tab-separated below the untouched first line.
            Assert.Equal(new[] { before[0], "Bote\tdurch Boten", "Übergabe\tpersönlich" }, Lines("brief.msk"));
            // The previous content is kept in brief.msk.old.
            Assert.Equal(before, Lines("brief.msk.old"));
        }

        [Fact]
        public void SaveRows_BrokenRulesThrowAndLeaveTheFile()
        {
            var service = new RaComfoBoxDefinitionService();
            var before = Lines("brief.msk");
            var definition = service.GetDefinitionById(30);
            // Four rows against a limit of three.
            definition.Rows = Enumerable.Range(1, 4).Select(i => new[] { i.ToString(), "" }).ToList();
            Assert.Equal("Die erlaubte Zeilenanzahl von 3 wurde überschritten.", Assert.Throws<Exception>(() => service.SaveDefinition(definition, false)).Message);
            definition.Rows = new List<string[]> { new[] { "Post" } };
            // One cell where the mask has two columns.
            Assert.Equal("Die die erwartete Spaltenanzahl ist falsch.", Assert.Throws<Exception>(() => service.SaveDefinition(definition, false)).Message);
            definition.Rows = new List<string[]> { new[] { "Post", new string('x', 41) } };
            // The async variant's error comes wrapped in an AggregateException through Wait.
            Assert.Equal("Die maximale Länge von 40 wurde für Spalte 1 überschritten.", Assert.Throws<AggregateException>(() => service.SaveDefinitionAsync(definition, false).Wait()).InnerException.Message);
            // None of the rejected saves touched the file.
            Assert.Equal(before, Lines("brief.msk"));

            var unknown = new RaComfoBoxDefinition { Id = 99 };
            // An id with no known mask throws for both the rows and the options.
            Assert.Equal("Die Id der Definition ist unbekannt.", Assert.Throws<KeyNotFoundException>(() => service.SaveDefinition(unknown, false)).Message);
            Assert.Throws<KeyNotFoundException>(() => service.SaveOptions(unknown));
        }

        [Fact]
        public void SaveOptions_WritesUserIniAndMaskHeader()
        {
            var service = new RaComfoBoxDefinitionService();
            var definition = service.GetDefinitionById(30);
            definition.DropDownByFocus = true;
            definition.NumberChoice = true;
            definition.DefaultValue = "Fax\tper Telefax";
            service.SaveOptionsAsync(definition).Wait();
            // The header keeps the number choice, the drop-down and only the first column of the
            // default.
            Assert.Equal("ZWahl=1;Drop=1;Default=Fax", Lines("brief.msk")[0]);
            var ini = Path.Combine(_mas, "..", "Benutzer", "1", "Masken.ini");
            // Drop-down by focus is stored as J in the mask's section of the user's Masken.ini.
            Assert.Equal("J", new IniReader(ini).get_Entry("brief", "AutomatischAufklappen").Value);
            // A fresh service reads the full default row back.
            Assert.Equal("Fax\tper Telefax", new RaComfoBoxDefinitionService().GetDefinitionById(30).DefaultValue);

            definition.DefaultValue = null;
            service.SaveOptions(definition);
            // A null default removes the Default key from Masken.ini and leaves it empty in the
            // header.
            Assert.False(new IniReader(ini)["brief", "Default"]);
            Assert.Equal("ZWahl=1;Drop=1;Default=", Lines("brief.msk")[0]);
        }

        [Fact]
        public void MergedList_CombinesMasksAndSavesOnlyTheFirstMasksRows()
        {
            var service = RaComfoBoxDefinitionServiceFactory.Create(10000);
            var merged = service.GetDefinitionById(10000);
            // Id 10000 asks for the merged list, which reports id 157.
            Assert.Equal(157, merged.Id);
            Assert.Equal(new[] { "Brief", "E-Mail", "Fax", "Übergabe" }, merged.Rows.Select(r => r[0]));
            // The merged definition comes with column sizes 25 and 50.
            Assert.Equal(new[] { 25, 50 }, merged.ColumnDefinitions.Select(c => c.DataSize));

            merged.Rows.Add(new[] { "Kurier", "Bote" });
            // Of the rows shown, Fax and Übergabe are not written to maskor.msk, but the added
            // Kurier row is.
            service.SaveDefinition(merged, false);
            Assert.Equal(new[] { "Brief", "E-Mail", "Kurier" }, Lines("maskor.msk").Skip(1).Select(l => l.Split('\t')[0]));
        }

        [Fact]
        public void MergedList_FirstMaskMustExist()
        {
            var service = RaComfoBoxDefinitionServiceFactory.Create(10000);
            // The factory hands out a new service on each call.
            Assert.NotSame(service, RaComfoBoxDefinitionServiceFactory.Create(10000));
            // Names joined with ';' form a merged list, and an unknown first name throws
            // ArgumentException.
            Assert.Throws<ArgumentException>(() => service.GetDefinitionByName("Unbekannt;KorM"));
        }

        [Fact]
        public void Content_CutsTooLongCellsAndFallsBackToTheFirstRow()
        {
            var definition = new RaComfoBoxDefinition { Name = "T", DefaultValue = "fehlt" };
            definition.ColumnDefinitions.Add(new RaComfoBoxColumnDefinition { Name = "A", DataSize = 3 });
            definition.Rows.Add(new[] { "abcdef" });
            // Cells are cut to DataSize, and a default matching no row selects row 0.
            var table = definition.CreateContent(out int selected);
            Assert.Equal("abc", table.Rows[0]["A"]);
            Assert.Equal(0, selected);
        }

        [Fact]
        public void FileAccess_LockedFileIsReportedAfterTheAttempts()
        {
            var file = Path.Combine(_mas, "korg.msk");
            // FileShare.None makes every other open fail until the stream is disposed.
            using (new FileStream(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None))
            {
                // With the arguments 2 and 10, the call gives up and returns false together with
                // an IOException.
                var result = file.TryGetAccess(2, 10);
                Assert.False(result.Item1);
                Assert.IsType<IOException>(result.Item2);
            }
            // Once the lock is released, the same call succeeds.
            Assert.True(file.TryGetAccess(2, 10).Item1);
        }
    }
}
