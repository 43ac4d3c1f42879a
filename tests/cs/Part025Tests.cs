/*
 * Drives UI controls, the printing engine and a few helpers against a copy of the start/data
 * folder prepared once per run. A lazily run Setup copies the folder to a temporary location,
 * writes the user registry values the runtime reads, refreshes the runtime and ensures a product
 * name value exists. Tests select pick-list masks by number, drive a modal dialog with a WinForms
 * timer, fill RTF blocks and forms through RAPrinter, and compare a barcode image's pixel row
 * against an expected pattern.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using galvolin.common.contracts;
using galvolin.common.ramain;
using galvolin.ui;
using galvolin.ui.wdm;
using Xunit;

namespace Tests.Cs
{
    /// <summary>
    /// 025's controls and printing on a copy of start/data: the runtime (024) is pointed at the copy as the start
    /// does; the suite runs in German on Windows (culture, product name in HKLM).
    /// </summary>
    public class Part025Tests
    {
        /// <summary>
        /// Lazy runs Setup once for all instances, although xUnit creates a new one per test; every
        /// instance then reads the same data path.
        /// </summary>
        private static readonly Lazy<string> Data = new Lazy<string>(Setup);
        private readonly string _dat = Data.Value;

        private static string Setup()
        {
            // Climbs five directories from the test binaries to reach the start/data folder.
            var source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data");
            var target = Path.Combine(Path.GetTempPath(), "enterprise-test-" + Guid.NewGuid().ToString("N"));
            foreach (var f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                // Keeps the path after source and its separator, so the copy has the same tree.
                var dest = Path.Combine(target, f.Substring(source.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(dest));
                File.Copy(f, dest);
            }
            var dat = Path.Combine(target, "ra", "dat");
            var reg = new RAclsRegistry();
            // DatPath and NetRAPath both point at the copied dat folder, and ExePath and ExeRA at
            // exe.
            reg.WriteUserInformationString("Global", "DatPath", dat);
            reg.WriteUserInformationString("Global", "ExePath", Path.Combine(target, "ra", "exe"));
            reg.WriteUserInformationString("Global", "NetRAPath", dat);
            reg.WriteUserInformationString("Global", "ExeRA", Path.Combine(target, "ra", "exe"));
            reg.WriteUserInformationString("Global", "BenutzerNummer", "1");
            // The runtime is refreshed after the writes and then reads the user settings from the
            // copy; a false result fails setup.
            RARuntime.Instance.RARefresh();
            Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini());
            // A product name is written only where none exists, leaving any present value
            // untouched.
            using (var key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion"))
                if (key.GetValue("ProductName") == null) key.SetValue("ProductName", "Windows 10 Pro");
            return dat;
        }

        public Part025Tests()
        {
            // German culture gives the comma decimal separator, dot grouping and date format that
            // the amount, date and deadline checks expect.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        }

        [Fact]
        public void PickList_ReadsMaskEntriesFromMasFolder()
        {
            var comfo = new XPComfo();
            // Mask 12 is read from the copied mas folder; the first column holds the short entry
            // and the second the full salutation.
            comfo.Maske = (XPMasken)12;
            Assert.Equal(new[] { "Herr", "Frau", "Damen" }, comfo.Items.Cast<XPComfoItem>().Select(i => i.Cells[0]));
            Assert.Equal("Sehr geehrte Frau", comfo.Items.Cast<XPComfoItem>().ElementAt(1).Cells[1]);
        }

        [Fact]
        public void PickListNew_TakesMaskSettingsAndEntriesFromMaskList()
        {
            var comfo = new XPComfoNew();
            comfo.Maske = (XPMasken)12;
            // The new pick list exposes the mask's name, column count and full file name.
            Assert.Equal("Anrede/Briefanrede", comfo.Mask.Name);
            Assert.Equal(2, comfo.Mask.Cols);
            Assert.EndsWith(Path.Combine("mas", "anrede.msk"), comfo.Mask.FilenameComplete);
            Assert.Equal(3, comfo.Items.Count);
            // The mask object is the very instance MaskList returns for the same number.
            Assert.Same(comfo.Mask, ra.data.mask.MaskList.GetMaske((XPMasken)12));
        }

        [Fact]
        public void PickList_UnknownMaskGivesNoEntries()
        {
            var comfo = new XPComfo();
            // A number with no mask leaves the list empty instead of throwing.
            comfo.Maske = (XPMasken)4711;
            Assert.Empty(comfo.Items);
        }

        [Fact]
        public void MessageDialog_ReturnsWhetherTheBoxWasTicked()
        {
            // The timer ticks on the message loop that ShowDialog runs, so the handler can reach
            // the open dialog; it stops itself so that it fires only once.
            var timer = new System.Windows.Forms.Timer { Interval = 500 };
            timer.Tick += (s, e) =>
            {
                timer.Stop();
                // The dialog is taken to be the last open form.
                var dlg = Application.OpenForms.Cast<Form>().Last();
                foreach (var box in Descendants(dlg).OfType<CheckBox>()) box.Checked = true;
                // Clicking OK ends the modal call, and ShowDialog returns true because the box was
                // ticked.
                Descendants(dlg).OfType<XPSAbschluss>().First().Button(XPSAbschluss.btnIds.idOK).PerformClick();
            };
            timer.Start();
            Assert.True(XPInfo.ShowDialog("Frist notiert?", "Test", XPInfoDialogIconEnum.Question, true));
        }

        /// <summary>
        /// Depth-first, each control followed by its own descendants.
        /// </summary>
        private static System.Collections.Generic.IEnumerable<Control> Descendants(Control c) =>
            c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(Descendants(x)));

        [Fact]
        public void Amount_IsShownWithSeparatorsAndUnit()
        {
            var amount = new XPBetrag { Value = 1234.5 };
            // Under German culture, 1234.5 is shown with a dot grouping the thousands, a comma
            // before two decimals, and the euro sign.
            Assert.Equal("1.234,50 €", amount.Text);
        }

        [Fact]
        public void FileNumber_SplitsIntoItsParts()
        {
            // 123/24-1A2 splits into running number 123, year 24 read as 2024, sub-file 1, party
            // type A and party number 2; the main file number keeps only the part before the dash.
            var nr = new uiAktennummer("123/24-1A2", true, true);
            Assert.True(nr.OK);
            Assert.Equal(123, nr.LaufendeNummer);
            Assert.Equal(2024, nr.Jahrgang);
            Assert.Equal(1, nr.UnteraktenNummer);
            Assert.Equal("A", nr.BeteiligtenArt);
            Assert.Equal(2, nr.BeteiligtenNummer);
            Assert.Equal("123/24", nr.GetAktennummerHauptakte());
            // Input lacking the expected parts is not OK.
            Assert.False(new uiAktennummer("12x", true, true).OK);
        }

        [Fact]
        public void FormList_ListsDescribedFormsOnceThoughPoolAndDataShareTheFolder()
        {
            // In start/data the pool and the data path are one folder, so each form stands in both lists.
            var list = DataSources.GetFormularList("#00");
            Assert.Equal(new[] { "Antrag auf Akteneinsicht" }, list.Select(f => f.Text));
        }

        [Fact]
        public void TextBlock_FillsVariablesAndDeadlinesOfEveryLength()
        {
            var file = Path.Combine(Path.GetTempPath(), "block025-" + Guid.NewGuid().ToString("N") + ".rtf");
            // The block holds a variable, deadline markers with one or two digits, one of them
            // with a leading zero, and the RTF escape \'e4 that appears as ä in the text.
            File.WriteAllText(file, @"{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Zahlung $BETRAG bis ^Frist14, sp\'e4testens ^Frist1 oder ^Frist05.\par}");
            var rap = new RAPrinter();
            rap.BLoadBlockFile(file, false);
            rap.BChangeBlock("$BETRAG", "100,00");
            // Prints page 0 into PDoc, where the text can be read back.
            rap.BPrintBlockPage(0, false);
            var text = rap.PDoc.ToText();
            var today = DateTime.Today;
            // ^Frist14 becomes today plus 14 days in the short date format; ^Frist1 and ^Frist05
            // give one and five days.
            Assert.Contains("Zahlung 100,00 bis " + today.AddDays(14).ToShortDateString() + ",", text);
            Assert.Contains("spätestens " + today.AddDays(1).ToShortDateString() + " oder " + today.AddDays(5).ToShortDateString() + ".", text);
            Assert.DoesNotContain("^Frist", text);
        }

        [Fact]
        public void WdmForm_LoadsPagesAndVariablesAndTakesValues()
        {
            var rap = new RAPrinter();
            // Loads the form from the copied data folder; it ends up as the last item in PDoc.
            Assert.True(rap.CLoadWDMFormular(_dat, "brief.#00", 2));
            var rep = (RepData)rap.PDoc.Last();
            Assert.Equal(2, rep.Pages());
            // The variable names of page 1 are collected by index, and MANDANT appears in
            // capitals.
            Assert.Contains("MANDANT", Enumerable.Range(0, rep.VarCount(1)).Select(i => rep.VarList(1, i)));
            // The variable is changed and read back as Mandant, a different case from the one the
            // list shows.
            rap.CChangeFormular("Mandant", "Erika Muster");
            Assert.Equal("Erika Muster", rap.CGetFormular("Mandant"));
        }

        [Fact]
        public void RtfMerge_KeepsBothTextsInOrder()
        {
            // The third argument is the separator placed between the two parts.
            var merged = RTFUtiles.MergeRTFs(@"{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Erster Teil\par}", @"{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Zweiter Teil\par}", @"\par ");
            // A RichTextBox turns the merged RTF back into plain text for the checks.
            using (var box = new RichTextBox { Rtf = merged })
            {
                Assert.True(box.Text.IndexOf("Erster Teil") < box.Text.IndexOf("Zweiter Teil"));
                Assert.True(box.Text.IndexOf("Erster Teil") >= 0);
            }
        }

        [Fact]
        public void Ean13BarCodeCellDrawsTheStandardBarsWithTheCheckDigit()
        {
            // 400638133393 with check digit 1: guards, left half in the parity of the leading 4, right half; 5 px quiet zone.
            const string bars = "10100011010100111010111101111010001001011001101010100001010000101000010111010010000101100110101";
            // Encode takes the twelve digits and the check digit as separate arguments.
            using (var image = new galvolin.ui.barcode.EAN13().Encode("400638133393", 1))
            {
                // Samples pixel row 5 starting at x = 5, just after the quiet zone, one pixel per
                // bar position; dark pixels count as 1.
                var row = new string(Enumerable.Range(5, bars.Length).Select(x => image.GetPixel(x, 5).GetBrightness() < 0.5f ? '1' : '0').ToArray());
                Assert.Equal(bars, row);
            }
        }
    }
}
