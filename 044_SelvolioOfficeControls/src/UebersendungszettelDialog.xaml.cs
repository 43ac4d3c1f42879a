/*
 * Dialog for a transmittal slip, bound to an UebersendungszettelViewModel. The view model is
 * filled with the last file number, the remove-number flag and the letterhead list. The letterhead
 * argument is turned into an index, and the greeting argument is kept until its combo box loads,
 * which then selects the matching greeting.
 */
using System;
using System.Windows;
using System.Linq;
using System.Windows.Interop;
using Selvolio.Office.Controls.Classes;
using Selvolio.Office.Controls.ViewModels;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für UebersendungszettelDialog.xaml
    /// </summary>
    public partial class UebersendungszettelDialog
    {
        public IntPtr OwnerHwnd;

        /// <summary>
        /// Held until cmbGrussformel raises Loaded, when its entries can be searched.
        /// </summary>
        private string grussformelText = string.Empty;

        public UebersendungszettelDialog(IntPtr window, bool ddEntfernen, string briefkopf, string grussformel)
        {
            WindowInteropHelper helper = new WindowInteropHelper(this);
            helper.Owner = window;
            OwnerHwnd = window;

            UebersendungszettelViewModel viewModel = new UebersendungszettelViewModel();
            DataContext = viewModel;

            viewModel.AkteAdresseName = ControlHelper.GetLetzteAktennummer();
            grussformelText = grussformel;
            viewModel.RemoveDDNumber = ddEntfernen;

            InitializeComponent();
            WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;

            viewModel.BkList = ControlHelper.GetBkList();
            if (viewModel.BkList != null && viewModel.BkList.Count() > 0)
            {
                // Briefkopf stores the key's position as text. With keys "A","B" and briefkopf "B"
                // it becomes "1"; an unknown key yields "-1".
                viewModel.Briefkopf = viewModel.BkList.Keys.ToList().IndexOf(briefkopf).ToString();
            }
        }

        private void cmbGrussformel_Loaded(object sender, RoutedEventArgs e)
        {
            if (!string.IsNullOrEmpty(grussformelText))
            {
                // Takes the first row whose fourth column ends with the greeting text; with no
                // match, SelectedItem becomes null.
                cmbGrussformel.SelectedItem = cmbGrussformel.DisplayEntries.DefaultView.Cast<System.Data.DataRowView>().FirstOrDefault(a => a.Row.ItemArray[3].ToString().EndsWith(grussformelText));
            }
        }
    }
}
