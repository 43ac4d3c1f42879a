using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.IO;
using System.Xml;
using System.Configuration;
using Infragistics.Win;
using Infragistics.Win.UltraWinGrid;
using galvolin.bu.dms.Data;
using galvolin.ui;
using SELVOLIO.SA.Core;
using SELVOLIO.SA.Core.UI;

namespace SELVOLIO.Central.UI.EAFileBrowser
{
    public partial class BrowseEAkteFileDialog : Form
    {
        #region Konstanten
        /// <summary>
        /// Lower-case PDF extension, compared with ToLower'd extensions and the SelectedExtension
        /// values, and used as the key of the PDF icon seeded into _fileImages by
        /// InitializeVariables.
        /// </summary>
        public const string EXTENSION_PDF = ".pdf";
        #endregion // Konstanten

        #region Ereignisdeklarationen
        /// <summary>
        /// Raised after the grid has been bound to a reference's folder tree, with the reference
        /// number and the document count from GetTotalCountDocuments.
        /// </summary>
        public event EventHandler<LoadDocumentsEventArgs> RMEvent_DocumentsLoaded;
        /// <summary>
        /// Raised just before a reference's documents are queried; the count is sent as -1 because
        /// nothing has been counted yet.
        /// </summary>
        public event EventHandler<LoadDocumentsEventArgs> RMEvent_DocumentsLoading;
        /// <summary>
        /// Load, preview and copy failures are reported only through this event, so a host that
        /// does not subscribe gets no message for them.
        /// </summary>
        public event EventHandler<TextEventArgs> RMEvent_ErrorMessage;
        public event EventHandler<TextEventArgs> RMEvent_Log;
        /// <summary>
        /// Status text for the host; every long step ends by sending an empty string, which a host
        /// can use to clear its status display.
        /// </summary>
        public event EventHandler<TextEventArgs> RMEvent_Progress;
        #endregion // Ereignisdeklarationen

        #region Ereignisrelays
        /// <summary>
        /// Each relay wraps its arguments in a new event-args object and hands the event with this
        /// form as sender to DLLUtil.FireEvent.
        /// </summary>
        protected void FireDocumentsLoaded(string referenceNumber, int countDocuments)
        {
            DLLUtil.FireEvent(this.RMEvent_DocumentsLoaded, this, new LoadDocumentsEventArgs(referenceNumber, countDocuments));
        }
        protected void FireDocumentsLoading(string referenceNumber)
        {
            // The count is -1 here because loading has not started; FireDocumentsLoaded later
            // reports the real number.
            DLLUtil.FireEvent(this.RMEvent_DocumentsLoading, this, new LoadDocumentsEventArgs(referenceNumber, -1));
        }
        protected void FireErrorMessage(string text)
        {
            DLLUtil.FireEvent(this.RMEvent_ErrorMessage, this, new TextEventArgs(text));
        }
        protected void FireLog(string text)
        {
            DLLUtil.FireEvent(this.RMEvent_Log, this, new TextEventArgs(text));
        }
        protected void FireProgress(string text)
        {
            DLLUtil.FireEvent(this.RMEvent_Progress, this, new TextEventArgs(text));
        }
        #endregion // Ereignisrelays

        #region Felder
        private bool _changedByCode = false;
        /// <summary>
        /// Read in Load, both for the selection strategy and for SelectTypeRow, so it must be set
        /// before the dialog is shown.
        /// </summary>
        private bool _allowMultiselect = false;
        /// <summary>
        /// Controls the visibility of the preview toggle, the preview panel and whether PreviewFile
        /// does anything at all; it must be set before Load.
        /// </summary>
        private bool _allowPreview = false;
        /// <summary>
        /// Preset from the per-user ini file in InitializeVariables; a value assigned through the
        /// property after construction replaces it.
        /// </summary>
        private bool _hideTechnicalAttachments = false;
        /// <summary>
        /// Mirrors the preview toggle button; while true, row activation does not start the timer
        /// and PreviewFile returns at once.
        /// </summary>
        private bool _previewCollapsed = false;
        /// <summary>
        /// When false, InitializeRow preselects the first conversion entry of a row's format list
        /// instead of the original whenever such an entry exists.
        /// </summary>
        private bool _selectOriginalExtensionAsDefault = false;
        private bool _showColumn_SelectedExtension = false;
        private bool _showColumn_Rubric = false;
        private bool _showColumn_KeyWord = false;
        private bool _rmVersion2022_8 = false;
        /// <summary>
        /// Set for each chosen reference before its documents are converted; ConvertDMSDocument and
        /// InitializeRow OR it into every row, so a protected reference locks all of its documents.
        /// </summary>
        private bool _currentReferenceProtectedByRMConfidentiality = false;

        /// <summary>
        /// Wildcard patterns, one per line of EakteHideFilePatterns.txt, matched against original
        /// file names when technical attachments are hidden; an empty array when the file does not
        /// exist.
        /// </summary>
        private string[] _hiddenFilePatterns = null;
        /// <summary>
        /// Always ends with a backslash because both the constructor and the property setter pass
        /// it through Util.AddBS; file names are appended to it directly.
        /// </summary>
        private string _tempDirectory = "";
        private string _initialReferenceNumber = "";
        private int _currentRMUserNumber = 0;

        /// <summary>
        /// The row captured at the last activation and read by timer1_Tick, so only the row active
        /// when the debounce interval expires is previewed.
        /// </summary>
        private Infragistics.Win.UltraWinGrid.UltraGridRow _currentRow = null;
        /// <summary>
        /// Filled by cmdOK_Click and cleared at the start of each attempt; each entry is a document
        /// view whose TempFile names the copy made for it.
        /// </summary>
        private List<DMSDocumentView> _selectedDMSDocumentInfos = null;
        /// <summary>
        /// Cache of small shell icons keyed by extension; the PDF icon is added in
        /// InitializeVariables because GetValueList_DDExt uses it for every conversion entry.
        /// </summary>
        private Dictionary<string, Image> _fileImages = null;
        /// <summary>
        /// Lower-case extensions the preview can handle, used both to choose a document's preview
        /// extension and to admit entries into a row's format list.
        /// </summary>
        private List<string> _supportedExtensions = null;
        /// <summary>
        /// Preview copies created by PreviewFile, deleted when the form closes; the copies made on
        /// OK are not added here, so they stay in place for the caller.
        /// </summary>
        private List<string> _filesToDelete = null;
        /// <summary>
        /// Column key and direction used by Sort; they start as Date, descending, and are reapplied
        /// after every rebind of the grid.
        /// </summary>
        private string _sortedColumnKey = "";
        private bool _sortDescending = false;
        private bool _emessageSupported = false;
        /// <summary>
        /// Single-element list holding the root folder view, which the grid is bound to; it is
        /// replaced on each reference change.
        /// </summary>
        private BindingList<DMSFolderView> _folderViews = null;
        private MyCustomSelectionStrategy _selectionStrategy = null;
        /// <summary>
        /// timer1_Tick takes this lock and PreviewFile takes it again; both run on the UI thread
        /// and Monitor locks are reentrant for the owning thread, so the nesting does not block.
        /// </summary>
        private object _lockObject = new object();
        #endregion // Felder

        #region Konstruktor
        /// <summary>
        /// Reads the user's ini files and sets the defaults; public properties set afterwards
        /// override them, and Load reads them, so all of them must be assigned before ShowDialog.
        /// </summary>
        public BrowseEAkteFileDialog(string tempDirectory)
        {
            this.InitializeComponent();
            this.InitializeVariables(tempDirectory);
        }
        #endregion // Konstruktor

        #region Feldereigenschaften
        public bool AllowMultiselect
        {
            get { return _allowMultiselect; }
            set { _allowMultiselect = value; }
        }
        public bool AllowPreview
        {
            get { return _allowPreview; }
            set { _allowPreview = value; }
        }
        /// <summary>
        /// Forwards to the preview control's settings object, which LoadAndSetPreviewSettings
        /// replaces on Load, so a value set before showing can be lost.
        /// </summary>
        [Obsolete("Wird nicht mehr verwendet. PDF immer erlaubt")]
        public bool AllowPreview_PDF
        {
            get { return this.previewControl1.Settings.AllowPreview_PDF; }
            set { this.previewControl1.Settings.AllowPreview_PDF = value; }
        }
        public bool HideTechnicalAttachments
        {
            get { return _hideTechnicalAttachments; }
            set { _hideTechnicalAttachments = value; }
        }
        /// <summary>
        /// When non-empty at Shown, it is written into the reference control and validated, which
        /// starts loading that reference without user input.
        /// </summary>
        public string InitialReferenceNumber
        {
            get { return this._initialReferenceNumber; }
            set { this._initialReferenceNumber = value; }
        }
        /// <summary>
        /// Valid after the dialog closes with OK; each entry's TempFile points to the copy produced
        /// for it in the temp directory.
        /// </summary>
        public List<DMSDocumentView> SelectedDMSDocumentInfos
        {
            get { return _selectedDMSDocumentInfos; }
        }
        public bool SelectOriginalExtensionAsDefault
        {
            get { return _selectOriginalExtensionAsDefault; }
            set { _selectOriginalExtensionAsDefault = value; }
        }
        public bool ShowColumn_KeyWord
        {
            get { return _showColumn_KeyWord; }
            set { _showColumn_KeyWord = value; }
        }
        public bool ShowColumn_Rubric
        {
            get { return _showColumn_Rubric; }
            set { _showColumn_Rubric = value; }
        }
        public bool ShowColumn_SelectedExtension
        {
            get { return _showColumn_SelectedExtension; }
            set { _showColumn_SelectedExtension = value; }
        }
        /// <summary>
        /// The setter turns null into an empty string and appends a backslash, matching what the
        /// constructor does with its argument.
        /// </summary>
        public string TempDirectory
        {
            get { return _tempDirectory; }
            set { _tempDirectory = Util.AddBS(value ?? ""); }
        }
        #endregion // Feldereigenschaften

