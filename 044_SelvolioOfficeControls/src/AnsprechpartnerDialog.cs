/*
 * Lists an address's contact persons in ListBoxAP under a native owner window. It preselects those
 * already chosen, matching by contact number once InitializeComponent has built the controls. The
 * check box handlers keep a select-all box in step with single choices.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Shared.View.Controls;
using System.Windows.Interop;
using galvolin.stm;
using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaction logic for AnsprechpartnerDialog.xaml
    /// </summary>
    public partial class AnsprechpartnerDialog : RaWindow
    {
        public IntPtr OwnerHwnd;

        public AnsprechpartnerDialog(IntPtr window, string Adresse, colAnsprechpartner listAnsprechpartner, List<clsAktenbeteiligterAnsprechpartner> listSelectedAnsprechpartner)
        {
            WindowInteropHelper owner = new WindowInteropHelper(this)
            {
                Owner = window
            };
            OwnerHwnd = window;
            AnsprechpartnerViewModel viewModel = new AnsprechpartnerViewModel()
            {
                ListAnsprechpartner = listAnsprechpartner,
                Adressat = Adresse
            };
            DataContext = viewModel;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;

            InitializeComponent();
            if (listSelectedAnsprechpartner.Any())
            {
                viewModel.SelectedItems = new List<object>();

                foreach (clsAnsprechpartner ansp in listAnsprechpartner)
                {
                    // An entry is selected if any preselected item has the same number. Each entry
                    // is added both to the list box selection and to the view model's
                    // SelectedItems, and duplicates in the preselection still add it only once.
                    if (listSelectedAnsprechpartner.Count(x => x.AnsprechpartnerNr == ansp.lAnsprechpartnerNr) > 0)
                    {
                        ListBoxAP.SelectedItems.Add(ansp);
                        viewModel.SelectedItems.Add(ansp);
                    }
                }
            }
        }

        /// <summary>
        /// Any click on a single item's check box clears the select-all box, even when that click
        /// checks the item.
        /// </summary>
        private void RaCheckBox_Click(object sender, RoutedEventArgs e)
        {
            CheckBoxAll.IsChecked = false;
        }

        private void CheckBoxAll_Click(object sender, RoutedEventArgs e)
        {
            // Assumes the sender is the select-all RaCheckBox. Its new state either selects or
            // clears every item in ListBoxAP.
            if ((sender as RaCheckBox).IsChecked.Value == true)
                ListBoxAP.SelectAll();
            else
                ListBoxAP.UnselectAll();
        }
    }
}
