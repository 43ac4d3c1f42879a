/*
 * Hosts the RaAttachments control in a dialog for choosing and ordering attachment documents. The
 * print constructor fills an EVersandViewModel from the given list and reveals the print options.
 * Callers may preset options through the properties, which write both a backing field and the
 * matching control. Confirming copies the control states back into the fields and sets
 * DialogResult to true, so callers read the properties after the dialog closes.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using Selvolio.Shared.View.Controls;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Input;
using galvolin.tvp;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaction logic for AttachmentDialog.xaml
    /// </summary>
    public partial class AttachmentDialog : RaWindow
    {
        /// <summary>
        /// Parameterless variant: it sets no owner and no view model here, and it does not reveal
        /// the print options.
        /// </summary>
        public AttachmentDialog()
        {
            InitializeComponent();
            RaAttachments.IsCalledByPrintDialog = false;
        }

        public AttachmentDialog(IntPtr window, List<EGVPDocumentsItem> anlageliste)
        {
            // The wait cursor covers the XAML load and the list setup, and it is reset to the
            // arrow at the end.
            this.Cursor = Cursors.Wait;

            InitializeComponent();
            RaAttachments.panelPrintOptions.Visibility = Visibility.Visible;
            // Shows the sixth field of the grid's first layout, which requires that layout to
            // define at least six fields.
            RaAttachments.XamDataGridFiles.FieldLayouts[0].Fields[5].Visibility = Visibility.Visible;
            RaAttachments.IsCalledByPrintDialog = true;
            RaAttachments.OptionsRow.Height = new GridLength(110);

            WindowInteropHelper owner = new WindowInteropHelper(this)
            {
                Owner = window
            };

            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            EVersandViewModel viewModel = new EVersandViewModel()
            {
                Anlageliste = new ObservableCollection<EGVPDocumentsItem>(anlageliste)
            };

            // Numbering is switched on only when the first item has a file name. An empty list
            // leaves it off.
            if (viewModel.Anlageliste.Count > 0 && !string.IsNullOrEmpty(viewModel.Anlageliste[0].Dateiname))
            {
                viewModel.UseSortFunction = true;
            }

            RaAttachments.DataContext = viewModel;
            RaAttachments.cmbVorschlagsliste.ItemsSource = viewModel.DruckTypeList;

            this.Cursor = Cursors.Arrow;
        }

        private bool anlagestempel = false;
        private bool zip = false;
        private bool pdfZusammengefasst = false;
        private bool printWithOriginalSettings = false;
        private ObservableCollection<EGVPDocumentsItem> anlageliste = null;

        /// <summary>
        /// Each option setter updates the field and the control, so a preset value is already shown
        /// when the dialog opens.
        /// </summary>
        public bool Anlagestempel
        {
            get { return anlagestempel; }
            set
            {
                anlagestempel = value;
                RaAttachments.chkAnlagestempel.IsChecked = value;
            }
        }
        
        public bool Zip
        {
            get { return zip; }
            set
            {
                zip = value;
                RaAttachments.chkZIP.IsChecked = value;
            }
        }
        
        public bool PdfZusammengefasst
        {
            get { return pdfZusammengefasst; }
            set
            {
                pdfZusammengefasst = value;
                RaAttachments.rbPDFzusammengefasst.IsChecked = value;
                RaAttachments.rbPDFeinzeln.IsChecked = !value;
            }
        }

        public bool PrintWithOriginalSettings
        {
            get { return printWithOriginalSettings; }
            set
            {
                printWithOriginalSettings = value;
                RaAttachments.rbPrintWithOriginalSettings.IsChecked = value;
                RaAttachments.rbPrintWithAbschriftSettings.IsChecked = !value;
            }
        }
        
        /// <summary>
        /// The getter reads the list back from the control's EVersandViewModel, so it reflects
        /// edits made in the dialog. The setter only stores a private field.
        /// </summary>
        public ObservableCollection<EGVPDocumentsItem> Anlageliste
        {
            get { return ((EVersandViewModel)RaAttachments.DataContext).Anlageliste; }
            set { anlageliste =  value; }
        }

        public bool UseSortFunction { get; set; }

        public bool StartSortWithZero { get; set; }

        /// <summary>
        /// IsChecked.Value expects each box to hold true or false, not null. The two numbering
        /// choices go to the auto-properties rather than to fields.
        /// </summary>
        private void RaWindowFooter_ButtonOkClick(object sender, EventArgs e)
        {
            anlagestempel = RaAttachments.chkAnlagestempel.IsChecked.Value;
            zip = RaAttachments.chkZIP.IsChecked.Value;
            pdfZusammengefasst = RaAttachments.rbPDFzusammengefasst.IsChecked.Value;
            printWithOriginalSettings = RaAttachments.rbPrintWithOriginalSettings.IsChecked.Value;
            UseSortFunction = RaAttachments.chkNumeration.IsChecked.Value;
            StartSortWithZero = RaAttachments.chkStartWithZero.IsChecked.Value;

            this.DialogResult = true;
            this.Close();
        }

        /// <summary>
        /// Cancel leaves the fields as they were preset, so the properties keep their earlier
        /// values.
        /// </summary>
        private void RaWindowFooter_ButtonCancelClick(object sender, EventArgs e)
        {
            this.DialogResult = false;
            this.Close();
        }
    }
}
