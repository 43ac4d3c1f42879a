/*
 * Hosts a name selection window over a native owner handle, handing the given address list to a
 * view model that serves as the data context for the XAML bindings.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Interop;
using Selvolio.Office.Controls.ViewModels;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für NameSelectionDialog.xaml
    /// </summary>
    public partial class NameSelectionDialog
    {
        public NameSelectionDialog(IntPtr window, List<galvolin.stm.clsAdrInfo> addressInfoList)
        {
            WindowInteropHelper wih = new WindowInteropHelper(this);
            wih.Owner = window;
            OwnerHwnd = window;

            vm = new NameSelectionViewModel { AddressInfoList = addressInfoList };
            DataContext = vm;

            InitializeComponent();
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
        }

        /// <summary>
        /// Holds a typed reference to the same view model that is assigned as DataContext.
        /// </summary>
        NameSelectionViewModel vm;
        public IntPtr OwnerHwnd;
    }
}
