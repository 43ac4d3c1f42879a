/*
 * Checks the sheet's view models and what they produce: printing, linked switches and captions,
 * RTF export and plain text. Each test builds a KostensatzViewModel over a fresh civil sheet's
 * data, sets the inputs afterwards through BasisVM, and then reads captions or exported text.
 * Amounts are matched in German format, so the constructor sets de-DE and Dispose restores the
 * previous culture.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using Selvolio.Kostenrisiko;
using Selvolio.Kostenrisiko.Data;
using Selvolio.Kostenrisiko.VM.Export;
using Selvolio.Kostenrisiko.VM.ViewModel;
using Xunit;

namespace Tests.Cs
{
    /// <summary>Amounts as in Part040Tests (10 000 civil, 19 % VAT); the inputs are set after the view model exists, as in the window.</summary>
    public class Part041Tests : IDisposable
    {
        /// <summary>
        /// The caller's culture, restored in Dispose. xUnit makes a new instance for each test, so
        /// each test runs under de-DE.
        /// </summary>
        private readonly CultureInfo _culture = Thread.CurrentThread.CurrentCulture;

        public Part041Tests()
        {
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        }

        public void Dispose()
        {
            Thread.CurrentThread.CurrentCulture = _culture;
        }

        private static KostensatzViewModel ViewModel(bool aussergerichtlich, bool erste, bool zweite = false, bool einigung = false)
        {
            var vm = new KostensatzViewModel(new ZivilrechtKostensatz().KostensatzDaten, Rechtsform.Zivilrecht, null);
            var b = vm.BasisVM.Basis;
            b.Umsatzsteuersatz = 19m;
            b.MitAussergerichtlichenKosten = aussergerichtlich;
            b.MitErsterInstanz = erste;
            b.MitZweiterInstanz = zweite;
            b.MitEinigung = einigung;
            b.Streitwert = 10000m;
            return vm;
        }

        [Fact]
        public void CostSheetIsPrintedOnTheDefaultPrinter()
        {
            // The default printer is 034's CUPS file printer "Datei".
            string printed = Part034Tests.PrintedOnTheFilePrinter(() => KostensatzPrinter.PrintKostensatz(ViewModel(true, true, true), false));

            // The PostScript page count comment must start with a non-zero digit, so at least one
            // page came out.
            Assert.Matches(@"%%Pages: [1-9]", printed);
        }

        [Fact]
        public void ViewModelsLinkSwitchesAcrossInstancesAndCaptionThem()
        {
            var vm = ViewModel(false, true, true, einigung: true);
            var anwaelte = new[] { vm.ErsteInstanzVM, vm.ZweiteInstanzVM, vm.DritteInstanzVM }.SelectMany(i => new[] { i.VertretungVM, i.GegnerVM });
            // The settlement switch on Basis shows settlement fields for the own and opposing
            // lawyer in all three instances.
            Assert.All(anwaelte, a => Assert.True(a.ShowEinigung));

            vm.ZweiteInstanzVM.VertretungVM.ShowDetails = true;
            // Showing details for the second instance's own lawyer also shows them for the first
            // and third, but not for the opposing lawyer.
            Assert.True(vm.ErsteInstanzVM.VertretungVM.ShowDetails && vm.DritteInstanzVM.VertretungVM.ShowDetails);
            Assert.False(vm.ErsteInstanzVM.GegnerVM.ShowDetails);

            Assert.Equal(LabelStyle.Klage, vm.ErsteInstanzVM.Labels);
            Assert.Equal(LabelStyle.Berufung, vm.ZweiteInstanzVM.Labels);
            Assert.StartsWith("Verfahrensgebühr 3100", vm.ErsteInstanzVM.VertretungVM.LbVerfahrensgebuehr);
            // The second-instance caption starts with its number directly, unlike the first
            // instance's text prefix.
            Assert.StartsWith("3200", vm.ZweiteInstanzVM.VertretungVM.LbVerfahrensgebuehr);

            vm.Rechtsform = Rechtsform.Familienrecht;
            // Changing the law field updates the caption.
            Assert.Equal("Familienrecht", vm.LbName);
        }

        [Fact]
        public void ThirdInstanceWithoutLawFieldCitesBothProcedureFees()
        {
            var daten = new ZivilrechtKostensatz().DritteInstanz.Vertretung;
            // Without a law field the short caption starts with 3208 and a comma, so a second
            // number follows. Civil law starts with 3206.
            Assert.StartsWith("3208,", new AnwaltskostenViewModel(daten, 3, Rechtsform.None).LbVerfahrensgebuehrShort);
            Assert.StartsWith("3206", new AnwaltskostenViewModel(daten, 3, Rechtsform.Zivilrecht).LbVerfahrensgebuehrShort);
        }

        [Fact]
        public void RtfExportWritesSectionsThatAreSwitchedOn()
        {
            var rtf = new RtfExport().ExportToRtf(ViewModel(true, true));
            Assert.StartsWith(@"{\rtf1", rtf);
            Assert.Contains("Kostenrisiko - Zivilrecht", rtf);
            Assert.Contains(@"973,66\uc1\u160", rtf); // out of court
            Assert.Contains(@"1.375,52\uc1\u160", rtf); // own lawyer, 1st instance

            var vm = ViewModel(false, true);
            vm.BasisVM.Basis.MitGerichtlicherVertretung = false;
            // Without court representation, no section mentioning Vertretung is written at all.
            Assert.DoesNotContain("Vertretung", new RtfExport().ExportToRtf(vm));
        }

        [Fact]
        public void RtfTablesShareColumnsOrFillThePage()
        {
            // Basic and out-of-court tables get the same two columns; the court table fills the width between the margins.
            var vm = ViewModel(true, true, true);
            var rtf = new RtfExport().ExportToRtf(vm);
            // Each \cellx value is a cell's right edge in twips, in the order the tables are
            // written.
            var ends = Regex.Matches(rtf, @"\\cellx(\d+)").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).ToList();
            var basis = ends.Take(2).ToList();
            // The 11th and 12th edges are taken as the out-of-court table's two cells.
            var aussergerichtlich = ends.Skip(10).Take(2).ToList();
            Assert.Equal(basis, aussergerichtlich);
            Assert.True(basis[1] < 11906 - 2 * 851);
            // The last edge, the court table's, reaches 11906 - 2*851 = 10204.
            Assert.Equal(11906 - 2 * 851, ends.Last());

            vm.BasisVM.Basis.MitAussergerichtlichenKosten = false;
            ends = Regex.Matches(new RtfExport().ExportToRtf(vm), @"\\cellx(\d+)").Cast<Match>().Select(m => int.Parse(m.Groups[1].Value)).ToList();
            // With the out-of-court table gone, the first table's second edge reaches the full
            // width instead.
            Assert.Equal(11906 - 2 * 851, ends[1]);
        }

        [Fact]
        public void QuotaTableHasOneColumnPerPartyAndInstanceAndBoldBreakEven()
        {
            var vm = ViewModel(false, true, true);
            // A value that differs only in the second instance adds its row to the quota table's
            // head.
            vm.ZweiteInstanzVM.Instanz.Streitwert = 8000m;
            var rtf = new RtfExport().ExportToRtf(vm.QuotentabelleVM);
            Assert.Contains("Abweichender Streitwert 2. Instanz", rtf);
            Assert.DoesNotContain("Abweichender Streitwert 1. Instanz", rtf);
            Assert.Contains("Streitwert ist Klageforderung", rtf);
            // Cuts the header row from the Quote cell to its end.
            var kopf = rtf.Substring(rtf.IndexOf(@"\qc Quote"));
            kopf = kopf.Substring(0, kopf.IndexOf(@"\row"));
            // Skips the Quote cell and compares the remaining captions in their RTF-escaped form.
            Assert.Equal(new[] { "1. Instanz Kläger", "2. Instanz Kläger", "1. Instanz Gegner", "2. Instanz Gegner" }.Select(RtfText), Regex.Matches(kopf, @"\\qc ([^\r\n]*)\\cell").Cast<Match>().Select(m => m.Groups[1].Value).Skip(1));
            // Counts the bold rows whose next line starts a number cell, one for each break-even
            // entry.
            Assert.Equal(vm.Kostensatz.Quotentabelle.Eintraege.Count(e => e.IsBreakEvenQuote), Regex.Matches(rtf, @"\\b\\i0[^\r\n]*\r?\n\\li50\\ri50 \d").Count);
        }

        [Fact]
        public void PlainTextListsOnlySwitchedOnSections()
        {
            var text = PlainTextExporter.ExportToPlainText(ViewModel(false, true, einigung: true));
            // German format with a no-break space before the euro sign.
            Assert.Contains("Gegenstandswert/Streitwert:     10.000,00\u00A0€", text);
            Assert.DoesNotContain("Außergerichtliche Vertretung", text);
            Assert.Contains("Einigungsgebühr 1003,", text);

            // Out of court only, so the court part is left out.
            text = PlainTextExporter.ExportToPlainText(ViewModel(true, false));
            Assert.Contains("Summe außergerichtlich:     973,66\u00A0€", text);
            Assert.DoesNotContain("Gerichtliche Vertretung", text);
        }

        private static string RtfText(string text) => string.Concat(text.Select(c => c > 127 ? $@"\uc1\u{(int)c}{c}" : c.ToString()));
    }
}
