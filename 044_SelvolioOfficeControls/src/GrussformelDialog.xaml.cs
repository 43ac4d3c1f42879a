/*
 * Shows a dialog over a native owner window for choosing a closing formula, with a given value
 * preselected. The constructor only stores that value and sets the view model as DataContext. The
 * matching entry is selected later, once the combo box raises Loaded.
 */
using System.Linq;
using System.Windows;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für GrussformelDialog.xaml
    /// </summary>
    public partial class GrussformelDialog
    {
        public System.IntPtr OwnerHwnd;
        private string grussformelText = string.Empty;

        public GrussformelDialog(System.IntPtr window, string selectedValue)
        {
            var wih = new WindowInteropHelper(this);
            wih.Owner = window;

            OwnerHwnd = window;

            GrussformelViewModel viewModel = new GrussformelViewModel();
            DataContext = viewModel;
            // Kept in a field until the combo box has loaded, because selecting needs its entries.
            grussformelText = selectedValue;
            
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }

        private void cmbGrussformel_Loaded(object sender, RoutedEventArgs e)
        {
            // With null or empty text the selection stays as it is. Otherwise the first row whose
            // fourth column ends with the text is chosen, and null is set if none does. For
            // example, "Grüßen" matches a row holding "Mit freundlichen Grüßen".
            if (!string.IsNullOrEmpty(grussformelText))
            {
                // den eingestellten Wert im ComboBox selektieren
                cmbGrussformel.SelectedItem = cmbGrussformel.DisplayEntries.DefaultView.Cast<System.Data.DataRowView>().FirstOrDefault(a => a.Row.ItemArray[3].ToString().EndsWith(grussformelText));
            }
        }
    }
}
