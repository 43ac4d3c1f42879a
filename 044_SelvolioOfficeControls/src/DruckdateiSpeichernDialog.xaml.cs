/*
 * Builds a dialog owned by a native window handle. The constructor fills a view model with one
 * list entry selected at index 0, the DOCX format and both save flags turned on, and binds it as
 * the data context. It then loads the XAML and points the embedded save control at the runtime
 * pool path.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Interop;
using Selvolio.EAkte.Shared.Views.Controls;
using Selvolio.Office.Controls.ViewModels;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Office.Controls
{
    public partial class DruckdateiSpeichernDialog : RaWindow
    {
        public IntPtr OwnerHwnd;

        public DruckdateiSpeichernDialog(IntPtr window, string statusText)
        {
            WindowInteropHelper wih = new WindowInteropHelper(this);
            // Setting the native owner keeps this window tied to the caller's window, and
            // CenterOwner needs it to center on.
            wih.Owner = window;

            this.OwnerHwnd = window;

            DruckdateiSpeichernViewModel druckdateiSpeichernViewModel = new DruckdateiSpeichernViewModel();
            druckdateiSpeichernViewModel.DruckdateiList = new Dictionary<string, string> {
                {"DUMMY_DRUCKDATEINAME", "Wert1"}
            };
            // Index 0 selects the only entry added above.
            druckdateiSpeichernViewModel.SelectedDDIndex = 0;
            druckdateiSpeichernViewModel.SelectedFileFormat = FileFormat.DOCX;
            druckdateiSpeichernViewModel.SaveDD = true;
            druckdateiSpeichernViewModel.SaveToEAkte = true;
            // The data context is set before InitializeComponent so the XAML bindings resolve
            // against the view model as soon as it loads.
            this.DataContext = druckdateiSpeichernViewModel;

            InitializeComponent();
            
            this.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            // SaveDialog is a named XAML element that exists only after InitializeComponent, so
            // these settings must come after that call.
            this.SaveDialog.Pool = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath;
            this.SaveDialog.PostkorbVisibility = true;
        }
    }
}
