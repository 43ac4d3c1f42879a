/*
 * Prepares an Outlook send window over a native owner handle, loading its view model with the
 * server, request and options before the XAML is initialized.
 */
using System.Windows;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Office.Outlook;
using Selvolio.Office.Outlook.Common;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für OutlookSendDialog.xaml
    /// </summary>
    public partial class OutlookSendDialog
    {
        public OutlookSendDialog(System.IntPtr ownerHwnd, OutlookServer outlookserver, Request request, int timerValue, bool vOfficeVisible)
        {
            WindowInteropHelper wih = new System.Windows.Interop.WindowInteropHelper(this);
            wih.Owner = ownerHwnd;
            OwnerHwnd = ownerHwnd;

            OutlookSendViewModel vm = new OutlookSendViewModel();
            vm.OutlookServer = outlookserver;
            vm.OutlookRequest = request;

            // Docking is fixed to the top with TestDock on, whatever the arguments.
            vm.Dock = OutlookSendViewModel.DockType.Top;
            vm.TestDock = true;
            // SaveFirst is true only when timerValue is 0; e.g. 30 gives false.
            vm.SaveFirst = timerValue == 0 ? true : false;
            vm.VOfficeVisible = vOfficeVisible;

            DataContext = vm;

            InitializeComponent();
        }

        public System.IntPtr OwnerHwnd;
    }
}
