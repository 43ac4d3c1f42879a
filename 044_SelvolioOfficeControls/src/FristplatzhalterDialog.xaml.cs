/*
 * Shows a dialog over a native owner window with a deadline number and its text formatting. The
 * constructor decodes the bit flags in fristoptionen into the view model's bold, italic,
 * underlined and centered switches. It sets the view model as DataContext before
 * InitializeComponent, so bindings find it when the XAML loads. A text-input filter keeps the box
 * to digits.
 */
using System;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;
using I_FORMAT = galvolin.tvp.ui.frmFristPH.I_FORMAT;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für FristplatzhalterDialog.xaml
    /// </summary>
    public partial class FristplatzhalterDialog
    {
        public IntPtr OwnerHwnd;

        public FristplatzhalterDialog(IntPtr window, int frist, int fristoptionen)
        {
            // Owning the WPF window by the native handle ties it to the host window, and the
            // CenterOwner placement below depends on that owner.
            var wih = new WindowInteropHelper(this);
            wih.Owner = window;

            OwnerHwnd = window;

            FristplatzhalterViewModel viewModel = new FristplatzhalterViewModel();
            // Each flag is tested on its own, so a value with ISBOLD and ISCENTERED set turns on
            // those two switches and leaves the rest off.
            I_FORMAT fristoptionenValue = (I_FORMAT)fristoptionen;
            viewModel.IsBold = fristoptionenValue.HasFlag(I_FORMAT.ISBOLD);
            viewModel.IsItalic = fristoptionenValue.HasFlag(I_FORMAT.ISITALIC);
            viewModel.IsUnderlined = fristoptionenValue.HasFlag(I_FORMAT.ISUNDERLINED);
            viewModel.IsCentered = fristoptionenValue.HasFlag(I_FORMAT.ISCENTERED);
            viewModel.Frist = frist;
            DataContext = viewModel;
            
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }

        private void RaTextBox_PreviewTextInput(object sender, System.Windows.Input.TextCompositionEventArgs e)
        {
            // Typed text with any non-digit is marked handled and dropped: "12" gets through, "1a"
            // does not.
            Regex regex = new Regex("[^0-9]+");
            e.Handled = regex.IsMatch(e.Text);
        }
    }
}