        #region Klassenmethoden
        /// <summary>
        /// The order matters: the grid is configured before the selection strategy is attached,
        /// InitializeWindow reads _allowPreview and _previewCollapsed, and the saved settings are
        /// applied last so that they override the designer values.
        /// </summary>
        private void BrowseEAkteFileDialog_Load(object sender, EventArgs e)
        {
            // Evaluated once per load from a value read through RMHelper and the presence of a
            // marker file; OLD_IsProtectedReference reads it.
            _rmVersion2022_8 = RMHelper.GetRMDatDollar(635).Contains("2022.8") || File.Exists(@"C:\RA\ebReferenceConfidenceTest110.flg");

            // Writes the startup section of the executable's configuration file before anything
            // else; any failure is ignored inside the method.
            this.ModifyAppConfig();
            this.InitializeWindow();
            this.InitializeUltraGrid(this.ultraGrid1);
            this.InitializeXPAktenNr();
            this.InitializeXPAbschluss();
            // The strategy receives the multiselect flag once, so changing AllowMultiselect after
            // Load has no effect on it.
            this.ultraGrid1.SelectionStrategyFilter = new MyCustomSelectionStrategy(this.ultraGrid1, this._allowMultiselect);
            this.LoadAndSetSettings();
            this.LoadAndSetPreviewSettings();
        }
        /// <summary>
        /// Refresh paints the form before the possibly slow load that validation starts. With an
        /// initial reference it is used, with text already in the control that text is validated,
        /// and otherwise the control only gets focus.
        /// </summary>
        private void BrowseEAkteFileDialog_Shown(object sender, EventArgs e)
        {
            this.Refresh();
            if (!string.IsNullOrEmpty(this._initialReferenceNumber))
            {
                this.xpAktenNr.Aktennummer = this._initialReferenceNumber;
                // The documents are loaded in xpAktenNr_AuswahlErfolgt, which InitializeXPAktenNr
                // subscribes to the reference control.
                this.xpAktenNr.Validate();
            }
            else if (!string.IsNullOrEmpty(this.xpAktenNr.Aktennummer))
            {
                this.xpAktenNr.Validate();
            }
            else
            {
                this.xpAktenNr.Focus();
            }
        }
        private void BrowseEAkteFileDialog_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Temporäre Dateien löschen

            try
            {
                // The preview is closed first so that its file is no longer held open when the
                // queued preview copies are deleted; failures here never stop the form from
                // closing.
                this.previewControl1.CloseCurrentPreview();
                Util.DeleteFiles(this._filesToDelete);
            }
            catch { }

            // DialogResult = OK --> Einstellungen ablegen

