/*
 * Builds the dialog for a follow-up placeholder, owned by a native window handle. The view model
 * is preset with the rhythm "einmalig", the period "Tag", an initial preview string and the
 * document's clerk, all before binding.
 */
using System;

using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für WiedervorlagenplatzhalterDialog.xaml
    /// </summary>
    public partial class WiedervorlagenplatzhalterDialog
    {
        public IntPtr OwnerHwnd;

        public WiedervorlagenplatzhalterDialog(IntPtr window, string sachbearbeiter)
        {
            WindowInteropHelper helper = new WindowInteropHelper(this);
            helper.Owner = window;
            OwnerHwnd = window;
            WiedervorlagenplatzhalterViewModel viewModel = new WiedervorlagenplatzhalterViewModel();
            viewModel.SelectedRhythmus = "einmalig";
            viewModel.SelectedZeitraum = "Tag";
            viewModel.Preview = "<WVauto-e-1t-1>";
            viewModel.DocumentSachbearbeiter = sachbearbeiter;
            // Defaults are set before DataContext and InitializeComponent, so the controls show
            // them on first load.
            DataContext = viewModel;
            InitializeComponent();
            WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;
        }
    }
}
