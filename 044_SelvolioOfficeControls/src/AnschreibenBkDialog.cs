/*
 * Builds a window owned by a native handle and seeds its view model with the title and the last
 * used Aktennummer. It then adapts the layout to the request's DialogName. The Anschreiben and fax
 * variants hide the Briefkopf panel. Berater and every other name load a Briefkopf list and
 * preselect the request's Briefkopf by its position in that list. Controls are changed only after
 * InitializeComponent, because the named elements exist only once the XAML is loaded.
 */
using System;
using System.Linq;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Office.Word.Common;
using Selvolio.Shared.View.Controls;
using System.Windows;
using System.Windows.Interop;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaction logic for AnschreibenBkDialog.xaml
    /// </summary>
    public partial class AnschreibenBkDialog : RaWindow
    {
        public IntPtr OwnerHwnd;

        public AnschreibenBkDialog(IntPtr window, Request request, string dialogTitle)
        {
            WindowInteropHelper owner = new WindowInteropHelper(this)
            {
                Owner = window
            };
            OwnerHwnd = window;

            AnschreibenBkViewModel viewModel = new AnschreibenBkViewModel();
            DataContext = viewModel;
            viewModel.DialogTitle = dialogTitle;
            viewModel.HelpFilePath = dialogTitle;
            viewModel.AkteAdresseName = ControlHelper.GetLetzteAktennummer();
            
            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            
            // For AnschreibenBk, a Textbaustein starting with "*A" changes only the hint text. The
            // panel is hidden in both branches.
            if (request.DialogName == DialogName.AnschreibenBk && request.Textbaustein.StartsWith("*A"))
            {
                StackPanelBK.Visibility = Visibility.Collapsed;
                labelEingabehinweis.Content = "Bitte geben Sie eine Aktennummer für den Briefkopf ein.";
            }
            else if (request.DialogName == DialogName.AnschreibenBk)
            {
                StackPanelBK.Visibility = Visibility.Collapsed;
                labelEingabehinweis.Content = "Bitte geben Sie eine Aktennummer ein.";
            }
            else if (request.DialogName == DialogName.FaxKopf || request.DialogName == DialogName.FaxInhalt)
            {
                StackPanelBK.Visibility = Visibility.Collapsed;
            }
            else if (request.DialogName == DialogName.Berater)
            {
                // For Berater, the request's Briefkopf is looked up among the list's values, not
                // its keys. The selection is stored as the index text, so a missing entry gives
                // "-1". With a null or empty list, Briefkopf is not set.
                viewModel.BkList = ControlHelper.GetBkHtmlList();

                if (viewModel.BkList != null && viewModel.BkList.Count() > 0)
                {
                    // Den Index des Briefkopfes aus dem Request ermitteln.
                    viewModel.Briefkopf = viewModel.BkList.Values.ToList().IndexOf(request.Briefkopf).ToString();
                }
            }
            else
            {
                // Any other DialogName matches the request's Briefkopf against the keys of the
                // list from GetBkList, again storing the position as text.
                viewModel.BkList = ControlHelper.GetBkList();

                if (viewModel.BkList != null && viewModel.BkList.Count() > 0)
                {
                    // Den Index des Briefkopfes aus dem Request ermitteln.
                    viewModel.Briefkopf = viewModel.BkList.Keys.ToList().IndexOf(request.Briefkopf).ToString();
                }
            }
        }
    }
}
