/*
 * Tests the list-mask editor view model without its window. Tests get a fresh definition service
 * and view model through Editor, add grid rows through AddRow, and run or query SaveMaskCommand.
 * All tests in the class share one data directory that Setup prepares, so rows saved by one test
 * stay in the masks that later tests read.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using galvolin.common.ramain;
using Selvolio.RaComfoBox.DataProvider.Model;
using Selvolio.RaComfoBox.View.Windows.ViewModel;
using Xunit;

namespace Tests.Cs
{
    /// <summary>
    /// 047's editor window view model (the WPF controls and window do not run under Mono) on a copy of start/data.
    /// </summary>
    public class Part047Tests
    {
        /// <summary>
        /// Lazy runs Setup once for the class, although xUnit creates an instance per test; running
        /// it again would append the mask line to masken.dat a second time.
        /// </summary>
        private static readonly Lazy<string> Data = new Lazy<string>(Setup);
        private readonly string _dat = Data.Value;

        private static string Setup()
        {
            var dat = Part039Tests.StartRuntimeOnCopyOfStartData();
            // An e-inbox list (mask 119, keys numbered) beside the shipped ones.
            File.AppendAllText(Path.Combine(dat, "mas", "masken.dat"), "efach.msk\tEFach=119\tName=E-Fach;Cols=2;ColAttrib=NumAutoIncr;\r\n");
            File.WriteAllText(Path.Combine(dat, "mas", "efach.msk"), "Name=E-Fach;\r\n0\tZentral\r\n");
            return dat;
        }

        /// <summary>
        /// The change callback runs on the definition before the view model is built, so flags such
        /// as AutoIncrement or AllowEdit are already set when the model derives AllowMove and its
        /// save rules. The definition is handed out so tests can check what saving wrote into it.
        /// </summary>
        private static RaComfoBoxEditorWindowViewModel Editor(int id, out RaComfoBoxDefinition definition, Action<RaComfoBoxDefinition> change = null)
        {
            // A new service, as RaComfoBox starts with: the factory's shared one keeps the catalogue it read first.
            var service = new RaComfoBoxDefinitionService();
            definition = service.GetDefinitionById(id);
            change?.Invoke(definition);
            return new RaComfoBoxEditorWindowViewModel(definition, service);
        }

        private static void AddRow(RaComfoBoxEditorWindowViewModel model, params string[] cells)
        {
            var row = model.ComfoContent.NewRow();
            // Cells fill columns by index from 0; columns past the given cells keep the new row's
            // defaults.
            for (var i = 0; i < cells.Length; i++) row[i] = cells[i];
            model.ComfoContent.Rows.Add(row);
        }

        [Fact]
        public void EditList_SavesGridRowsToTheMaskFile()
        {
            var model = Editor(13, out var definition);
            Assert.Equal("7004", model.HelpKeyword);          // mask 13: the SchlagW rules
            var before = definition.Rows.Select(r => r[0]).ToList();
            AddRow(model, "WV", "Wiedervorlage");
            Assert.True(model.SaveMaskCommand.CanExecute(null));
            model.SaveMaskCommand.Execute(null);
            var reread = new RaComfoBoxDefinitionService().GetDefinitionById(13);
            // Reading through a second service shows the row reached the mask file, not just the
            // in-memory definition. The keys captured before saving keep the check valid whatever
            // earlier tests appended to mask 13.
            Assert.Equal(before.Concat(new[] { "WV" }), reread.Rows.Select(r => r[0]));
            Assert.Equal("Wiedervorlage", reread.Rows.Last()[1]);
        }

        [Fact]
        public void DefaultList_StartsWithAnEmptyRowAndShiftsTheDefault()
        {
            var model = Editor(13, out _);
            // Row 0 of the default list is an empty entry, so the list's own first entry moves to
            // index 1.
            Assert.Equal("", model.DefaultValueContent.Rows[0][0]);
            Assert.Equal("AB", model.DefaultValueContent.Rows[1][1]);
            Assert.Equal(model.DefaultValueIndex, model.LastDefaultValueIndex);
            Assert.Equal("7000", Editor(12, out _).HelpKeyword);   // masks without own rules
        }

        [Fact]
        public void Save_NumbersEmptyKeysWithTheFirstFreeNumber()
        {
            var model = Editor(13, out var definition, d => { d.AutoIncrement = true; d.NumberFormat = "00"; });
            Assert.False(model.AllowMove);                    // no moving while keys are numbered
            AddRow(model, "", "eins");
            AddRow(model, "", "zwei");
            model.SaveMaskCommand.Execute(null);
            Assert.Equal(new[] { "01", "02" }, definition.Rows.Skip(definition.Rows.Count - 2).Select(r => r[0]));
        }

        [Fact]
        public void EFach_NextNumberSkipsExistingFolders()
        {
            Directory.CreateDirectory(Path.Combine(_dat, "e-fach", "1"));
            var model = Editor(119, out var definition);
            AddRow(model, "", "Fach");
            model.SaveMaskCommand.Execute(null);
            // Key 0 is taken by the Zentral row that Setup wrote into efach.msk, and 1 by the
            // folder created above, so the asserted next key is 2.
            Assert.Equal("2", definition.Rows.Last()[0]);
        }

        [Fact]
        public void Rows_AtOrPastMaxRowsAreNotEditable()
        {
            var model = Editor(12, out _);                    // MaxRows=3
            Assert.True(model.IsRowEditable(1));
            Assert.False(model.IsRowEditable(2));
        }

        [Fact]
        public void ReadOnlyList_SavesOnlyAChangedDefault()
        {
            var model = Editor(13, out _, d => d.AllowEdit = false);
            Assert.False(model.SaveMaskCommand.CanExecute(null));
            // Moving the default away from its starting index is the only change here, and that
            // alone enables saving.
            model.DefaultValueIndex = model.LastDefaultValueIndex + 1;
            Assert.True(model.SaveMaskCommand.CanExecute(null));
        }
    }
}
