/*
 * Shows a status text in a window owned by a native handle. The text goes into a view model that
 * becomes the data context before the XAML loads, so its bindings see it at once.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using Selvolio.Shared.View.Controls;
using Selvolio.Office.Controls.ViewModels;

namespace Selvolio.Office.Controls
{
    public partial class DummyWindow : RaWindow
    {
        public IntPtr OwnerHwnd;

        public DummyWindow(IntPtr window, string statusText)
        {
            WindowInteropHelper wih = new WindowInteropHelper(this);
            // The owner handle lets CenterOwner below place the window relative to the calling
            // native window.
            wih.Owner = window;

            this.OwnerHwnd = window;

            DummyWindowViewModel dummyWindowViewModel = new DummyWindowViewModel();
            dummyWindowViewModel.Statustext = statusText;
            this.DataContext = dummyWindowViewModel;

            InitializeComponent();
            
            this.WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }
    }
}
