/*
 * Shows a save window for Outlook items over a native owner handle, passing the Outlook server to
 * its view model. The view model's SaveMailItem event is re-raised with the dialog as sender, so
 * callers subscribe to the window rather than to the view model.
 */
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Office.Outlook;
using Selvolio.Office.Outlook.Common;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für OutlookSaveDialog.xaml
    /// </summary>
    public partial class OutlookSaveDialog
    {
        public OutlookSaveDialog(System.IntPtr ownerHwnd, OutlookServer outlookserver, Request request)
        {
            WindowInteropHelper wih = new System.Windows.Interop.WindowInteropHelper(this);
            wih.Owner = ownerHwnd;
            this.OwnerHwnd = ownerHwnd;

            var vm = new OutlookSaveViewModel();

            vm.OutlookServer = outlookserver;
            vm.SaveMailItem += Vm_SaveMailItem;
            DataContext = vm;

            InitializeComponent();
        }

        private void Vm_SaveMailItem(object sender, bool closeMail)
        {
            // With no subscriber the event is dropped; the closeMail flag is forwarded unchanged.
            SaveMailItem?.Invoke(this, closeMail);
        }

        public delegate void SaveMailItemEventHandler(object sender, bool closeMail);
        public event SaveMailItemEventHandler SaveMailItem;

        public System.IntPtr OwnerHwnd;
    }
}
