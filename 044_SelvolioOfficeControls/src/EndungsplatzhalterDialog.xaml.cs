/*
 * Creates a dialog owned by a native window handle and passes that same handle to its view model.
 * The view model is bound as the data context before the XAML loads, and the window opens centered
 * on the owner.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Office.Controls
{
    public partial class EndungsplatzhalterDialog : RaWindow
    {
        public IntPtr OwnerHwnd;

        public EndungsplatzhalterDialog(IntPtr window)
        {
            WindowInteropHelper wih = new WindowInteropHelper(this);
            wih.Owner = window;

            this.OwnerHwnd = window;

            // The view model gets the same owner handle that was stored in the field above.
            EndungsplatzhalterViewModel endungsplatzhalterViewModel = new EndungsplatzhalterViewModel(this.OwnerHwnd);

            this.DataContext = endungsplatzhalterViewModel;

            InitializeComponent();

            this.WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }
    }
}
