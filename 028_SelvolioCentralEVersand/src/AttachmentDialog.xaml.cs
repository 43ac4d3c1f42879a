/*
 * Collects the attachments for a dispatch in a WPF dialog whose grid is bound to the view model's
 * Anlagenliste. Files picked from the e-file browser or the file system are each copied into a new
 * GUID-named folder under the temp path and added as Anlage entries. The type of each new entry
 * comes from the suggestion combo. While chkNumeration is checked, adding, deleting, editing,
 * moving and clicking into empty grid space all call SortAttachmentList. That method puts
 * Schriftsatz entries before Anlage entries and writes a zero-padded running number plus Bemerkung
 * into Dateiname. Unchecking the box or confirming with it unchecked clears every Dateiname.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using Infragistics.Windows.DataPresenter;
using Infragistics.Windows.Editors;
using Infragistics.Windows.Selection;
using SELVOLIO.Central.UI.EAFileBrowser;
using galvolin.common.ramain;
using Selvolio.Central.Ui.Dialogs;
using Selvolio.Shared.View.Controls;
using Microsoft.Win32;

namespace Selvolio.Central.EVersand
{
    /// <summary>
    /// Interaction logic for AttachmentDialog.xaml
    /// </summary>
    public partial class AttachmentDialog 
    {
        private List<string> DocTypeList = new List<string>() { "Schriftsatz", "Anlage" };
        /// <summary>
        /// View model used as DataContext; SortAttachmentList swaps its Anlagenliste for a new
        /// collection, so code must read the list through vm each time rather than keep a reference
        /// to an old one.
        /// </summary>
        public AttachmentDialogViewModel vm;

        public AttachmentDialog(List<Anlage> dateiliste, bool useSortFunction,bool anlagenstempel)
        {
            this.InitializeComponent();
            this.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            vm = new AttachmentDialogViewModel(dateiliste);
            vm.UseSortFunction = useSortFunction;
            vm.Anlagenstempel = anlagenstempel;
            DataContext = vm;
            if (useSortFunction)
            {
                // Shows the third field of the first field layout; chkNumeration_Click shows and
                // collapses the same field.
                this.XamDataGridFiles.FieldLayouts[0].FieldItems[2].Visibility= Visibility.Visible;
            }
            this.cmbVorschlagsliste.ItemsSource = Enum.GetValues(typeof(Anlage.AnlagenTyp)).Cast<Anlage.AnlagenTyp>().ToList();
            // Index 1 is the second AnlagenTyp value in declaration order; new attachments take
            // their type from this selection.
            this.cmbVorschlagsliste.SelectedIndex = 1;
            if (vm.Anlagenliste.Count > 0)
            {
                // Opacity 0 hides the grid background once entries exist; only
                // btnDeleteAttachment_Click sets it back to 1, when the list becomes empty.
                this.XamDataGridFiles.Background.Opacity = 0;
                
            }
        
        }

        private void mnuEAkte_Click(object sender, RoutedEventArgs e)
        {
            using (var dlg = new BrowseEAkteFileDialog(RARuntime.Instance.RATempPath))
            {
                dlg.AllowMultiselect = true;
                dlg.SelectOriginalExtensionAsDefault = false;
                dlg.ShowColumn_SelectedExtension = true;
                dlg.AllowPreview = true;
                dlg.AllowPreview_PDF = true;
                // The dialog result is not checked; the loop below simply runs over whatever
                // SelectedDMSDocumentInfos holds afterwards.
                dlg.ShowDialog();
                int attachmentCount=vm.Anlagenliste.Count();
                foreach (var item in dlg.SelectedDMSDocumentInfos)
                {
                    // The count starts from the existing list size, so the cap covers old and new
                    // entries together, and it applies only when RADatDollar(283) contains
                    // "#44333". With 48 present and 5 chosen, two are added, then one message is
                    // shown and the loop stops.
                    if (attachmentCount >= 50 &&  RARuntime.Instance.RADatDollar(283).Contains("#44333"))
                    {
                        MessageDialog.Show("Die maximal zulässige Anzahl von 50 Anlagen wurde erreicht." + Environment.NewLine + Environment.NewLine + "Ein Versand von mehr als 50 Anlagen ist durch die Verteilung auf mehrere Sendungen möglich.", "Hinweis");
                        break;
                    }
                    Anlage meineAnlage = new Anlage();
                    // A fresh folder per file keeps the original file name while two sources with
                    // the same name cannot overwrite each other.
                    string tempFile = Path.GetTempPath() + "\\" + Guid.NewGuid().ToString("N").ToUpper();
                    Directory.CreateDirectory(tempFile);
                    File.Copy(item.TempFile, Path.Combine(tempFile, Path.GetFileName(item.TempFile)));
                    meineAnlage.Dateipfad = Path.Combine(tempFile, Path.GetFileName(item.TempFile));
                    // Bemerkung is what SortAttachmentList and Editor_EditModeEnded turn into
                    // Dateiname.
                    meineAnlage.Bemerkung = item.Comment;
                    meineAnlage.Typ = (Anlage.AnlagenTyp)this.cmbVorschlagsliste.SelectedItem;
                    attachmentCount++;
                    vm.Anlagenliste.Add(meineAnlage);
                    this.XamDataGridFiles.Background.Opacity = 0;

                }
            }
            // Renumbering runs once after all additions rather than per file.
            if (this.chkNumeration.IsChecked.Value)
            {
                SortAttachmentList();
            }
        }

        private void mnuFileSystem_Click(object sender, RoutedEventArgs e)
        {
            OpenFileDialog openFileDialog = new OpenFileDialog() { DefaultExt = "*.*", Multiselect = true };

            // Display OpenFileDialog by calling ShowDialog method 
            Nullable<bool> result = openFileDialog.ShowDialog();

            // ShowDialog returns a nullable bool, so only an explicit confirm adds files; cancel
            // or close leaves the list unchanged.
            if (result == true)
            {
                int attachmentCount = vm.Anlagenliste.Count();
                foreach (var item in openFileDialog.FileNames)
                {
                    // Same cap and counting as in mnuEAkte_Click.
                    if (attachmentCount >= 50 && RARuntime.Instance.RADatDollar(283).Contains("#44333"))
                    {
                        MessageDialog.Show("Die maximal zulässige Anzahl von 50 Anlagen wurde erreicht." + Environment.NewLine + Environment.NewLine + "Ein Versand von mehr als 50 Anlagen ist durch die Verteilung auf mehrere Sendungen möglich.", "Hinweis");
                        break;
                    }
                    var filename = item;
                    Anlage meineAnlage = new Anlage();
                    string tempFile = Path.GetTempPath() + "\\" + Guid.NewGuid().ToString("N").ToUpper();
                    Directory.CreateDirectory(tempFile);
                    File.Copy(filename, Path.Combine(tempFile, Path.GetFileName(filename)));
                    meineAnlage.Dateipfad = Path.Combine(tempFile, Path.GetFileName(filename));
                    // Here Bemerkung is the file name without extension, since no comment comes
                    // with a file-system pick.
                    meineAnlage.Bemerkung = Path.GetFileNameWithoutExtension(filename);
                    meineAnlage.Typ = (Anlage.AnlagenTyp)this.cmbVorschlagsliste.SelectedItem;
                    attachmentCount++;
                    vm.Anlagenliste.Add(meineAnlage);

                    }
                this.XamDataGridFiles.Background.Opacity = 0;


                if(chkNumeration.IsChecked.Value)
                {
                    SortAttachmentList();
                }
            }
        }

        private void exportWindowFooter_ButtonCancelClick(object sender, EventArgs e)
        {
            Close(); 
        }

        private void exportWindowFooter_ButtonOkClick(object sender, EventArgs e)
        {
            // Without numbering, any Dateiname left from an earlier numbered state is emptied
            // before the dialog reports success.
            if(!this.chkNumeration.IsChecked.Value)
            {
                ClearFileNames();

            }
            DialogResult = true;
            Close();
        }




        private void btnAddAttachment_Click(object sender, RoutedEventArgs e)
        {
            // StaysOpen keeps the menu open after the click that opened it.
            btnAddAttachment.ContextMenu.StaysOpen = true;
            btnAddAttachment.ContextMenu.IsOpen = true;
        }

        private void btnDeleteAttachment_Click(object sender, RoutedEventArgs e)
        {
            // The confirmation prompt is suppressed in XamDataGridFiles_RecordsDeleting, so
            // selected rows go without asking.
            XamDataGridFiles.ExecuteCommand(DataPresenterCommands.DeleteSelectedDataRecords);
            if (vm.Anlagenliste.Count == 0)
            {
                this.XamDataGridFiles.Background.Opacity = 1;
            }
            if (this.chkNumeration.IsChecked.Value)
            {
                SortAttachmentList();
            }
        }

        private void XamDataGridFiles_RecordsDeleting(object sender, Infragistics.Windows.DataPresenter.Events.RecordsDeletingEventArgs e)
        {
            e.DisplayPromptMessage = false;
        }

        private void CellValuePresenter_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            (sender as CellValuePresenter).Editor.EditModeEnded += new EventHandler<Infragistics.Windows.Editors.Events.EditModeEndedEventArgs>(Editor_EditModeEnded);
            (sender as CellValuePresenter).Editor.StartEditMode();
        }
        
        private void Editor_EditModeEnded(object sender, Infragistics.Windows.Editors.Events.EditModeEndedEventArgs e)
        {

            // Works on the grid's active data item, not on the sender, so it assumes the edited
            // cell belongs to the active record.
            Anlage meineAnlage = (Anlage)this.XamDataGridFiles.ActiveDataItem;
            // Dateiname first becomes the plain Bemerkung; with numbering on, SortAttachmentList
            // then adds the number prefix.
            meineAnlage.Dateiname = meineAnlage.Bemerkung;
            e.Handled = true;
            if (this.chkNumeration.IsChecked.Value)
            {
                SortAttachmentList();
            }
        }

    /// <summary>
    /// Rebuilds the list as all Schriftsatz entries in their current order, then all Anlage
    /// entries, and numbers them continuously from 1, or from 0 when chkStartWithZero is checked.
    /// For example, A (Anlage), S (Schriftsatz), B (Anlage) starting at 1 becomes 01_S, 02_A, 03_B
    /// in the order S, A, B.
    /// </summary>
    private void SortAttachmentList()
    {
        string anzahlMitNummerierung = "00";
        int i = 1;
        ObservableCollection<Anlage> sortedAttachmentList = new ObservableCollection<Anlage>();
        if (chkStartWithZero.IsChecked.Value)
        {
            i = 0;
        }
        // Two digits are used below 100 entries and three from 100 on, judged by list size, not by
        // the highest number.
        if(this.vm.Anlagenliste.Count>=100)
        {
            anzahlMitNummerierung = "000"; 
        }

        foreach (Anlage meineAnlage in this.vm.Anlagenliste.Where(
                  anlage => anlage.Typ == Anlage.AnlagenTyp.Schriftsatz))
        {
            meineAnlage.Dateiname = i.ToString(anzahlMitNummerierung) + "_" + meineAnlage.Bemerkung;
            sortedAttachmentList.Add(meineAnlage);
            i += 1;
        }
        foreach (Anlage meineAnlage in this.vm.Anlagenliste.Where(
                  anlage => anlage.Typ ==Anlage.AnlagenTyp.Anlage))
        {
            meineAnlage.Dateiname = i.ToString(anzahlMitNummerierung) + "_" + meineAnlage.Bemerkung;
            sortedAttachmentList.Add(meineAnlage);
            i += 1;
        }

        // Resetting DataContext makes all bindings re-read vm, so the grid picks up the new
        // collection object.
        DataContext = null;

        this.vm.Anlagenliste = sortedAttachmentList;
        DataContext = vm;

    }
    private void ClearFileNames()
    {
        foreach (Anlage meineAnlage in this.vm.Anlagenliste)
        {
            meineAnlage.Dateiname = "";
        }
    }

        private void RaComboBoxEx_Loaded(object sender, RoutedEventArgs e)
        {
            (sender as RaComboBoxEx).ItemsSource = Enum.GetValues(typeof(Anlage.AnlagenTyp)).Cast<Anlage.AnlagenTyp>().ToList();
        }

        private void XamDataGridFiles_MouseDown(object sender, MouseButtonEventArgs e)
        {
            this.btnAddAttachment.ContextMenu.StaysOpen = true;

            this.btnAddAttachment.ContextMenu.IsOpen = true;

            // Marks the event handled after opening the add menu so the grid does not process this
            // mouse-down any further.
            e.Handled = true;
        }

        private void XamDataGridFiles_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // A release with no active cell, such as in empty grid space, renumbers; releases
            // inside a cell are left to the edit handlers.
            if(this.XamDataGridFiles.ActiveCell == null)
            {
                if (this.chkNumeration.IsChecked.Value)
                {
                    SortAttachmentList();
                }
            }
        }

        private void chkNumeration_Click(object sender, RoutedEventArgs e)
        {
            if (this.chkNumeration.IsChecked.Value)
            {
                this.XamDataGridFiles.FieldLayouts[0].FieldItems[2].Visibility = Visibility.Visible;
                SortAttachmentList();
            }
            else
            {
                this.XamDataGridFiles.FieldLayouts[0].FieldItems[2].Visibility = Visibility.Collapsed;
                ClearFileNames();
            }

        }

        /// <summary>
        /// Moves each selected record up one place. With numbering on, an Anlage directly below a
        /// Schriftsatz is not moved; a message is shown instead, because sorting would undo the
        /// move. Without numbering, such a move is allowed.
        /// </summary>
        private void btnMoveUp_Click(object sender, RoutedEventArgs e)
        {
            List<int> selectedIndex = new List<int>();
            
            foreach(var item in this.XamDataGridFiles.SelectedItems)
            {
                int i = ((DataRecord)item).Index;
         
                if(i<=0)
                {
                    // A record already at the top ends the loop, so selected records after it in
                    // SelectedItems are not moved.
                    break;
                }
                if(vm.Anlagenliste[i].Typ==Anlage.AnlagenTyp.Anlage && vm.Anlagenliste[i-1].Typ == Anlage.AnlagenTyp.Schriftsatz)
                {
                    if (this.chkNumeration.IsChecked.Value)
                    {
                        RARuntime.Instance.RAMsgBoxEx("Bei fortlaufender Nummerierung können nur Anlagen vom gleichen Typ (Schriftsatz/Anlage) untereinander verschoben werden.", "beA Anlagen", System.Windows.Forms.MessageBoxButtons.OK);
                        continue;
                    }
                }
                vm.Anlagenliste.Move(i, i - 1);
                selectedIndex.Add(i - 1);
            }
            // Selection is restored from the new indices only after renumbering; without
            // numbering, no reselect happens here.
            if(this.chkNumeration.IsChecked.Value)
            { SortAttachmentList();
                foreach (int index in selectedIndex)
                {
                    this.XamDataGridFiles.Records[index].IsSelected = true;

                }
            }
       }

        private void btnMoveDown_Click(object sender, RoutedEventArgs e)
        {
            List<int> selectedIndex = new List<int>();
            // Walks the selection in reverse so that, when SelectedItems is in row order, lower
            // rows move first and do not block higher ones. Indices 2 and 3 with five entries move
            // 3 to 4, then 2 to 3.
            foreach (var item in this.XamDataGridFiles.SelectedItems.Cast<ISelectableItem>().Reverse())
            {
                int i = ((DataRecord)item).Index;
                // A record in the last place ends the loop, like the top check when moving up.
                if (i >= vm.Anlagenliste.Count - 1)
                {
                    break;
                }
                // The mirror rule of moving up: with numbering on, a Schriftsatz cannot move below
                // an Anlage.
                if (vm.Anlagenliste[i].Typ == Anlage.AnlagenTyp.Schriftsatz && vm.Anlagenliste[i + 1].Typ == Anlage.AnlagenTyp.Anlage)
                {
                    if (this.chkNumeration.IsChecked.Value)
                    {
                        RARuntime.Instance.RAMsgBoxEx("Bei fortlaufender Nummerierung können nur Anlagen vom gleichen Typ (Schriftsatz/Anlage) untereinander verschoben werden.", "beA Anlagen", System.Windows.Forms.MessageBoxButtons.OK);
                        continue;
                    }
                }
                vm.Anlagenliste.Move(i, i + 1);
                selectedIndex.Add(i + 1);

            }  
            if(this.chkNumeration.IsChecked.Value)
            { SortAttachmentList();
                foreach (int index in selectedIndex)
                {
                    this.XamDataGridFiles.Records[index].IsSelected = true;

                }
            }
        }

   
    }

}
