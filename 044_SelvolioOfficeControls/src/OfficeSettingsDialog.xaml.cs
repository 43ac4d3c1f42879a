/*
 * Opens the Office settings window centred over a native owner handle, with a freshly created
 * settings view model as its data context.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für OfficeSettingsDialog.xaml
    /// </summary>
    public partial class OfficeSettingsDialog
    {
        public OfficeSettingsDialog(IntPtr window)
        {
            WindowInteropHelper wih = new WindowInteropHelper(this);
            wih.Owner = window;
            OwnerHwnd = window;

            var vm = new OfficeSettingsViewModel();

            // Assigned before InitializeComponent so bindings resolve as the XAML loads.
            DataContext = vm;

            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }

        public IntPtr OwnerHwnd;
    }
}
