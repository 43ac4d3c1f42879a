/*
 * Builds a window under a native owner handle that shows a given file name through its view model,
 * centred on that owner.
 */
using System;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Shared.View.Controls;
using System.Windows;
using System.Windows.Interop;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaction logic for DruckdateiLadenDialog.xaml
    /// </summary>
    public partial class DruckdateiLadenDialog : RaWindow
    {
        public IntPtr OwnerHwnd;

        public DruckdateiLadenDialog(IntPtr window, string fileName)
        {
            WindowInteropHelper owner = new WindowInteropHelper(this)
            {
                Owner = window
            };
            OwnerHwnd = window;

            DruckdateiLadenViewModel viewModel = new DruckdateiLadenViewModel();
            // DataContext and Dateiname are set before InitializeComponent, so the file name is
            // already in place when the XAML loads.
            DataContext = viewModel;
            viewModel.Dateiname = fileName;
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }
    }
}
