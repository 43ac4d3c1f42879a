/*
 * Builds a window owned by a native window handle and seeds its view model with the passed
 * Aktennummer before the XAML loads. It then centres the window over that owner.
 */
using System;
using System.Windows;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Shared.View.Controls;
using System.Windows.Interop;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaction logic for AktennummerDialog.xaml
    /// </summary>
    public partial class AktennummerDialog : RaWindow
    {
        public IntPtr OwnerHwnd;

        public AktennummerDialog(IntPtr window, string aktennummer)
        {
            // Setting Owner through WindowInteropHelper ties this WPF window to a Win32 handle,
            // which is what lets CenterOwner below centre it on that window.
            WindowInteropHelper owner = new WindowInteropHelper(this)
            {
                Owner = window
            };
            OwnerHwnd = window;
            AktennummerViewModel viewModel = new AktennummerViewModel()
            {
                Aktennummer = aktennummer
            };
            DataContext = viewModel;
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }
    }
}
