using Selvolio.Kostenrisiko.Data;
using Selvolio.Kostenrisiko.VM.ViewModel;
using Selvolio.Kostenrisiko.Wpf.Helpers;
using Xunit;

namespace Tests.Cs
{
    /// <summary>WPF does not run under Mono: the main window's view model, made as MainWindow makes it.</summary>
    public class Part001Tests
    {
        [Fact]
        public void MainWindow_ViewModel_HasOneSheetPerTab_AndTheSelectedTabsQuotaTableFollowsItsInput()
        {
            var vm = new MainViewModel(new ErrorHandler(), new SendToEakte());
            Assert.Equal(new[] { Rechtsform.Zivilrecht, Rechtsform.Arbeitsrecht, Rechtsform.Familienrecht },
                new[] { vm.KostensatzVMs[0].Rechtsform, vm.KostensatzVMs[1].Rechtsform, vm.KostensatzVMs[2].Rechtsform });

            var changed = "";
            vm.PropertyChanged += (s, e) => changed = e.PropertyName;
            vm.SelectedKostensatzVM = vm.KostensatzVMs[1];
            Assert.Equal(nameof(MainViewModel.SelectedKostensatzVM), changed);

            var sheet = vm.SelectedKostensatzVM;
            sheet.BasisVM.Basis.MitErsterInstanz = true;
            sheet.BasisVM.Basis.Streitwert = 10000m;

            // The table the quota window binds to is the selected sheet's, and the other tabs keep their own data.
            var table = sheet.QuotentabelleVM.KostensatzDaten.Quotentabelle;
            Assert.Same(sheet.Kostensatz, sheet.QuotentabelleVM.KostensatzDaten);
            Assert.NotEmpty(table.Eintraege);
            Assert.Equal(10000m, table.Eintraege[table.Eintraege.Count - 1].ErsteInstanzKlaeger);
            Assert.Equal(0m, vm.KostensatzVMs[0].Kostensatz.Basis.Streitwert);
        }
    }
}