            if (this.DialogResult == DialogResult.OK)
            {
                // Fenstergröße und Fensterposition persistieren

                try
                {
                    // Window bounds, splitter distance, grid layout and preview settings are saved
                    // only on OK, each in its own try block, so a cancelled dialog discards those
                    // changes and one failing save does not stop the others.
                    WindowPositionAndSize.Save(this, "BrowseEAkteFileDialog");
                }
                catch { }

                // Formulareinstellungen persistieren

                try
                {
                    this.SaveSettings();
                }
                catch { }

                // Layout der Grid-Spalten persistieren

                try
                {
                    this.SaveGridDisplayLayout();
                }
                catch { }

                // Vorschau-Einstellungen persistieren

                try
                {
                    this.SavePreviewSettings();
                }
                catch { }
            }
        }
        private void BrowseEAkteFileDialog_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // KeyPreview is enabled on the form, so Ctrl+A arrives here before the grid
                // handles it; suppressing the key keeps the grid from acting on it as well.
                if (e.KeyCode == Keys.A && e.Control)
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    // Selects the document rows of every folder level recursively, while folder
                    // rows stay unselected.
                    this.SelectAllRowsHelper(this.ultraGrid1.Rows);
                }
            }
            catch
            {
            }
        }
        private void grid_AfterCellListCloseUp(object sender, CellEventArgs e)
        {
            System.Diagnostics.Debug.WriteLine("Grid_AfterCellListCloseUp...");
            // Adds the row whose format dropdown has just closed to the selection, so a row whose
            // format was changed is part of what OK copies.
            this.ultraGrid1.Selected.Rows.Add(e.Cell.Row);
            System.Diagnostics.Debug.WriteLine("Grid_AfterCellListCloseUp...OK");
        }
        private void grid_AfterRowActivate(object sender, EventArgs e)
        {
            // Called for its side effect: activating a locked document row shows the locked
            // message box.
            if (this.IsProtectedRow(this.ultraGrid1.ActiveRow, true)) { }

            // Debounce step: the timer is stopped and restarted on every activation, so holding an
            // arrow key previews only the row on which the movement stops for 300 ms.
            if (!this._previewCollapsed)
            {
                this.timer1.Enabled = false;
                this._currentRow = this.ultraGrid1.ActiveRow != null ? this.ultraGrid1.ActiveRow : null;
                this.timer1.Enabled = true;
            }
        }
        private void grid_AfterSelectChange(object sender, AfterSelectChangeEventArgs e)
        {
            // The OK buttons are recomputed on every selection change, because their state depends
            // on both the selection and the active row.
            this.UpdateButtonEnabledStates();
        }
        private void grid_BeforeRowsDeleted(object sender, BeforeRowsDeletedEventArgs e)
        {
            // Cancels every delete request without a prompt, so grid rows can never be removed
            // from the bound lists.
            e.Cancel = true;
            e.DisplayPromptMsg = false;
        }
        private void grid_CellListSelect(object sender, CellEventArgs e)
        {
            // The chosen format is written straight into the bound view because the grid's
            // UpdateMode is OnUpdate; cmdOK_Click later reads ric.SelectedExtension, not the cell.
            if (e.Cell.Column.Key == "SelectedExtension")
            {
                DMSDocumentView ric = e.Cell.Row.ListObject as DMSDocumentView;
                ric.SelectedExtension = ric != null ? e.Cell.ValueList.GetValue(e.Cell.ValueList.SelectedItemIndex) as string : "";
            }
        }
        private void grid_GotFocus(object sender, EventArgs e)
        {
        }
        private void grid_InitializeLayout(object sender, InitializeLayoutEventArgs e)
        {
            // Runs whenever the grid gets a new data source, which happens on every reference
            // change.
            this.FireLog("Grid InitializeLayout (data source changed)");

            try
            {
                // The saved column layout is loaded before the bands are styled, so the per-band
                // settings below win over anything that was saved.
                this.LoadAndSetGridDisplayLayout();
            }
            catch { }

            try
            {
                foreach (UltraGridBand band in e.Layout.Bands)
                {
                    // The root band's key is the type name of the bound list, so a
                    // BindingList<DMSFolderView> appears as "BindingList`1"; "List`1" is accepted
                    // too. Both are treated as folder rows.
                    if (band.Key.Equals("BindingList`1", StringComparison.OrdinalIgnoreCase) ||
                        band.Key.Equals("List`1", StringComparison.OrdinalIgnoreCase))
                    {
                        // DMSFolderView

                        try
                        {
                            // InitialExpanded only tells InitializeRow whether to expand a folder
                            // row and is not shown as a column.
                            if (band.Columns.Exists("InitialExpanded")) band.Columns["InitialExpanded"].Hidden = true;
                        }
                        catch (Exception ex)
                        {
                            this.FireLog("ERROR (InitializeLayout): " + ex.Message);
                        }

                        band.ColHeadersVisible = false;
                        band.Override.DefaultRowHeight = 28; // Required, dynamic sizing does not work because Folder Style override collides
                        band.Override.RowAppearance.BackColor = Color.FromArgb(102, 102, 102);
                        band.Override.RowAppearance.BorderColor = Color.FromArgb(64, 64, 64);
                        band.Override.CellAppearance.ForeColor = Color.FromArgb(255, 255, 255);
                        // Folder rows get a dark background, white bold text and a folder icon,
                        // which sets them apart from the document rows beneath them.
                        band.Override.RowAppearance.Image = Properties.Resources.o_folder_32x32;
                        band.Override.RowAppearance.FontData.Bold = DefaultableBoolean.True;
                        band.Override.AllowRowLayoutLabelSizing = RowLayoutSizing.Horizontal;
                        band.RowLayoutStyle = RowLayoutStyle.ColumnLayout;
                    }
                    else if (band.Key.Equals("Documents", StringComparison.OrdinalIgnoreCase))
                    {
                        // DMSDocumentView

                        this.grid_InitializeLayout_InitializeDocumentBand(band);
                        // Document rows show no column headers; sorting is done through the
                        // toolbar menu instead of header clicks.
                        band.ColHeadersVisible = false;
                        band.Override.HeaderAppearance.BackColor = Color.FromArgb(250, 250, 250);
                        band.Override.AllowRowLayoutLabelSizing = RowLayoutSizing.Horizontal;
                        band.RowLayoutStyle = RowLayoutStyle.ColumnLayout;
                    }
                    else if (band.Key.Equals("ChildFolders", StringComparison.OrdinalIgnoreCase))
                    {
                        // Recursion

                        band.Override.AllowRowLayoutLabelSizing = RowLayoutSizing.Horizontal;
                        // Each nested folder level is a separate band keyed ChildFolders, so the
                        // folder styling of the root band is repeated here; MaxBandDepth of 10
                        // limits how deep this chain can be displayed.
                        band.RowLayoutStyle = RowLayoutStyle.ColumnLayout;

                        // DMSFolderView

                        try
                        {
                            if (band.Columns.Exists("InitialExpanded")) band.Columns["InitialExpanded"].Hidden = true;
                        }
                        catch (Exception ex)
                        {
                            this.FireLog("ERROR (InitializeLayout): " + ex.Message);
                        }

                        band.ColHeadersVisible = false;
                        band.Override.DefaultRowHeight = 28; // Required, dynamic sizing does not work because Folder Style override collides
                        band.Override.RowAppearance.BackColor = Color.FromArgb(102, 102, 102);
                        band.Override.RowAppearance.BorderColor = Color.FromArgb(64, 64, 64);
                        band.Override.CellAppearance.ForeColor = Color.FromArgb(255, 255, 255);
                        band.Override.RowAppearance.Image = Properties.Resources.o_folder_32x32;
                        band.Override.RowAppearance.FontData.Bold = DefaultableBoolean.True;
                    }
                    else if (band.Key.Equals("PreviewExtensions", StringComparison.OrdinalIgnoreCase))
                    {
                        // Each document view carries a PreviewExtensions list that the grid would
                        // otherwise show as a child band under every document row.
                        band.Hidden = true;
                    }
                }
            }
            catch (Exception exc)
            {
                // A failure here is sent to both the log and the error event, unlike the
                // per-column failures, which are only logged.
                this.FireLog("ERROR (InitializeLayout): " + exc.Message);
                this.FireErrorMessage("ERROR (InitializeLayout): " + exc.Message);
            }
        }
        /// <summary>
        /// Makes every column of a document band read-only and row-selecting, formats date columns,
        /// and then sizes the known columns, each in its own try block so that a missing column
        /// does not stop the others.
        /// </summary>
        private void grid_InitializeLayout_InitializeDocumentBand(UltraGridBand band)
        {
            try
            {
                foreach (UltraGridColumn col in band.Columns)
                {
                    try
                    {
                        col.CellActivation = Activation.Disabled;
                        col.CellClickAction = CellClickAction.RowSelect;
                        if (col.DataType == typeof(DateTime))
                        {
                            // Dates are shown as day, month and year with 24-hour time including
                            // seconds, and without a calendar dropdown.
                            col.Format = "dd.MM.yyyy HH:mm:ss";
                            col.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DateWithoutDropDown;
                        }
                    }
                    catch { }
                }
            }
            catch { }

            // OriginalFileName

            try
            {
                band.Columns["OriginalFileName"].Width = 150;
            }
            catch { }

            // Date

            try
            {
                band.Columns["Date"].CellAppearance.TextHAlign = HAlign.Center;
                band.Columns["Date"].Header.Appearance.TextHAlign = HAlign.Center;
                band.Columns["Date"].Width = 80;
            }
            catch { }

            // Comment

            try
            {
                band.Columns["Comment"].Width = 400;
            }
            catch { }

            // SelectedExtension

            try
            {
                // SelectedExtension is the only editable column: a dropdown list whose button is
                // always shown, with "*" standing for the original file. When the column is
                // hidden, the defaults set in InitializeRow still decide what OK copies.
                band.Columns["SelectedExtension"].ButtonDisplayStyle = Infragistics.Win.UltraWinGrid.ButtonDisplayStyle.Always;
                band.Columns["SelectedExtension"].CellActivation = Activation.AllowEdit;
                band.Columns["SelectedExtension"].CellClickAction = CellClickAction.RowSelect;
                band.Columns["SelectedExtension"].CellDisplayStyle = CellDisplayStyle.PlainText;
                band.Columns["SelectedExtension"].DefaultCellValue = "*";
                band.Columns["SelectedExtension"].Hidden = !this._showColumn_SelectedExtension;
                band.Columns["SelectedExtension"].Nullable = Infragistics.Win.UltraWinGrid.Nullable.EmptyString;
                band.Columns["SelectedExtension"].Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList;
                band.Columns["SelectedExtension"].Width = 120;
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (grid_InitializeLayout_InitializeDocumentBand / SelectedExtension): " + exc.Message);
            }
            // Rubric

            try
            {
                // Visibility of Rubric and KeyWord comes from the Rubik and SchW keys of the
                // shared ini file read in InitializeVariables, unless a caller overrode them
                // through the properties.
                band.Columns["Rubric"].Hidden = !this._showColumn_Rubric;
                band.Columns["Rubric"].Width = 100;
            }
            catch { }

            // KeyWord

            try
            {
                band.Columns["KeyWord"].Hidden = !this._showColumn_KeyWord;
                band.Columns["KeyWord"].Width = 100;
            }
            catch { }
        }
        /// <summary>
        /// For document rows this sets the icon or lock image, builds the row's format dropdown and
        /// picks its default value; for folder rows it only sets the initial expansion.
        /// </summary>
        private void grid_InitializeRow(object sender, InitializeRowEventArgs e)
        {
            try
            {
                if (e.Row.ListObject is DMSDocumentView)
                {
                    DMSDocumentView item = e.Row.ListObject as DMSDocumentView;
                    // Path.GetExtension keeps the dot, so "Brief.DOCX" gives ".docx"; a name
                    // without an extension gives an empty string, and the row then gets no file
                    // icon.
                    string ext1 = Path.GetExtension(item.OriginalFileName).ToLower();
                    if (!string.IsNullOrEmpty(ext1) && !this._fileImages.ContainsKey(ext1))
                    {
                        // Icons are fetched from the shell once per extension and reused for every
                        // later row with the same extension.
                        this._fileImages.Add(ext1, SHFileInfoHelper.ImageFromFileExtension(ext1, SHFileInfoHelper.IconSize.Small));
                    }

                    // A protected row shows a red lock in place of its file icon.
                    if (this._currentReferenceProtectedByRMConfidentiality || item.RMConfidentialityProtected)
                    {
                        this.SetRowProtectedAppearance(e.Row);
                        e.Row.Cells["OriginalFileName"].Appearance.Image = Properties.Resources.o_lock_red1_16x16;
                    }
                    else
                    {
                        e.Row.Cells["OriginalFileName"].Appearance.Image = !string.IsNullOrEmpty(ext1) ? this._fileImages[ext1] : null;
                    }

                    // The list always starts with "*" (Original) and then holds one entry for each
                    // preview extension that is PDF or supported.
                    e.Row.Cells["SelectedExtension"].ValueList = this.GetValueList_DDExt(ext1, item.PreviewExtensions);
                    // Example: with PreviewExtensions [".tif"] the list holds "*" and ".tif",
                    // ItemCount is 2, and the value becomes ".tif", so OK requests a PDF
                    // rendition. With no admissible extension ItemCount is 1, the value is "*" and
                    // the cell is ActivateOnly, so the format cannot be changed.
                    if (!this._selectOriginalExtensionAsDefault && e.Row.Cells["SelectedExtension"].ValueList.ItemCount > 1) // Als Standard PDF verwenden
                    {
                        e.Row.Cells["SelectedExtension"].Value = e.Row.Cells["SelectedExtension"].ValueList.GetValue(1);
                    }
                    else
                    {
                        e.Row.Cells["SelectedExtension"].Activation = Activation.ActivateOnly;
                        e.Row.Cells["SelectedExtension"].Value = "*"; // Original
                    }
                }
                else if (e.Row.ListObject is DMSFolderView)
                {
                    DMSFolderView folder = e.Row.ListObject as DMSFolderView;
                    // ShowEAkteDocuments_GRID1 sets InitialExpanded only on the root folder view;
                    // FillFolder does not set it on the child views it creates.
                    e.Row.Expanded = folder.InitialExpanded;
                }
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (InitializeRow): " + exc.Message);
            }
        }
        private void grid_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Up and Down are turned into AboveRow and BelowRow, which move across folder and
                // band boundaries and raise AfterRowActivate, and so also drive the preview
                // debounce.
                UltraGrid targetGrid = sender as UltraGrid;

                if (e.KeyCode == Keys.Up)
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    targetGrid.PerformAction(UltraGridAction.AboveRow);
                }
                else if (e.KeyCode == Keys.Down)
                {
                    e.Handled = true;
                    e.SuppressKeyPress = true;
                    targetGrid.PerformAction(UltraGridAction.BelowRow);
                }
                else if (e.KeyCode == Keys.Enter)
                {
                    // Enter either toggles an expandable row or confirms the dialog, just like a
                    // double click.
                    this.ApplyRowAndClose(targetGrid.ActiveRow);
                }
            }
            catch
            {
            }
        }
        private void grid_KeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                UltraGrid targetGrid = sender as UltraGrid;

                if (e.KeyCode == Keys.Delete || (e.Control && (e.KeyCode == Keys.Subtract || e.KeyCode == Keys.OemMinus)))
                {
                }
                else if (e.KeyCode == Keys.Enter)
                {
                }
            }
            catch
            {
            }
        }
        private void grid_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (e.Button != System.Windows.Forms.MouseButtons.Left) return;

            UltraGrid targetGrid = sender as UltraGrid;
            // Hit-tests the mouse position to find the row under the pointer; a click outside any
            // row yields null, which ApplyRowAndClose ignores.
            UIElement gridElement = targetGrid.DisplayLayout.UIElement;
            UIElement ue = gridElement != null ? gridElement.ElementFromPoint(e.Location) : null;
            UltraGridRow clickedRow = ue != null ? ue.GetContext(typeof(UltraGridRow)) as UltraGridRow : null;

            this.ApplyRowAndClose(clickedRow);
        }
        private void timer1_Tick(object sender, EventArgs e)
        {
            Control activeControl_org = null;

            try
            {
                // The timer is disabled first so that it fires once per debounce window rather
                // than repeatedly.
                this.timer1.Enabled = false;

                lock (this._lockObject)
                {
                    try
                    {
                        // Steuerelement merken
                        activeControl_org = this.ActiveControl;

                        // The preview control is disabled while a new file is loaded so that it
                        // takes no input in between; the finally block turns it back on even if
                        // the preview fails.
                        this.previewControl1.Enabled = false;
                        this.PreviewFile(this._currentRow);
                    }
                    finally
                    {
                        this.previewControl1.Enabled = true;

                        // Fokus zurücksetzen
                        if (activeControl_org != null && activeControl_org.CanFocus)
                        {
                            activeControl_org.Focus();
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                // Errors from the timer path are only logged; PreviewFile reports its own failures
                // through the error event.
                this.FireLog($"ERROR (timer_Tick): {exc}");
            }
        }
        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            // Checked means that the preview is visible; the chained assignment sets both the
            // collapsed flag and the panel state in one statement.
            this.splitContainer1.Panel2Collapsed = this._previewCollapsed = !this.toolStripButton1.Checked;
        }
        private void ToolStripMenuItem_Comment_Click(object sender, EventArgs e)
        {
            // Each column item keeps the current direction, re-sorts the document bands and moves
            // the check mark to itself.
            this._sortedColumnKey = "Comment";
            this.Sort();
            this.Sort_SetMenuItemCheck();
        }
        private void ToolStripMenuItem_Date_Click(object sender, EventArgs e)
        {
            this._sortedColumnKey = "Date";
            this.Sort();
            this.Sort_SetMenuItemCheck();
        }
        private void ToolStripMenuItem_OriginalFileName_Click(object sender, EventArgs e)
        {
            this._sortedColumnKey = "OriginalFileName";
            this.Sort();
            this.Sort_SetMenuItemCheck();
        }
        private void ToolStripMenuItem_Rubric_Click(object sender, EventArgs e)
        {
            this._sortedColumnKey = "Rubric";
            this.Sort();
            this.Sort_SetMenuItemCheck();
        }
        private void ToolStripMenuItem_KeyWord_Click(object sender, EventArgs e)
        {
            this._sortedColumnKey = "KeyWord";
            this.Sort();
            this.Sort_SetMenuItemCheck();
        }
        private void ToolStripMenuItem_SortAscending_Click(object sender, EventArgs e)
        {
            // The direction items keep the current sort column and only flip its direction.
            this._sortDescending = false;
            this.Sort();
            this.Sort_SetMenuItemCheck();
        }
        private void ToolStripMenuItem_SortDescending_Click(object sender, EventArgs e)
        {
            this._sortDescending = true;
            this.Sort();
            this.Sort_SetMenuItemCheck();
        }

        private void previewControl1_RequestPassword(object sender, SELVOLIO.SA.Controls.RequestPasswordEventArgs e)
        {
            // No password prompt is offered from this dialog; the request is returned unhandled
            // with an empty password.
            e.Handled = false;
            e.Password = "";
        }

        /// <summary>
        /// Runs once a reference has been chosen in the reference control, reloads the grid for it
        /// and moves the focus to the first row.
        /// </summary>
        private void xpAktenNr_AuswahlErfolgt()
        {
            try
            {
                this.FireLog("(xpAktenNr_AuswahlErfolgt)...");

                this.PreviewFile(null);

                // A valid reference shows its description and comment. Its documents are loaded
                // only when the current user may view it; otherwise ShowEAkteDocuments_GRID1 gets
                // an empty reference number and just clears the grid.
                if (DLLUtil.CheckReference(this.xpAktenNr.Akte))
                {
                    this.ShowReferenceInfo(this.xpAktenNr.Akte, false);

                    if (!RMRightHelper.CanViewOrEditReference(RMHelper.GetRMCurrentUserNumber(), RMHelper.GetDatPath(), RMHelper.GetRMCurrentPoolShortcut(), this.xpAktenNr.Akte.sAktennummer, true))
                    {
                        this.ShowEAkteDocuments_GRID1("", "");
                    }
                    else
                    {
                        // Computed before loading because ConvertDMSDocument copies this flag into
                        // every document view; with showMessage true a locked reference also shows
                        // a message box.
                        this._currentReferenceProtectedByRMConfidentiality = this.IsProtectedReference(RMHelper.GetRMCurrentPoolShortcut(), this.xpAktenNr.Akte, RMHelper.GetRMCurrentUserNumber(), true);
                        this.ShowEAkteDocuments_GRID1(RMHelper.GetRMCurrentPoolShortcut(), this.xpAktenNr.Akte.sAktennummer);
                    }
                }
                else
                {
                    // When the text is not a valid reference but DLLUtil.Is50Reference accepts it,
                    // the text is shown as a user file (Benutzerakte) and its documents are loaded
                    // by the raw text without a pool shortcut.
                    if (DLLUtil.Is50Reference(this.xpAktenNr.Text))
                    {
                        this.ShowReferenceInfo(null, true);
                        this.ShowEAkteDocuments_GRID1("", this.xpAktenNr.Text);
                    }
                    else
                    {
                        this.ShowReferenceInfo(null, false);
                        this.ShowEAkteDocuments_GRID1("", "");
                    }
                }

                // Activating the first row puts keyboard focus in the grid and starts the preview
                // debounce for that row.
                InfragisticsHelper.UGrid.ActivateFirstRow(this.ultraGrid1, true);
                if (this.ultraGrid1.ActiveRow != null)
                {
                    this.ultraGrid1.Focus();
                }

                this.UpdateButtonEnabledStates();
            }
            catch (Exception exc)
            {
                // The user gets the short message, while the log receives the full exception
                // including its stack trace.
                this.FireErrorMessage("Fehler beim Laden der Daten: " + exc.Message);
                this.FireLog("ERROR (xpAktenNr_AuswahlErfolgt): " + exc.ToString());
            }
        }
        /// <summary>
        /// Both the hidden designer OK button and the footer OK button, via ButtonOKClick, lead
        /// here. Their DialogResult is OK, so the form closes unless this method sets
        /// DialogResult.None, which it does when nothing is selected, a selected row is locked or a
        /// copy fails.
        /// </summary>
        private void cmdOK_Click(object sender, EventArgs e)
        {
            string tempDirectory = this._tempDirectory;
            string unchangedTempFile = "";
            string workFile = "";

            try
            {
                if (this.ultraGrid1.Selected == null ||
                    this.ultraGrid1.Selected.Rows == null ||
                    this.ultraGrid1.Selected.Rows.Count == 0)
                {
                    this.DialogResult = DialogResult.None;
                    this.FireErrorMessage("Kein Dokument ausgewählt.");
                    return;
                }

                // With showMessage true, one locked notice is shown for the whole selection and
                // true is returned, which keeps the dialog open.
                if (this.ContainsRMConfidentialityProtectedRows(this.ultraGrid1.Selected.Rows, true))
                {
                    this.DialogResult = DialogResult.None;
                    return;
                }

                this.PreviewFile(null);
                // Cleared so that a retry after a failed attempt does not keep documents from the
                // earlier attempt.
                this._selectedDMSDocumentInfos.Clear();

                using (DMSDocument dmsDocument = new DMSDocument())
                {
                    foreach (UltraGridRow row in this.ultraGrid1.Selected.Rows)
                    {
                        DMSDocumentView ric = row.ListObject as DMSDocumentView;
                        // Folder rows can be in the selection; they carry no document and are
                        // skipped.
                        if (ric == null)
                        {
                            this.FireLog($"AddEAkteFile...INFO: Empty row selected (no DMSDocumentView)");
                            continue;
                        }

                        // Reset for every row, so a record that fails to load leaves an empty
                        // path, which fails the File.Exists check below and aborts the loop with
                        // FileNotFoundException.
                        unchangedTempFile = "";

                        if (dmsDocument.Load(ric.RecordID) != 0)
                        {
                            this.FireLog($"AddEAkteFile...");

                            // The name is made unique inside the temp directory, so two selected
                            // documents with the same friendly name do not overwrite each other.
                            workFile = tempDirectory + DLLUtil.GetUniqueFileName(tempDirectory, dmsDocument.GetFriendlyFileName());

                            this.FireLog("AddEAkteFile: DMSFile (tmp + GetFriendlyFileName): " + workFile);

                            // "*" copies the original file; ".pdf" and every other value request
                            // the PDF rendition, which matches the "Kopie (.PDF)" label that
                            // GetValueList_DDExt gives every conversion entry.
                            switch (ric.SelectedExtension)
                            {
                                case "*": // Original
                                    this.FireLog("AddEAkteFile: GetDMSFile (FileCopyType.OrgFileCopy)...");
                                    this.FireProgress("Datei wird kopiert... " + DLLUtil.ExtractFileName(workFile));
                                    unchangedTempFile = dmsDocument.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy, workFile);
                                    this.FireLog("AddEAkteFile: GetDMSFile (FileCopyType.OrgFileCopy)... " + unchangedTempFile);
                                    break;
                                case EXTENSION_PDF:
                                    this.FireLog("AddEAkteFile: GetDMSFile (FileCopyType.PDF)...");
                                    this.FireProgress("E-Akte erzeugt/kopiert PDF-Datei... " + DLLUtil.ExtractFileName(workFile));
                                    unchangedTempFile = dmsDocument.GetDMSFile(DMSDocument.FileCopyType.PDF, workFile);
                                    this.FireLog("AddEAkteFile: GetDMSFile (FileCopyType.PDF)... " + unchangedTempFile);
                                    break;
                                default:
                                    this.FireLog("AddEAkteFile: GetDMSFile (FileCopyType.PDF default))...");
                                    this.FireProgress("E-Akte erzeugt PDF-Datei... " + DLLUtil.ExtractFileName(workFile));
                                    unchangedTempFile = dmsDocument.GetDMSFile(DMSDocument.FileCopyType.PDF, workFile);
                                    this.FireLog("AddEAkteFile: GetDMSFile (FileCopyType.PDF default))... " + unchangedTempFile);
                                    break;
                            }
                        }

                        if (!File.Exists(unchangedTempFile))
                            throw new FileNotFoundException("DMS-Datei konnte nicht gefunden werden: " + unchangedTempFile);

                        // TempFile is set to the path that GetDMSFile returned, which is the one
                        // File.Exists just confirmed.
                        ric.TempFile = unchangedTempFile;
                        this._selectedDMSDocumentInfos.Add(ric);
                    }
                }
            }
            catch (Exception exc)
            {
                // Any exception aborts the remaining rows and keeps the dialog open, so the user
                // can change the selection and try again.
                this.DialogResult = DialogResult.None;
                this.FireProgress("");
                this.FireErrorMessage("Fehler beim Zufügen der Datei aus der E-Akte: " + exc.ToString());
            }
            finally
            {
                // Runs on every path, including the early returns, so the host's status text is
                // always cleared.
                this.FireProgress("");
            }
        }
        #endregion // Klassenmethoden

        #region private

        //-------------------------------------------------------------------------------
        // INITIALIZATION
        //-------------------------------------------------------------------------------

        private void InitializeVariables(string tempDirectory)
        {
            // The cache is reset so that each new dialog instance reads current ini values.
            COPYOF_CachedINIReader.Reset();

            int userNumber = DLLUtil.GetRMCurrentUserNumber();
            string rmDatPath = DLLUtil.GetRMDatPath();
            // Three files under the Benutzer folder: a shared ini for column visibility, a
            // per-user ini for technical attachments, and a plain-text list of hide patterns.
            string ini = $@"{rmDatPath}Benutzer\32eloakt.ini.neu";
            string ini1 = $@"{rmDatPath}Benutzer\{userNumber}\EAkte_B{userNumber}.INI";

            string ini2 = $@"{rmDatPath}Benutzer\EakteHideFilePatterns.txt";

            // Technical attachments are hidden only when the per-user file exists and sets
            // ShowTechnicalAttachments to false; the default for a missing key is true, which
            // leaves hiding off.
            this._currentRMUserNumber = userNumber;

            // Ini 1 - "ShowTechnicalAttachments"
            this._hideTechnicalAttachments = File.Exists(ini1) ? !COPYOF_CachedINIReader.Read("E-Akte", "ShowTechnicalAttachments", true, ini1) : false;

            // Ini 2 - "EakteHideFilePatterns.txt"
            this._hiddenFilePatterns = File.Exists(ini2) ? File.ReadAllLines(ini2) : new string[0];

            this._tempDirectory = Util.AddBS(tempDirectory);
            this._filesToDelete = new List<string>();
            this._folderViews = new BindingList<DMSFolderView>();
            this._selectedDMSDocumentInfos = new List<DMSDocumentView>();
            this._fileImages = new Dictionary<string, Image>();
            // Seeded because every conversion entry in a format list shows the PDF icon from this
            // cache.
            this._fileImages.Add(EXTENSION_PDF, SHFileInfoHelper.ImageFromFileExtension(EXTENSION_PDF, SHFileInfoHelper.IconSize.Small));
            this._previewCollapsed = false;
            // Default order is by Date, descending, so the newest documents come first.
            this._sortedColumnKey = "Date";
            this._sortDescending = true;
            this._showColumn_SelectedExtension = true;
            // Both columns stay hidden unless the shared ini exists and enables them in its
            // Allgemein section.
            this._showColumn_Rubric = File.Exists(ini) ? COPYOF_CachedINIReader.Read("Allgemein", "Rubik", false, ini) : false;
            this._showColumn_KeyWord = File.Exists(ini) ? COPYOF_CachedINIReader.Read("Allgemein", "SchW", false, ini) : false;

            // All entries are lower-case because the comparisons against them use lower-cased
            // extensions.
            this._supportedExtensions = new List<string>();
            this._supportedExtensions.Add(".jpg");
            this._supportedExtensions.Add(".jpeg");
            this._supportedExtensions.Add(".png");
            this._supportedExtensions.Add(".tiff");
            this._supportedExtensions.Add(".tif");
            this._supportedExtensions.Add(".bmp");
            this._supportedExtensions.Add(".doc");
            this._supportedExtensions.Add(".docx");
            this._supportedExtensions.Add(".gif");
            this._supportedExtensions.Add(".rtf");
            this._supportedExtensions.Add(".txt");
            this._supportedExtensions.Add(".emessage");
            // Lets ConvertDMSDocument discard the HTML print name of .emessage documents so they
            // fall back to this list.
            this._emessageSupported = true;
        }
        private void InitializeWindow()
        {
            // The timer acts as a one-shot debounce for row activation; it is only enabled again
            // by grid_AfterRowActivate.
            this.timer1.Interval = 300; // Debouncing RowActivate Event...
            this.timer1.Enabled = false;
            // Tick is wired here in code rather than in the designer.
            this.timer1.Tick += this.timer1_Tick;

            try
            {
                // Hides the toolbar's standard Info and Help buttons by key, ignoring a toolbar
                // that lacks them.
                this.xpToolBar1.Items["StdBtn_idInfo"].Visible = false;
                this.xpToolBar1.Items["StdBtn_idHilfe"].Visible = false;
            }
            catch { }

            this.toolStripButton1.Visible = this._allowPreview;
            this.toolStripButton1.Checked = !this._previewCollapsed;
            // The preview panel is collapsed when preview is not allowed at all or has been
            // toggled off.
            this.splitContainer1.Panel2Collapsed = !this._allowPreview || this._previewCollapsed;
            this.splitContainer1.SplitterWidth = 5;

            // OK stays disabled until UpdateButtonEnabledStates finds a selected, active document
            // row.
            this.cmdOK.Enabled = false;
            this.xpsAbschluss1.Button(XPSAbschluss.btnIds.btnOK).Enabled = false;

            this.FireLog("Set datasource = NULL");
            this.ultraGrid1.DataSource = null;
        }
        private void InitializeUltraGrid(UltraGrid grid)
        {
            grid.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn;
            grid.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
            grid.DisplayLayout.CaptionVisible = DefaultableBoolean.False;
            grid.DisplayLayout.ColumnChooserEnabled = DefaultableBoolean.False;
            grid.DisplayLayout.GroupByBox.Hidden = true;
            grid.DisplayLayout.MaxBandDepth = 10; // Not the max level of child bands, but the max number of bands allowed along one chain of band hierarchy
            grid.DisplayLayout.MaxRowScrollRegions = 1;
            grid.DisplayLayout.Override.AllowAddNew = AllowAddNew.No;
            grid.DisplayLayout.Override.AllowColSizing = AllowColSizing.Synchronized;
            grid.DisplayLayout.Override.AllowColMoving = AllowColMoving.NotAllowed;
            grid.DisplayLayout.Override.AllowRowLayoutCellSizing = RowLayoutSizing.Horizontal;
            grid.DisplayLayout.Override.AllowRowLayoutLabelSizing = RowLayoutSizing.Horizontal;
            grid.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None;
            grid.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Solid;
            grid.DisplayLayout.Override.CellAppearance.TextTrimming = Infragistics.Win.TextTrimming.Word;
            grid.DisplayLayout.Override.CellAppearance.TextVAlign = VAlign.Middle;
            grid.DisplayLayout.Override.CellClickAction = CellClickAction.RowSelect;
            grid.DisplayLayout.Override.CellMultiLine = DefaultableBoolean.False;
            grid.DisplayLayout.Override.ColumnAutoSizeMode = ColumnAutoSizeMode.AllRowsInBand;
            grid.DisplayLayout.Override.AutoResizeColumnWidthOptions = AutoResizeColumnWidthOptions.IncludeCells;
            grid.DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand;
            grid.DisplayLayout.Override.FixedHeaderIndicator = FixedHeaderIndicator.None;
            grid.DisplayLayout.Override.HeaderAppearance.FontData.Bold = DefaultableBoolean.True;
            grid.DisplayLayout.Override.HeaderAppearance.TextHAlign = HAlign.Center;
            grid.DisplayLayout.Override.RowAppearance.BorderColor = Color.FromArgb(248, 248, 248);
            grid.DisplayLayout.Override.RowSelectors = DefaultableBoolean.False;
            grid.DisplayLayout.Override.RowSizing = RowSizing.AutoFixed;
            // Extended allows Ctrl and Shift multi-selection; Single allows one row at a time.
            grid.DisplayLayout.Override.SelectTypeRow = this._allowMultiselect ? SelectType.Extended : SelectType.Single;
            grid.DisplayLayout.Override.SelectTypeCell = SelectType.None;
            grid.DisplayLayout.Override.SelectTypeCol = SelectType.None;

            grid.DisplayLayout.PriorityScrolling = true;
            grid.DisplayLayout.ScrollStyle = ScrollStyle.Immediate;
            grid.DisplayLayout.ViewStyle = ViewStyle.MultiBand;

            grid.SyncWithCurrencyManager = false; // To support List<T> with other than the first level...
            grid.Text = "";
            grid.UpdateMode = UpdateMode.OnUpdate;

            // All grid events are wired in code, so the designer file shows none of them for this
            // grid.
            grid.AfterRowActivate += this.grid_AfterRowActivate;
            grid.AfterCellListCloseUp += this.grid_AfterCellListCloseUp;
            grid.AfterSelectChange += new AfterSelectChangeEventHandler(this.grid_AfterSelectChange);
            grid.BeforeRowsDeleted += new BeforeRowsDeletedEventHandler(grid_BeforeRowsDeleted);
            grid.CellListSelect += this.grid_CellListSelect;
            grid.InitializeLayout += this.grid_InitializeLayout;
            grid.InitializeRow += this.grid_InitializeRow;
            grid.KeyDown += this.grid_KeyDown; // Erlaubte Tasten
            grid.KeyUp += this.grid_KeyUp; // Tasten, die praktisch rückgängig gemacht werden
            grid.MouseDoubleClick += this.grid_MouseDoubleClick;
            grid.GotFocus += new EventHandler(grid_GotFocus);
        }
        private void InitializeXPAbschluss()
        {
            // The footer buttons replace the designer's OK and Cancel, which are hidden; both OK
            // paths still run cmdOK_Click, and ApplyRowAndClose checks which OK button is visible.
            this.xpsAbschluss1.Button(XPSAbschluss.btnIds.btnOK).DialogResult = DialogResult.OK;
            this.xpsAbschluss1.Button(XPSAbschluss.btnIds.btnCancel).DialogResult = DialogResult.Cancel;
            this.xpsAbschluss1.ButtonOKClick += this.cmdOK_Click;
            this.xpsAbschluss1.ButtonsMitText = false;
            // Escape now triggers the footer cancel button instead of the hidden designer button.
            this.CancelButton = this.xpsAbschluss1.Button(XPSAbschluss.btnIds.btnCancel);
            this.cmdOK.Visible =
            this.cmdCancel.Visible = false;
        }
        private void InitializeXPAktenNr()
        {
            // This subscription is what connects choosing a reference to loading its documents.
            this.xpAktenNr.AuswahlErfolgt += this.xpAktenNr_AuswahlErfolgt;
            this.xpAktenNr.AbgelegtZulaessig = true;
            this.xpAktenNr.AutomatischWeiter = false;
            this.xpAktenNr.JustKeyEnterConfirms = true;
            this.xpAktenNr.Is50LogicEnabled = true;
        }

        //-------------------------------------------------------------------------------
        // CREATE FOLDERS, DOCUMENTS
        //-------------------------------------------------------------------------------

        /// <summary>
        /// Converts a DMSDocumentFields record into DMSDocumentView
        /// </summary>
        /// <param name="dmsItem"></param>
        /// <param name="supportedExtensions">List(Of String) containing lower case extensions supported by the UI for preview, example: ({.jpg}</param>
        /// <returns></returns>
        private DMSDocumentView ConvertDMSDocument(DMSDocumentFields dmsItem, bool emessageSupported, List<string> supportedExtensions)
        {
            // Copies the record's fields into a new view, turning null strings into empty ones,
            // and decides the single preview extension: the print name's extension when it starts
            // with a dot, otherwise the original extension if it is in the supported list.
            // Example: original "Scan.TIF" without a print name gives ".tif" and so [".tif"].
            DMSDocumentView view = new DMSDocumentView();

            string dmsFileExtension = DLLUtil.ExtractExtension(dmsItem.DateinameDruck ?? "");
            string dmsFileNameOnly = DLLUtil.ExtractFileName(dmsItem.Dateiname ?? "");
            string originalExtension = DLLUtil.ExtractExtension(dmsFileNameOnly).ToLower();

            view.Date = dmsItem.Dokumentdatum;
            view.Comment = dmsItem.Bemerkung ?? "";
            view.KeyWord = dmsItem.Schlagwort ?? "";
            view.OriginalFileName = dmsFileNameOnly;
            view.RecordID = dmsItem.RecordID;
            view.PoolShortcut = dmsItem.Akte.ShortDatenpool;
            view.ReferenceNumber = dmsItem.Aktennummer;
            view.Rubric = dmsItem.Rubrik ?? "";
            // A document counts as protected when its whole reference is protected or the
            // document-level check fails for the current user.
            view.RMConfidentialityProtected = this._currentReferenceProtectedByRMConfidentiality || RMConfidentiality.IsProtectedDMSDocument(dmsItem, this._currentRMUserNumber);

            // For an .emessage original, an HTML print rendition is dropped so that the
            // supported-list branch below picks ".emessage" instead.
            if (emessageSupported && originalExtension == ".emessage" && dmsFileExtension.StartsWith(".htm"))
            {
                dmsFileExtension = "";
            }

            if (!string.IsNullOrEmpty(dmsFileExtension) && dmsFileExtension.StartsWith("."))
            {
                // At most one preview extension is added per document by either branch.
                view.PreviewExtensions.Add(dmsFileExtension.Trim());
            }
            else
            {
                // Die Dateiendung entspricht nicht dem erzeugten Pattern: z.B. "emessage"

                foreach (string ext in supportedExtensions)
                {
                    // The first supported extension equal to the lower-cased original extension is
                    // used, and the search stops there.
                    if (originalExtension == ext.ToLower())
                    {
                        view.PreviewExtensions.Add(ext.Trim());
                        break;
                    }
                }
            }

            return view;
        }
        /// <summary>
        /// Fills a folder view, iterates children
        /// </summary>
        /// <param name="folderView"></param>
        /// <param name="hideTechnicalAttachments"></param>
        /// <param name="hidableAttachmentPatterns">List({.jpg, *.lnk}</param>
        /// <param name="emessageSupported"></param>
        /// <param name="supportedExtensions"></param>
        private void FillFolder(DMSFolderView folderView, bool hideTechnicalAttachments, List<string> hidableAttachmentPatterns, bool emessageSupported, List<string> supportedExtensions, IEnumerable<DMSDocumentFields> fullDMSDocumentList)
        {
            // Builds one folder level: it filters this folder's documents out of the full query
            // result (the root folder matches an empty folder ID), drops those matching a hide
            // pattern, and then builds and appends each child folder recursively. The full list is
            // passed down so the database is queried only once, while each level rescans the whole
            // list.
            string folderID = DMSDocumentFolder.IsRootFolder(folderView.DMSFolder.ID) ? "" : folderView.DMSFolder.ID;
            string dmsFileNameOnly = "";

            IEnumerable<DMSDocumentFields> docs = GetFolderDocuments(folderID, fullDMSDocumentList);
            DMSDocumentFolderCollection childFolders = folderView.DMSFolder.GetChildren();
            DMSFolderView childFolderView = null;
            bool hideThisFile = false;

            // Documents

            foreach (DMSDocumentFields item in docs)
            {
                // Hide patterns are matched against the original file name when one is stored,
                // otherwise against the stored file name.
                dmsFileNameOnly = Util.ExtractFileName(!string.IsNullOrEmpty(item.DateinameOrg) ? item.DateinameOrg : item.Dateiname, true);

                // A file is dropped only when hiding is switched on and at least one pattern
                // matches its name.
                hideThisFile = hideTechnicalAttachments && FileNameMatchesPattern(dmsFileNameOnly, hidableAttachmentPatterns);
                if (!hideThisFile)
                {
                    folderView.Documents.Add(this.ConvertDMSDocument(item, emessageSupported, supportedExtensions));
                }
            }

            // Child folders

            if (childFolders != null && childFolders.Count > 0)
            {
                for (int i = 0; i < childFolders.Count; i++)
                {
                    childFolderView = new DMSFolderView(childFolders[i]);
                    // Each child view is filled completely before it is added to its parent's
                    // ChildFolders.
                    this.FillFolder(childFolderView, hideTechnicalAttachments, hidableAttachmentPatterns, emessageSupported, supportedExtensions, fullDMSDocumentList);
                    folderView.ChildFolders.Add(childFolderView);
                }
            }
        }
        /// <summary>
        /// Returns all direct child records of an E-Akte folder
        /// </summary>
        /// <param name="dmsFolderID">ID of the parent E-Akte folder</param>
        /// <param name="fullDMSDocumentList">all records queried of all E-Akte</param>
        private static List<DMSDocumentFields> GetFolderDocuments(string dmsFolderID, IEnumerable<DMSDocumentFields> fullDMSDocumentList)
        {
            // Linear filter keeping the records whose OrdnerID equals the given folder ID,
            // ignoring case; null or empty input gives an empty list.
            List<DMSDocumentFields> list = new List<DMSDocumentFields>();

            if (fullDMSDocumentList != null && fullDMSDocumentList.Count() > 0)
            {
                foreach (DMSDocumentFields item in fullDMSDocumentList)
                {
                    if (item.OrdnerID.Equals(dmsFolderID, StringComparison.OrdinalIgnoreCase))
                    {
                        list.Add(item);
                    }
                }
            }

            return list;
        }
        private static bool FileNameMatchesPattern(string fileName, List<string> patterns)
        {
            // Returns false for an empty file name or an empty pattern list, and true as soon as
            // one pattern matches.
            bool match = false;
            if (!string.IsNullOrEmpty(fileName) && patterns != null && patterns.Count > 0)
            {
                foreach (string pattern in patterns)
                {
                    if (PatternMatcher.StringMatchPattern(pattern, fileName, true))
                    {
                        match = true;
                        break;
                    }
                }
            }
            return match;
        }

        //-------------------------------------------------------------------------------
        // DATASOURCE
        //-------------------------------------------------------------------------------

        private void ApplyRowAndClose(UltraGridRow row)
        {
            // An expanded or expandable row is toggled instead of confirmed, so Enter or a double
            // click opens and closes folders. A folder row never confirms, and any other data row
            // clicks whichever OK button is visible.
            if (row != null && row.IsDataRow)
            {
                if (row.Expanded || row.IsExpandable)
                {
                    row.Expanded = !row.Expanded;
                }
                else
                {
                    if (row.ListObject is DMSFolderView) return;

                    // cmdOK is hidden by InitializeXPAbschluss, so the footer OK button is
                    // normally clicked; its ButtonOKClick handler is cmdOK_Click.
                    if (this.cmdOK.Visible)
                    {
                        this.cmdOK.PerformClick();
                    }
                    else
                    {
                        this.xpsAbschluss1.Button(XPSAbschluss.btnIds.btnOK).PerformClick();
                    }
                }
            }
        }
        private void UpdateButtonEnabledStates()
        {
            UltraGridRow activeRow = this.ultraGrid1.ActiveRow;
            // OK is enabled only when something is selected and the active row is a selected
            // document row; for example, activating a folder row disables OK even while documents
            // remain selected.
            bool enabled = this.ultraGrid1.Selected.Rows.Count > 0 && activeRow != null && activeRow.Selected && (activeRow.ListObject is DMSDocumentView);
            this.cmdOK.Enabled = enabled;
            this.xpsAbschluss1.Button(XPSAbschluss.btnIds.btnOK).Enabled = enabled;
        }

        //-------------------------------------------------------------------------------
        // GRID
        //-------------------------------------------------------------------------------

        private ValueList GetValueList_DDExt(string originalExtension, List<string> extensions)
        {
            // Builds the format dropdown for one row: "*" (Original) with the icon of the original
            // extension first, then one "Kopie (.PDF)" entry with the PDF icon for each extension
            // that is PDF or supported.
            ValueList list = new ValueList();
            ValueListItem valueItem = null;
            string ext = "";
            string pdfExt = EXTENSION_PDF.ToLower();
            bool extensionAllowed = false;

            // Original

            try
            {
                valueItem = new ValueListItem("*", "Original");
                if (!string.IsNullOrEmpty(originalExtension))
                {
                    if (!this._fileImages.ContainsKey(originalExtension))
                    {
                        // The original extension's icon is cached on first use, just like the
                        // icons in grid_InitializeRow.
                        this._fileImages.Add(originalExtension, SHFileInfoHelper.ImageFromFileExtension(originalExtension, SHFileInfoHelper.IconSize.Small));
                    }
                    valueItem.Appearance.Image = this._fileImages[originalExtension];
                }
                list.ValueListItems.Add(valueItem);
            }
            catch { }


            // Variations

            if (extensions != null)
            {
                foreach (string s1 in extensions)
                {
                    ext = s1.ToLower();

                    // Image cache

                    try
                    {
                        if (!this._fileImages.ContainsKey(s1)) this._fileImages.Add(s1, SHFileInfoHelper.ImageFromFileExtension(s1, SHFileInfoHelper.IconSize.Small));
                    }
                    catch { }

                    // ValueList

                    extensionAllowed = ext.Equals(EXTENSION_PDF, StringComparison.InvariantCultureIgnoreCase) || DLLUtil.ExistStringInList(this._supportedExtensions, ext);
                    // Example: [".tif"] adds an entry whose value is ".tif" and whose label is the
                    // PDF copy; [".xyz"] adds nothing, leaving only Original, so InitializeRow
                    // locks the cell to "*".
                    if (extensionAllowed)
                    {
                        valueItem = new ValueListItem(ext, $"Kopie ( {EXTENSION_PDF.ToUpper()})");
                        valueItem.Appearance.Image = this._fileImages[pdfExt];
                        list.ValueListItems.Add(valueItem);
                    }
                }
            }

            list.DisplayStyle = ValueListDisplayStyle.DisplayTextAndPicture;
            list.ScaleItemImage = ScaleImage.Never; // due to different image sizes...

            return list;
        }
        /// <summary>
        /// Copies the row's document into a uniquely named Preview_ file in the temp directory,
        /// trying the PDF rendition first and the original file second, queues the copy for
        /// deletion and hands it to the preview control. Locked documents and documents without a
        /// record number are not copied.
        /// </summary>
        private void PreviewFile(UltraGridRow row)
        {
            // Returns before taking the lock, so a collapsed or disallowed preview costs nothing
            // on row changes.
            if (this._previewCollapsed || !this._allowPreview) return;

            lock (this._lockObject)
            {
                string tempDirectory = this._tempDirectory;
                string tempFileName = "";
                string fileName = "";
                string dmsFileName = "";

                int dmsRecordID = 0;
                Cursor cursor_org = Cursor.Current;
                DMSDocumentView ric = row != null ? row.ListObject as DMSDocumentView : null;

                try
                {
                    // A null row or a folder row returns here; the outer finally block still hides
                    // the progress label and clears the host's status text.
                    if (ric == null)
                    {
                        return;
                    }

                    // For a locked document the current preview is closed and nothing new is
                    // shown.
                    if (ric.RMConfidentialityProtected)
                    {
                        this.previewControl1.CloseCurrentPreview();
                        return;
                    }

                    // A view without a record number cannot be loaded, so a text notice is shown
                    // in the preview area instead.
                    if (ric.RecordID == 0)
                    {
                        this.previewControl1.CloseCurrentPreview();
                        this.previewControl1.ShowTextOnly("Dieses Dokument besitzt keine Datensatznummer.", true);
                        return;
                    }

                    Cursor.Current = Cursors.WaitCursor;
                    dmsRecordID = ric.RecordID;

                    this.lblProgress.Text = $"E-Akte erstellt Vorschau...";
                    this.lblProgress.Visible = true;

                    using (galvolin.bu.dms.Data.DMSDocument dmsDocument = new galvolin.bu.dms.Data.DMSDocument())
                    {
                        try
                        {
                            this.FireLog("PreviewFile - START");
                            this.FireLog($"PreviewFile - Load DMSDocument {dmsRecordID}");

                            // A record that fails to load throws, and the outer catch reports it
                            // through the error event.
                            if (dmsDocument.Load(dmsRecordID) != 0)
                            {
                                // Copy

                                tempFileName = Util.GetTempFileName(tempDirectory);
                                // The temp-file name gets a Preview_ prefix and is made unique in
                                // the temp directory, so consecutive previews do not collide.
                                fileName = tempDirectory + DLLUtil.GetUniqueFileName(tempDirectory, "Preview_" + tempFileName);

                                this.FireLog($"PreviewFile - Copy (create) DMSDocument {dmsRecordID}: {DLLUtil.ExtractFileName(fileName)}");
                                this.FireProgress("Datei wird kopiert... " + DLLUtil.ExtractFileName(fileName));

                                dmsFileName = dmsDocument.GetDMSFile(galvolin.bu.dms.Data.DMSDocument.FileCopyType.PDF, fileName);
                                // An empty result from the PDF request falls back to copying the
                                // original file.
                                if (string.IsNullOrEmpty(dmsFileName))
                                {
                                    dmsFileName = dmsDocument.GetDMSFile(galvolin.bu.dms.Data.DMSDocument.FileCopyType.OrgFileCopy, fileName); // HTM
                                }
                            }
                            else
                            {
                                throw new Exception($"E-Akten-Datensatz {dmsRecordID} konnte nicht aus der E-Akte geladen werden.");
                            }
                        }
                        finally
                        {
                            this.FireLog("PreviewFile - DMSDocument ready");
                        }
                    }

                    try
                    {
                        this.FireLog("PreviewFile - Preview file: " + dmsFileName);
                        if (!string.IsNullOrEmpty(dmsFileName) && File.Exists(dmsFileName))
                        {
                            // Only copies that actually exist are queued for deletion when the
                            // form closes.
                            this._filesToDelete.Add(dmsFileName);
                            this.previewControl1.PreviewFile(dmsFileName, "");
                        }
                        else
                        {
                            this.previewControl1.PreviewFile("");
                        }
                    }
                    finally
                    {
                        this.FireLog("PreviewFile - END");
                    }
                }
                catch (Exception exc)
                {
                    this.FireProgress("");
                    this.FireErrorMessage("Fehler beim Anzeigen der Datei aus der E-Akte.\r\nDatei: " + dmsFileName + "\r\nFehler:\r\n" + exc.ToString());
                }
                finally
                {
                    // The label and the cursor are restored on every path, including the early
                    // returns above.
                    this.lblProgress.Visible = false;
                    this.lblProgress.Text = "";
                    if (Cursor.Current != cursor_org)
                    {
                        Cursor.Current = cursor_org;
                    }
                    this.FireProgress("");
                }
            }
        }
        /// <summary>
        /// A user file gets a fixed description and no comment; otherwise the reference's display
        /// text is used, with a fallback text, and its comment is shown only for a valid reference.
        /// </summary>
        private void ShowReferenceInfo(galvolin.stm.clsAkte reference, bool isUserReference)
        {
            string desc = "";
            string comment = "";

            if (isUserReference)
            {
                desc = $"(Benutzerakte)";
                comment = "";
            }
            else
            {
                desc = DLLUtil.GetReferenceDisplayText(reference, "<Akte nicht angelegt>");
                comment = DLLUtil.CheckReference(reference) ? reference.sAktenBemerkung : "";
            }

            // Ampersands are doubled so that reference text is displayed literally instead of
            // being read as mnemonic markers.
            this.lblReferenceShortDescription.Text = desc.Replace("&", "&&");
            this.lblReferenceAdditionalInfo.Text = comment.Replace("&", "&&");
        }
        private void ShowEAkteDocuments_GRID1(string poolShortcut, string referenceNumber)
        {
            // The grid is detached and the old list cleared with list-change events off, so the
            // grid never processes the removals one by one.
            this.ultraGrid1.DataSource = null;

            if (this._folderViews != null)
            {
                this._folderViews.RaiseListChangedEvents = false;
                this._folderViews.Clear();
                this._folderViews = null;
            }

            // An empty reference number leaves the grid empty; this is how the no-access and
            // invalid-reference cases in xpAktenNr_AuswahlErfolgt clear it.
            if (string.IsNullOrEmpty(referenceNumber)) return;

            this.FireDocumentsLoading(referenceNumber);
            this.FireProgress("Dokumente werden geladen...");
            this.FireLog("-----------------------------------------------------------------");
            this.FireLog("Create DMSFolderView (" + referenceNumber + ")...");

            // The root view's events are relayed to this form's events before its DMSFolder is
            // assigned and filled.
            var folderView = new DMSFolderView((DMSDocumentFolder)null);
            folderView.ErrorMessage += (s1, e1) =>
            {
                this.FireErrorMessage(e1.Text);
            };
            folderView.Log += (s1, e1) =>
            {
                this.FireLog(e1.Text);
            };
            folderView.Progress += (s1, e1) =>
            {
                this.FireProgress(e1.Text);
            };

            folderView.DMSFolder = new DMSDocumentFolder(new Aktennummer(referenceNumber)); // root folder

            this.FireLog("Create DMSFolderView (" + referenceNumber + ")...OK");
            this.FireLog("Fill DMSFolderView...");

            // Only the root folder starts expanded; grid_InitializeRow applies the flag when the
            // row is created.
            folderView.InitialExpanded = true; // Level 0 == expanded

            this.FireLog("DMSFolderView.FillFolder...");
            DMSDocumentList dmsList = new DMSDocumentList();
            // All documents of the reference are queried in one call, and FillFolder then
            // distributes them over the folder tree.
            int result = dmsList.QueryDocuments(new Aktennummer(referenceNumber));

            this.FillFolder(folderView, this._hideTechnicalAttachments, this._hiddenFilePatterns.ToList(), this._emessageSupported, this._supportedExtensions, dmsList);

            this.FireLog("Fill DMSFolderView...OK");

            this._folderViews = new BindingList<DMSFolderView>();
            this._folderViews.Add(folderView);

            try
            {
                this.FireProgress("Liste wird gefüllt...");
                this.FireLog("Refresh datasource...");

                if (this._folderViews == null)
                {
                    this.FireLog("Refresh datasource... Datasource = NULL");
                }
                else
                {
                    this.FireLog("Refresh datasource... Count entries: " + this._folderViews.Count.ToString());
                }

                // Binding raises InitializeLayout, which reloads the saved layout and styles the
                // bands, and InitializeRow for each row.
                this.ultraGrid1.DataSource = this._folderViews;

                this.FireLog("Refresh datasource...OK");
                this.FireLog("Sort grid...");

                // Sorting is applied after binding because the Documents bands exist only once the
                // data source is set.
                this.Sort();
                this.Sort_SetMenuItemCheck();

                this.FireLog("Sort grid...OK");

                // The count comes from the whole folder tree after hidden attachments have been
                // removed.
                this.FireDocumentsLoaded(referenceNumber, folderView.GetTotalCountDocuments());
            }
            catch (Exception exc)
            {
                this.FireErrorMessage("Fehler beim Füllen der Liste: " + exc.Message);
                this.FireLog("ERROR: " + exc.Message);
            }
            finally
            {
                this.FireLog("-----------------------------------------------------------------");
                this.FireProgress("");
            }
        }
        /// <summary>
        /// Sorts the Documents band accordingly _sortedColumnKey / _sortDescending
        /// </summary>
        private void Sort()
        {
            // Applies the current key and direction to every band keyed Documents, which covers
            // the documents of every folder level; clearing first keeps exactly one sort column.
            string sortColumnName = this._sortedColumnKey;
            bool sortDescending = this._sortDescending;

            foreach (UltraGridBand band in this.ultraGrid1.DisplayLayout.Bands)
            {
                try
                {
                    if (band.Key.Equals("Documents", StringComparison.OrdinalIgnoreCase))
                    {
                        band.SortedColumns.Clear();
                        if (!string.IsNullOrEmpty(this._sortedColumnKey))
                        {
                            band.SortedColumns.Add(this._sortedColumnKey, this._sortDescending);
                        }
                    }
                }
                catch { }
            }
        }
        private void Sort_SetMenuItemCheck()
        {
            // All column items are cleared first, so at most one is checked afterwards; an unknown
            // key leaves none checked.
            this.ToolStripMenuItem_Date.Checked = false;
            this.ToolStripMenuItem_Comment.Checked = false;
            this.ToolStripMenuItem_KeyWord.Checked = false;
            this.ToolStripMenuItem_OriginalFileName.Checked = false;
            this.ToolStripMenuItem_Rubric.Checked = false;
            switch (this._sortedColumnKey)
            {
                case "Comment":
                    this.ToolStripMenuItem_Comment.Checked = true;
                    break;
                case "Date":
                    this.ToolStripMenuItem_Date.Checked = true;
                    break;
                case "OriginalFileName":
                    this.ToolStripMenuItem_OriginalFileName.Checked = true;
                    break;
                case "Rubric":
                    this.ToolStripMenuItem_Rubric.Checked = true;
                    break;
                case "KeyWord":
                    this.ToolStripMenuItem_KeyWord.Checked = true;
                    break;
            }

            // Exactly one of the two direction items is checked at any time.
            if (this._sortDescending)
            {
                this.ToolStripMenuItem_SortAscending.Checked = false;
                this.ToolStripMenuItem_SortDescending.Checked = true;
            }
            else
            {
                this.ToolStripMenuItem_SortAscending.Checked = true;
                this.ToolStripMenuItem_SortDescending.Checked = false;
            }
        }

        //-------------------------------------------------------------------------------
        // SETTINGS
        //-------------------------------------------------------------------------------

        private void LoadAndSetSettings()
        {
            try
            {
                // Window position and size are restored under the same key that FormClosing uses
                // to save them.
                WindowPositionAndSize.Restore(this, "BrowseEAkteFileDialog");

                EAFileBrowserSettings settings = RMSerializer.Deserialize<EAFileBrowserSettings>(RMHelper.GetRMCurrentUserNumber(), "EAFileBrowserSettings.dat", false);

                if (settings != null)
                {
                    // Only a positive saved splitter distance is applied; otherwise the designer
                    // value of 351 stays.
                    if (settings.SplitterDistance > 0)
                    {
                        this.splitContainer1.SplitterDistance = settings.SplitterDistance;
                    }
                }
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (LoadAndSetSettings): " + exc.Message);
            }
        }
        private void SaveSettings()
        {
            try
            {
                // Only the splitter distance is stored, per user, through RMSerializer.
                EAFileBrowserSettings settings = new EAFileBrowserSettings();
                settings.SplitterDistance = this.splitContainer1.SplitterDistance;

                RMSerializer.Serialize<EAFileBrowserSettings>(settings, RMHelper.GetRMCurrentUserNumber(), "EAFileBrowserSettings.dat", false);
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (SaveSettings): " + exc.Message);
            }
        }

        private void LoadAndSetGridDisplayLayout()
        {
            try
            {
                // The grid layout file lives in the current user's folder and exists only after a
                // dialog has been closed with OK.
                string filePath = RMHelper.GetRMCurrentUserPath() + "EAFileBrowserGridSettings.dat";
                if (File.Exists(filePath))
                {
                    // Only the column scroll region category is loaded, so the band styling done
                    // in InitializeLayout is not overwritten.
                    this.ultraGrid1.DisplayLayout.LoadFromXml(filePath, Infragistics.Win.UltraWinGrid.PropertyCategories.ColScrollRegions);
                }
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (LoadAndSetGridSettings): " + exc.Message);
            }
        }
        private void SaveGridDisplayLayout()
        {
            try
            {
                string filePath = RMHelper.GetRMCurrentUserPath() + "EAFileBrowserGridSettings.dat";
                // Saves the same single category that LoadAndSetGridDisplayLayout reads back.
                this.ultraGrid1.DisplayLayout.SaveAsXml(filePath, Infragistics.Win.UltraWinGrid.PropertyCategories.ColScrollRegions);
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (SaveGridSettings): " + exc.Message);
            }
        }

        private void LoadAndSetPreviewSettings()
        {
            try
            {
                // The deserialized settings replace the settings the designer loaded from the
                // form's resources.
                this.previewControl1.Settings = RMSerializer.Deserialize<SELVOLIO.SA.Controls.PreviewControl.PreviewControlSettings>(RMHelper.GetRMCurrentUserNumber(), "EAFileBrowserPreviewSettings.dat", false);
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (LoadAndSetPreviewSettings): " + exc.Message);
            }
        }
        private void SavePreviewSettings()
        {
            try
            {
                SELVOLIO.SA.Controls.PreviewControl.PreviewControlSettings settings = SELVOLIO.SA.Controls.PreviewControl.PreviewControlSettings.GetFromControl(this.previewControl1);
                // Settings are written only when the control returns a settings object.
                if (settings != null)
                {
                    RMSerializer.Serialize<SELVOLIO.SA.Controls.PreviewControl.PreviewControlSettings>(settings, RMHelper.GetRMCurrentUserNumber(), "EAFileBrowserPreviewSettings.dat", false);
                }
            }
            catch (Exception exc)
            {
                this.FireLog("ERROR (SavePreviewSettings): " + exc.Message);
            }
        }
        #endregion // private

        #region Utility
        /// <summary>
        /// Counts the locked rows without a message per row; with showMessage true, as cmdOK_Click
        /// calls it, one notice covers the whole selection and true is returned.
        /// </summary>
        private bool ContainsRMConfidentialityProtectedRows(Infragistics.Win.UltraWinGrid.SelectedRowsCollection rows, bool showMessage)
        {
            bool isProtected = false;
            int protectedRowCount = 0;

            if (rows != null && rows.Count > 0)
            {
                foreach (UltraGridRow row in rows)
                {
                    if (this.IsProtectedRow(row, false))
                    {
                        protectedRowCount++;
                    }
                }
            }

            if (protectedRowCount > 0 & showMessage)
            {
                isProtected = true;
                RMHelper.ShowRMMessage("Dokument wurde gesperrt.", "Gesperrt");
            }

            return isProtected;
        }
        /// <summary>
        /// Builds a startup element as an XML string, parses it to check it, writes it into the
        /// executable's configuration file as the startup section, saves and refreshes that
        /// section; any failure, such as a missing write permission, is ignored.
        /// </summary>
        private void ModifyAppConfig()
        {
            try
            {
                XmlDocument xd = new XmlDocument();

                string xml = @"";

                xml += @"<startup useLegacyV2RuntimeActivationPolicy=""true"">" + "\r\n";
                xml += @"    <supportedRuntime version=""v4.0""/>" + "\r\n";
                xml += @"</startup>";

                xd.LoadXml(xml);

                if (xd != null)
                {
                    Configuration config = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None);
                    ConfigurationSection section = config.Sections["startup"];
                    section.SectionInformation.SetRawXml(xd.InnerXml);
                    config.Save(ConfigurationSaveMode.Modified);
                    ConfigurationManager.RefreshSection("startup");
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Walks every band recursively and adds the document rows of each level in one AddRange;
        /// rows of other child bands, such as PreviewExtensions, are visited but never added
        /// because they are not document views.
        /// </summary>
        private void SelectAllRowsHelper(RowsCollection rows)
        {
            List<UltraGridRow> rowsToAdd = new List<UltraGridRow>();

            if (rows != null)
            {
                foreach (UltraGridRow row in rows)
                {
                    if (row.ListObject is DMSDocumentView)
                    {
                        rowsToAdd.Add(row);
                    }

                    if (row.ChildBands != null)
                    {
                        foreach (UltraGridChildBand childBand in row.ChildBands)
                        {
                            this.SelectAllRowsHelper(childBand.Rows);
                        }
                    }
                }

                if (rowsToAdd.Count > 0)
                {
                    this.ultraGrid1.Selected.Rows.AddRange(rowsToAdd.ToArray());
                }
            }
        }
        private List<UltraGridRow> GetAllRowsHelper()
        {
            return this.GetAllRowsHelper(this.ultraGrid1.Rows);
        }
        /// <summary>
        /// Same traversal as SelectAllRowsHelper, but it returns the document rows of every level
        /// as one flat list instead of selecting them.
        /// </summary>
        private List<UltraGridRow> GetAllRowsHelper(RowsCollection rows)
        {
            List<UltraGridRow> rowsToAdd = new List<UltraGridRow>();

            if (rows != null)
            {
                foreach (UltraGridRow row in rows)
                {
                    if (row.ListObject is DMSDocumentView)
                    {
                        rowsToAdd.Add(row);
                    }

                    if (row.ChildBands != null)
                    {
                        foreach (UltraGridChildBand childBand in row.ChildBands)
                        {
                            rowsToAdd.AddRange(this.GetAllRowsHelper(childBand.Rows));
                        }
                    }
                }
            }

            return rowsToAdd;
        }

        /// <summary>
        /// Checks the buffered confidence info of a valid reference when _rmVersion2022_8 is set:
        /// the reference counts as protected when the user lacks the required rights, and with
        /// showMessage the info text is written into the comment label.
        /// </summary>
        private bool OLD_IsProtectedReference(string poolShortcut, galvolin.stm.clsAkte rmReference, int rmUserNumber, RMReferenceConfidenceUserRight requiredRights, bool showMessage)
        {
            bool isProtected = false;
            RMReferenceConfidenceShortInfo confidence = null;

            if (this._rmVersion2022_8)
            {
                if (RMReferenceHelper.Check(rmReference))
                {
                    confidence = RMReferenceConfidence.GetBufferedReferenceConfidenceShortInfo(poolShortcut, rmReference.sAktennummer);
                    if (confidence != null)
                    {
                        isProtected = !confidence.ContainsUserRight(rmUserNumber, requiredRights);
                        if (isProtected & showMessage)
                        {
                            this.lblReferenceAdditionalInfo.Text = confidence.CreateConfidenceInfoText(rmUserNumber);
                        }
                    }
                }
            }

            return isProtected;
        }
        /// <summary>
        /// A valid reference is checked through RMConfidentiality for the given user; with
        /// showMessage, a locked reference also shows a message box.
        /// </summary>
        private bool IsProtectedReference(string poolShortcut, galvolin.stm.clsAkte rmReference, int rmUserNumber, bool showMessage)
        {
            bool isProtected = false;

            if (RMReferenceHelper.Check(rmReference))
            {
                isProtected = RMConfidentiality.IsProtectedReference(poolShortcut, rmReference.sAktennummer, rmUserNumber);
                if (isProtected & showMessage)
                {
                    RMHelper.ShowRMMessageBox("Akte wurde gesperrt.", "Gesperrt");
                }
            }
            return isProtected;
        }
        /// <summary>
        /// Only document rows whose view is flagged as protected count; null rows and folder rows
        /// never do.
        /// </summary>
        private bool IsProtectedRow(Infragistics.Win.UltraWinGrid.UltraGridRow row, bool showMessage)
        {
            bool isProtected = false;

            if (row != null)
            {
                DMSDocumentView view = row.ListObject as DMSDocumentView;
                if (view != null && view.RMConfidentialityProtected)
                {
                    isProtected = true;
                }
            }

            if (isProtected & showMessage)
            {
                RMHelper.ShowRMMessageBox("Dokument wurde gesperrt.", "Gesperrt");
            }

            return isProtected;
        }
        private void SetRowProtectedAppearance(Infragistics.Win.UltraWinGrid.UltraGridRow row)
        {
        }
        #endregion // Utility
    }
}
