/*
 * Creates a dialog owned by a native window handle. Before the XAML loads, it binds the dialog to
 * a new PostfachViewModel that holds the given address with UsePostfach switched on, then centers
 * the dialog over its owner.
 */
using System;
using System.Windows.Interop;
using Selvolio.Office.Controls.Classes;
using Selvolio.Office.Controls.ViewModels;
using galvolin.stm;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für PostfachDialog.xaml
    /// </summary>
    public partial class PostfachDialog
    {
        public IntPtr OwnerHwnd;

        public PostfachDialog(IntPtr window, Adresse adresse)
        {
            WindowInteropHelper helper = new WindowInteropHelper(this);
            helper.Owner = window;
            OwnerHwnd = window;

            //Postfach muss umgesetzt werden, damit der Haken im Kontrollkästchen ebenfalls umgesetzt wird.

            PostfachViewModel postfachViewModel = new PostfachViewModel();
            postfachViewModel.Adresse = adresse;
            postfachViewModel.UsePostfach = true;
            // The DataContext is assigned before InitializeComponent, so the first bindings
            // already see the address and the ticked flag.
            DataContext = postfachViewModel;

            InitializeComponent();
            WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;
        }
    }
}
