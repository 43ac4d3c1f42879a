/*
 * Opens the Outlook settings window centred over a native owner handle, with a new settings view
 * model bound as its data context.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für OutlookSettingsDialog.xaml
    /// </summary>
    public partial class OutlookSettingsDialog
    {
        public OutlookSettingsDialog(IntPtr window)
        {
            WindowInteropHelper wih = new WindowInteropHelper(this);
            // The interop owner keeps the dialog above the host window.
            wih.Owner = window;
            OwnerHwnd = window;

            var vm = new OutlookSettingsViewModel();
            DataContext = vm;

            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }

        public IntPtr OwnerHwnd;
    }
}
