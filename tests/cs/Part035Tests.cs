/*
 * Exercises the settings library on a workstation runtime that is started once on a temporary copy
 * of start/data. The static constructor copies the ra tree, points the registry at it, and reads
 * the workstation and user INI. It then puts the registry back before any test runs. The in-memory
 * tests cover validation, events, state snapshots, selections and container trees. The INI tests
 * write text through TempIni and compare the file afterwards. The parameter and mask tests touch
 * Dat first, because they read and write under the runtime's data and pool paths.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using galvolin.common.ramain;
using Selvolio.Common.Settings;
using Selvolio.Common.Settings.ContainerModel;
using Selvolio.Common.Settings.Exceptions;
using Selvolio.Common.Settings.IO;
using Selvolio.CommonLib;
using Xunit;

namespace Tests.Cs
{
    /// <summary>035_SelvolioCommonSettings: settings, selections, INI and DAT parameters, container trees, masks, printers.</summary>
    [Collection("RARuntime")]
    public class Part035Tests
    {
        /// <summary>The runtime started once on a copy of start/data, as the program's start does.</summary>
        private static readonly string Dat;

        /// <summary>Starts the runtime when the class's tests begin (test classes run one at a time).</summary>
        static Part035Tests() { Dat = StartRuntime(); }

        /// <summary>
        /// Copies every file under start/data/ra into a fresh GUID-named temp folder, so each run
        /// has its own writable data. The order matters: registry values are saved, then
        /// overwritten, then the runtime refreshes and reads its INI files. The old values are
        /// written back only after that read, so the read happens while the copied paths are in
        /// place.
        /// </summary>
        private static string StartRuntime()
        {
            // Five parent steps from the test binary folder reach the folder that holds
            // start/data.
            string source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data");
            string ra = Path.Combine(Path.GetTempPath(), "enterprise-test-" + Guid.NewGuid().ToString("N"), "ra");
            foreach (string f in Directory.GetFiles(Path.Combine(source, "ra"), "*", SearchOption.AllDirectories))
            {
                // The source ra prefix plus one separator character is cut off, so each file keeps
                // its relative path below the new ra folder.
                string dest = Path.Combine(ra, f.Substring(Path.Combine(source, "ra").Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(dest));
                File.Copy(f, dest);
            }
            var reg = new RAclsRegistry();
            // Each registry key is listed in its spelling variants. A null value marks the user
            // number, which is written as "1"; every other value becomes a path under the copy,
            // for example DatPath -> <temp>\ra\dat.
            var values = new Dictionary<string, string> { { "DatPath", "dat" }, { "Datpath", "dat" }, { "NetRAPath", "dat" }, { "ExePath", "exe" },
                                                          { "ExeRA", "exe" }, { "Exera", "exe" }, { "BenutzerNummer", null }, { "Benutzernummer", null } };
            var before = new Dictionary<string, string>();
            foreach (var v in values)
            {
                string old = null;
                // old stays null when the key does not exist yet, and the restore loop below then
                // deletes the key instead of writing it back.
                reg.QueryUserInformationString("Global", v.Key, ref old);
                before[v.Key] = old;
                reg.WriteUserInformationString("Global", v.Key, v.Value == null ? "1" : Path.Combine(ra, v.Value));
            }
            RARuntime.Instance.RARefresh();
            // The runtime's error string is passed as the assertion message, so a failed read
            // reports the runtime's reason.
            Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini(), RARuntime.Instance.RAErrorString);
            foreach (var v in before)
            {
                // Empty or absent original values are removed rather than written as empty
                // strings, so the registry ends with the keys it had before.
                if (string.IsNullOrEmpty(v.Value)) reg.DeleteUserInformationValue("Global", v.Key);
                else reg.WriteUserInformationString("Global", v.Key, v.Value);
            }
            // The data folder of the copy, which the parameter and mask tests use through the
            // runtime.
            return Path.Combine(ra, "dat");
        }

        /// <summary>
        /// Writes the text to a new temp file and returns the file's path. The "\n" line ends are
        /// kept exactly as given, and the file is left in place after the test.
        /// </summary>
        private static string TempIni(string text)
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, text);
            return file;
        }

        /// <summary>
        /// 15 lies above MaxValue 10 and null is not an int, so each raises only ValueRejected. 7
        /// raises ValueChanging and then ValueChanged with HasChanged true. The snapshot taken
        /// before these changes brings back 5. A snapshot taken from a different setting is
        /// expected to throw InvalidOperationException.
        /// </summary>
        [Fact]
        public void Setting_KeepsValidValue_RejectsOutOfRange_AndUndoesByState()
        {
            var setting = new IntSetting("Wert", 5) { MinValue = 0, MaxValue = 10 };
            var events = new List<string>();
            setting.ValueChanging += (s, e) => events.Add("changing " + e.NewValue);
            setting.ValueChanged += (s, e) => events.Add("changed " + e.HasChanged);
            setting.ValueRejected += (s, e) => events.Add("rejected");
            IState state = setting.GetState();

            setting.Value = 15;
            setting.Value = null;
            setting.Value = 7;

            Assert.Equal(new[] { "rejected", "rejected", "changing 7", "changed True" }, events);
            Assert.Equal(7, setting.Value);
            setting.ApplyState(state);
            Assert.Equal(5, setting.Value);
            Assert.Throws<InvalidOperationException>(() => setting.ApplyState(new IntSetting().GetState()));
        }

        [Fact]
        public void Setting_Rules_Rounding_Cancel_WrongType_Path_Address_Toggle()
        {
            // With DecimalPlaces 2, the test expects 2.345 to round to 2.35, so a midpoint rounds
            // away from zero; banker's rounding would give 2.34.
            var amount = new DecimalSetting("Betrag", 1m) { DecimalPlaces = 2 };
            amount.Value = 2.345m;
            Assert.Equal(2.35m, amount.Value);

            var text = new StringSetting("Text", "alt");
            // Cancelling in ValueChanging keeps the old value "alt".
            text.ValueChanging += (s, e) => e.SetCancelled("nein");
            text.Value = "neu";
            Assert.Equal("alt", text.Value);
            // An int assigned through the untyped ISetting interface to a string setting is
            // expected to throw InvalidValueException.
            Assert.Throws<InvalidValueException>(() => ((ISetting)text).Value = 3);

            var path = new PathSetting("Pfad");
            // A path containing a NUL character is not taken, so the value stays null.
            path.Value = "a\0b";
            Assert.Null(path.Value);

            // The predicate holds only from 5 up, so neither -1 nor 3 is taken and the start value
            // 1 remains.
            var address = new AddressSetting("Adresse", 1, "", i => i >= 5);
            address.Value = -1;
            address.Value = 3;
            Assert.Equal(1, address.Value);

            // The snapshot covers both the toggle flag and the inner setting's value, so applying
            // it undoes both changes.
            var toggle = new Toggleable<string>(new StringSetting("Innen", "x"), "Umschalter", false);
            IState state = toggle.GetState();
            toggle.IsActive = true;
            toggle.InnerValue = "y";
            toggle.ApplyState(state);
            Assert.False(toggle.IsActive);
            Assert.Equal("x", toggle.InnerValue);
            Assert.Throws<NotSupportedException>(() => toggle.ValueRejected += (s, e) => { });
        }

        /// <summary>
        /// Assigning "x", which is not among the items, leaves "b". Removing the selected item
        /// clears the selection and raises ItemsChanged exactly once. ManyOfMany drops a removed
        /// item from its selection, turns a null value into an empty one, and its Clear empties the
        /// items. Subscribing ValueChanging through IManyOfMany throws NotSupportedException.
        /// </summary>
        [Fact]
        public void Pick_KeepsSelectionConsistentWithItems()
        {
            var one = new OneOfMany<string>("Auswahl", new[] { "a", "b", "c" }, "b");
            int itemsChanged = 0;
            one.ItemsChanged += (s, e) => itemsChanged++;
            one.Value = "x";
            Assert.Equal("b", one.Value);
            one.Remove("b");
            Assert.Null(one.Value);
            Assert.Equal(1, itemsChanged);

            var many = new ManyOfMany<string>("Auswahl", new[] { "a", "b", "c" }, new[] { "a", "c" });
            many.Remove("c");
            Assert.Equal(new[] { "a" }, many.Value);
            many.Value = null;
            Assert.Empty(many.Value);
            many.Clear();
            Assert.Empty(many.Items);
            Assert.Throws<NotSupportedException>(() => ((IManyOfMany)many).ValueChanging += (s, e) => { });
        }

        [Fact]
        public void Ini_LoadsKeysIntoSettings_DefaultsUnreadableText_AndSavesBack()
        {
            string ini = TempIni("[Allg]\nAnzahl=12\nAktiv=vielleicht\n");
            var count = new IntSetting("Anzahl");
            var active = new BooleanSetting("Aktiv", true);
            var scope = new OneOfMany<SettingScope>("Scope", new[] { SettingScope.None, SettingScope.Local, SettingScope.Global });
            // Section and key names match regardless of case: "allg"/"anzahl" find the file's
            // [Allg] and Anzahl.
            SettingIO io = SettingIOUtils.BuildBulkSettingIO(
                SettingIOUtils.BuildIntSettingIO(count, ini, "allg", "anzahl"),
                SettingIOUtils.BuildBooleanSettingIO(active, ini, "Allg", "Aktiv"),
                SettingIOUtils.BuildEnumSettingIO(scope, ini, "Allg", "Scope",
                    new Dictionary<SettingScope, string> { { SettingScope.Local, "lokal" }, { SettingScope.Global, "global" } }, SettingScope.Local));

            // Load returns false for this file but still fills what it can. Anzahl reads 12. The
            // unreadable "vielleicht" leaves Aktiv false, despite the setting's own start value
            // true. The absent Scope key takes Local, the default passed to the enum IO.
            Assert.False(io.Load());
            Assert.Equal(12, count.Value);
            Assert.False(active.Value);
            Assert.Equal(SettingScope.Local, scope.Value);

            count.Value = 20;
            active.Value = true;
            scope.Value = SettingScope.Global;
            Assert.True(io.Save());
            // Save keeps the file's own casing of section and key, writes true as "J", writes the
            // enum through the mapping as "global", and appends the new key at the end of its
            // section. \r is stripped before comparing, so the test does not depend on the
            // line-end style.
            Assert.Equal("[Allg]\nAnzahl=20\nAktiv=J\nScope=global\n", File.ReadAllText(ini).Replace("\r", ""));
        }

        [Fact]
        public void IniUtils_Rules_MissingKey_NullRemoves_NewSection_BadKey()
        {
            // The file starts with a comment line and has spaces around the value.
            string ini = TempIni("; Kommentar\n[A]\nX = 1 \n");
            // Lookup ignores case, and the value is trimmed: "X = 1 " reads as "1".
            Assert.Equal("1", IniUtils.Read(ini, "a", "x"));
            // A missing key and a missing file both read as null.
            Assert.Null(IniUtils.Read(ini, "A", "Y"));
            Assert.Null(IniUtils.Read(ini + ".fehlt", "A", "X"));
            Assert.True(IniUtils.Write(ini, "B", "Y", "2"));
            Assert.True(IniUtils.Write(ini, "A", "X", null));
            // Writing null removed X but left the empty [A] header in place. The new section [B]
            // is appended after it, and the comment line survives.
            Assert.Equal("; Kommentar\n[A]\n[B]\nY=2\n", File.ReadAllText(ini).Replace("\r", ""));
            // A key starting with '=' is expected to throw InvalidKeyException.
            Assert.Throws<InvalidKeyException>(() => IniUtils.Write(ini, "A", "=X", "1"));
        }

        [Fact]
        public void Tree_DescribesContainersIndentedWithValues()
        {
            var root = new ContainerContainer("Einstellungen");
            var group = new SettingContainer("Allgemein");
            root.AddContainer(group);
            group.AddString("Name");
            group.AddInt("Anzahl", 3);
            group.AddSetting(new ManyOfMany<string>("Liste", new[] { "a", "b" }, new[] { "a", "b" }), SettingScope.Local);
            group.AddSetting(new Toggleable<string>(new StringSetting("Aus", "x"), "Aus", false), SettingScope.Global);

            // Nested container headers are indented four spaces and settings six. An unset string
            // prints as <leer>, a ManyOfMany joins its selection with ", ", and a Toggleable
            // prefixes its flag as (Active:False).
            Assert.Equal("[Einstellungen]\n    [Allgemein]\n      Name: <leer>\n      Anzahl: 3\n      Liste: a, b\n      Aus: (Active:False) x\n",
                         root.GetDetailedInfo().Replace("\r", ""));
            // The scope given to AddSetting is kept as the setting's metadata.
            Assert.Equal(SettingScope.Global, group.GetSettingMetaData(group.Settings.Last()).Scope);
        }

        [Fact]
        public void Param_ReadsAndChecksParameters_EmptyPartIsRefused()
        {
            // Reading Dat ties the test to the runtime setup in the static constructor.
            Assert.NotNull(Dat);
            string content = ParamUtils.ReadParam(199);
            Assert.False(string.IsNullOrEmpty(content));
            // Parameter 199 must be non-empty in the copied data. Its own first character
            // therefore counts as set, while a text it does not contain does not.
            Assert.True(ParamUtils.IsSet(199, content.Substring(0, 1)));
            Assert.False(ParamUtils.IsSet(199, "#nicht#"));
            // A blank part or an empty part is expected to throw ArgumentException.
            Assert.Throws<ArgumentException>(() => ParamUtils.IsSet(199, " "));
            Assert.Throws<ArgumentException>(() => ParamUtils.SetTo(199, "", true));
        }

        [Fact]
        public void Mask_LoadsRowsAndProperties_SavesIntoPool_NeedsMaskenDat()
        {
            Assert.NotNull(Dat);
            // MakeUsefulObject turns each row's cells into an object; here the first two cells
            // become a tuple.
            var loader = new MaskLoader<Tuple<string, string>>("AktStand") { MakeUsefulObject = a => Tuple.Create(a[0], a[1]) };
            Assert.Equal("laufend", loader.Load().Single(t => t.Item1 == "LF").Item2);
            // These properties come from the mask's metadata, not from its rows, and
            // GetMaskProperties lists their names in the stored order.
            Assert.Equal(-1, loader.GetMaskProperty<int>("ZWahl"));
            Assert.Equal(0, loader.GetMaskProperty<int>("Default"));
            Assert.Equal(new[] { "Kuerzel", "Sachstand" }, loader.GetMaskProperty<string[]>("ColCaptions"));
            Assert.Equal(new[] { "Cols", "ColCaptions", "ZWahl", "Default" }, loader.GetMaskProperties());

            // The loader can also be built from a mask number. IsRowValid filters rows before they
            // are turned into objects, so rows with "RU" in the first cell are dropped and two
            // remain.
            var byId = new MaskLoader<string[]>(13) { MakeUsefulObject = a => a, IsRowValid = a => a[0] != "RU" };
            Assert.Equal(2, byId.Load().Count());

            // Constructing a loader for an unknown mask name is expected to throw immediately.
            Assert.Throws<InvalidOperationException>(() => new MaskLoader<string[]>("Fehlt"));
            // masken.dat lives in the mas folder under the runtime's data path.
            string masken = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mas", "masken.dat");
            File.Move(masken, masken + ".weg");
            try
            {
                var ex = Assert.Throws<InvalidOperationException>(() => loader.GetMaskProperty<int>("Cols"));
                Assert.Equal("masken.dat not found", ex.Message);
            }
            finally
            {
                // The file is moved back in finally, so a failing assertion does not leave later
                // tests without masken.dat.
                File.Move(masken + ".weg", masken);
            }
        }

        [Fact]
        public void Mask_SaveWritesMetaLineAndRows()
        {
            Assert.NotNull(Dat);
            // With the true argument the loader can be built for a mask that has no file yet.
            var loader = new MaskLoader<string[]>("Neu", true) { MakeUsefulObject = a => a };
            loader.SaveMask(new[] { new Row("A", "eins"), new Row("B", "zwei") }, new Meta());
            // The meta line comes from Meta: Ziffernwahl true gives ZWahl=1, and
            // SelectedIndexDefault 1 gives Default=1. Each row follows as its cells joined by
            // tabs. The file is written under the pool path, not the data path.
            Assert.Equal("ZWahl=1;Default=1;\nA\teins\nB\tzwei\n",
                         File.ReadAllText(Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "mas", "Neu.msk")).Replace("\r", ""));
            // After UpdateMetaLine, the freshly saved Default value reads back as 1.
            loader.UpdateMetaLine();
            Assert.Equal(1, loader.GetMaskProperty<int>("Default"));
        }

        [Fact]
        public void Printers_DefaultIsInstalled_NoNameHasNoTraysNorDuplex()
        {
            string printer = PrintInfoHelper.GetDefaultPrinter();
            // A machine without printers may report no default, so null is accepted; otherwise the
            // default must be one of the installed names.
            Assert.True(printer == null || PrintInfoHelper.GetPrinterNames().Contains(printer));
            Assert.Empty(PrintInfoHelper.GetPaperTrays(" "));
            Assert.False(PrintInfoHelper.CanDuplex(null));
        }

        /// <summary>
        /// Fills the inherited dictionary with one key per cell, named Col0, Col1 and so on in
        /// order.
        /// </summary>
        private class Row : DynamicMaskEntry
        {
            public Row(params string[] cells)
            {
                for (int i = 0; i < cells.Length; i++) dictionary["Col" + i] = cells[i];
            }
        }

        /// <summary>
        /// Fixed answers for a two-column, single-selection mask named Neu; the nulls leave
        /// captions, lengths, colours and valid characters unset.
        /// </summary>
        private class Meta : IEditMaskDialogMeta
        {
            public string Name => "Neu";
            public int Columns => 2;
            public int[] ColumnsMaxLength => null;
            public string[] ColCaptions => null;
            public bool Ziffernwahl => true;
            public int SelectedIndexDefault => 1;
            public int[] SelectedIndexesDefault => null;
            public int? ColorColIndex => null;
            public string[] ColumnsValidChars => null;
            public bool EditEnabled => true;
            public bool IsManyOfMany => false;
        }
    }
}
