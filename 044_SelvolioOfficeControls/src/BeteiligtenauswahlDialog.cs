/*
 * Builds a participant selection window under a native owner handle. Before the XAML is built, it
 * passes the last used Aktennummer to GetAkte. Afterwards it preselects the request's Briefkopf
 * among the keys of the GetBkList result.
 */
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Office.Word.Common;
using Selvolio.Shared.View.Controls;
using System;
using System.Linq;
using System.Windows.Interop;
using System.Windows;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaction logic for BeteiligtenauswahlDialog.xaml
    /// </summary>
    public partial class BeteiligtenauswahlDialog : RaWindow
    {
        public IntPtr OwnerHwnd;

        public BeteiligtenauswahlDialog(IntPtr window, Request request)
        {
            WindowInteropHelper owner = new WindowInteropHelper(this)
            {
                Owner = window
            };
            OwnerHwnd = window;
            BeteiligtenauswahlViewModel viewModel = new BeteiligtenauswahlViewModel();
            DataContext = viewModel;
            viewModel.AkteAdresseName = ControlHelper.GetLetzteAktennummer();

            // GetAkte is skipped when no last Aktennummer is known, that is, when it is null or
            // empty.
            if(!string.IsNullOrEmpty(viewModel.AkteAdresseName))
            {
                viewModel.GetAkte(viewModel.AkteAdresseName);
            }

            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;

            viewModel.BkList = ControlHelper.GetBkList();

            // The selection is stored as the index text, so a Briefkopf missing from the keys
            // gives "-1". With a null or empty list, Briefkopf is not set.
            if (viewModel.BkList != null && viewModel.BkList.Count() > 0)
            {
                // Den Index des Briefkopfes aus dem Request ermitteln.
                viewModel.Briefkopf = viewModel.BkList.Keys.ToList().IndexOf(request.Briefkopf).ToString();
            }
        }
    }
}
