/*
 * Lets the user edit the entries of the selection list in _comfo as grid rows and writes them back
 * to its file. Load turns the list's '#'-separated captions, widths, maximum lengths, allowed
 * characters and column attributes into grid columns and per-column arrays, fills the rows and
 * locks controls by permission and the list's flags. Toolbar and mouse handlers share a small
 * state machine in iAction and iEditRow: insert and append add a row that ResetAction drops again
 * if it stays blank, and move mode turns mouse down, enter and up into a row relocation. After
 * insert, append, delete and move, recreateCmbVorschlagItems rebuilds the suggestion combo, whose
 * index is always row index plus one. OK runs SaveData, which serializes flags into FormatMaske,
 * rewrites the file and replaces _comfo.Items; _comfo must be assigned before the form loads,
 * otherwise Load sets up only the help.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using System.Text;

namespace galvolin.ui
{
    [DesignTimeVisible(false)]
    public partial class frmComfoEditNew : Form
    {
        private const string S_MENUE_Aufklappen = "Automatisch aufklappen";
        private const string S_MENUE_Ziffernwahl = "Ziffernwahl";
        /// <summary>
        /// The list being edited; Load reads it and SaveData writes the flags, format string and
        /// items back into it.
        /// </summary>
        internal ra.data.mask.Mask _comfo;
        /// <summary>
        /// Sum of all column width weights from ArrWidth, summed in Load; zero means equal widths,
        /// and Grid_Resize only rescales when it is positive.
        /// </summary>
        private int iGesamtBreite;
        /// <summary>
        /// Index of the row the pending action works on: the new blank row for insert or append,
        /// the dragged row while moving, or -1 for none.
        /// </summary>
        private int iEditRow = -1;
        /// <summary>
        /// Pending toolbar action; ResetAction ends it and sets it back to Nothing.
        /// </summary>
        private enumAction iAction;
        /// <summary>
        /// Maximum input length per column, filled from MaxLength; text columns with a value below
        /// 1 get 255.
        /// </summary>
        private int[] iMaxLenth;
        /// <summary>
        /// Allowed characters per column after ParseValidChar expanded ranges and ASC() codes; an
        /// empty entry means any key is accepted in that column.
        /// </summary>
        private string[] arr_sValidChars;
        private string sSources = "";
        /// <summary>
        /// Search folders and file extensions for the file column; Load fills the first three slots
        /// and the file lookups only ever read those three.
        /// </summary>
        private string[] arr_sDir = new string[4];
        private string[] arr_sExt = new string[4];
        /// <summary>
        /// True when the caller passed false for activeUserMayDoThat; together with NoEdit it makes
        /// the grid read-only and disables the toolbar.
        /// </summary>
        private bool _activeUserForbidden = true;
        /// <summary>
        /// Text of the selected suggestion; row changes pass it to recreateCmbVorschlagItems so the
        /// selection follows the text rather than the old index.
        /// </summary>
        private string _oldDefaultValue = "";

        /// <summary>
        /// Exceptions from building the controls are only logged, so the form can still be returned
        /// in an incomplete state.
        /// </summary>
        public frmComfoEditNew(bool activeUserMayDoThat)
        {
            try
            {
                _activeUserForbidden = !activeUserMayDoThat;
                InitializeComponent();
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        #region Private enums

        /// <summary>
        /// Move waits for the first mouse press, Moving lasts while a row is being dragged, and
        /// InsertCurrentPos and Append mark a freshly added row in iEditRow.
        /// </summary>
        enum enumAction
        {
            Nothing,
            Move,
            InsertCurrentPos,
            Append,
            Moving
        }
        /// <summary>
        /// Column kinds: File for the 1-based TextCol of the list, Color for its 1-based ColorCol,
        /// Text for all others.
        /// </summary>
        enum enumColType
        {
            Text,
            File,
            Color,
        }

        #endregion

        private void xpsAbschluss1_ButtonAbbruchClick(object sender, EventArgs e)
        {
            // Closes with Abort and without SaveData, so the list and its file stay unchanged.
            this.DialogResult = DialogResult.Abort;
            this.Close();
        }

        /// <summary>
        /// Kind of each grid column, built in Load; stays null when _comfo is null, which
        /// Grid_CellEnter checks.
        /// </summary>
        private enumColType[] enColType;
        /// <summary>
        /// Set when the list has a file column; Grid_CellEnter then shows the file buttons panel
        /// beside the current row.
        /// </summary>
        private bool addFileButtons;
        private void frmComfoEdit_Load(object sender, EventArgs e)
        {
            try
            {
                // When UIGlobalVars.parameter_137_p is set the form opens maximized and the
                // closing bar also shows minimize and maximize buttons.
                if (UIGlobalVars.parameter_137_p)
                {
                    this.WindowState = FormWindowState.Maximized;
                    xpsAbschluss1.ButtonMinimizeVisible = true;
                    xpsAbschluss1.ButtonMaximizeVisible = true;
                }
                Grid.Font = new Font("Microsoft Sans Serif", 8F);
                if (_comfo != null)
                {
                    this.Text = "Auswahlliste bearbeiten";
                    this.xpFrame1.Text = _comfo.Name;
                    this.Grid.Columns.Clear();
                    int i;
                    // Captions are separated by '#'; an empty or missing caption gives a column
                    // without a header.
                    string[] arrCols = _comfo.ColCaptions.Split(new char[] { Convert.ToChar(35) }, StringSplitOptions.None);
                    enColType = new enumColType[_comfo.Cols];

                    addFileButtons = false;

                    // Width weights are summed once here; for example weights 1, 2 and 1 give a
                    // total of 4.
                    for (i = 0; i < _comfo.Cols; i++)
                    {
                        iGesamtBreite += _comfo.ArrWidth[i];
                    }

                    // TextCol is 1-based and 0 means no file column; the file column becomes
                    // read-only and enables the file buttons.
                    i = _comfo.TextCol;

                    if (i != 0)
                    {
                        enColType[i - 1] = enumColType.File;
                        if (i == _comfo.TextCol)
                        { addFileButtons = true; }
                    }

                    // ColorCol is also 1-based; it is assigned after TextCol, so if both name the
                    // same column that column is treated as Color.
                    i = _comfo.ColorCol;

                    if (i != 0)
                    {
                        enColType[i - 1] = enumColType.Color;
                    }





                    // Search paths may use the $Pool and $Dat placeholders, which PreparePath
                    // replaces with the program's pool and data folders.
                    arr_sDir[0] = this.PreparePath(_comfo.Search);
                    arr_sDir[1] = this.PreparePath(_comfo.Search2);
                    arr_sDir[2] = this.PreparePath(_comfo.Search3);

                    arr_sExt[0] = _comfo.Ext;
                    arr_sExt[1] = _comfo.Ext2;
                    arr_sExt[2] = _comfo.Ext3;

                    // Builds one grid column per list column in order, so grid column i always
                    // corresponds to list column i.
                    for (i = 0; i < _comfo.Cols; i++)
                    {
                        DataGridViewColumn col;
                        switch (enColType[i])
                        {
                            case enumColType.File:
                                // File names are only set through the file selection dialog, so
                                // the cell itself cannot be typed into.
                                col = new DataGridViewTextBoxColumn() { ReadOnly = true };
                                break;
                            case enumColType.Color:
                                // ColorColumn holds Color values, which GetRowText later writes as
                                // digits.
                                col = new ColorColumn();
                                break;
                            default:
                                col = new DataGridViewTextBoxColumn();
                                break;
                        }


                        if (i < arrCols.Count() && arrCols[i].Length > 0)
                        {
                            col.HeaderText = arrCols[i];
                        }
                        else
                        {
                            col.HeaderText = "";
                        }


                        this.Grid.Columns.Add(col);

                        // With a grid width of 735 the usable width is 715; weights 1, 2, 1 give
                        // 715*1/4 = 178 and 715*2/4 = 357 by integer division, while a zero total
                        // gives 715/3 = 238 per column.
                        if (iGesamtBreite == 0)
                        {
                            this.Grid.Columns[i].Width = (this.Grid.Width - 20) / _comfo.Cols; // Etwas Platz lassen da der Scrollbar rechts ist.
                        }
                        else
                        {
                            this.Grid.Columns[i].Width = (this.Grid.Width - 20) * _comfo.ArrWidth[i] / iGesamtBreite; // Etwas Platz lassen da der Scrollbar rechts ist.
                        }
                    }

                    Grid.Rows.Clear();

                    // User-defined lists keep their rows in MaskenDataUserdef, so a temporary
                    // user-defined combo parses that text and its items become the rows.
                    if (_comfo.MaskenDataUserdef.Length > 0)
                    {
                        XPComfoBaseNew userComfo = new XPComfoBaseNew();
                        userComfo.Maske = galvolin.common.contracts.XPMasken.Benutzerdefiniert;
                        userComfo.Mask.MaskenDataUserdef = _comfo.MaskenDataUserdef;
                        userComfo.Mask.ReadUserData();
                        foreach (XPComfoItem item in userComfo.Items)
                        {
                            Grid.Rows.Add(item.Cells);
                        }

                    }
                    else
                    {
                        // Each stored item's Cells array becomes one grid row.
                        foreach (ra.data.mask.XPComfoItem item in _comfo.Items)
                        {
                            Grid.Rows.Add(item.Cells);
                        }
                    }

                    // The drop-down New button is only useful with rows to insert before; an empty
                    // grid gets btnNeu2, which always appends.
                    if (Grid.RowCount > 0)
                    {
                        btnNeu.Visible = true;
                        btnNeu2.Visible = false;
                    }
                    else
                    {
                        btnNeu.Visible = false;
                        btnNeu2.Visible = true;
                    }


                    // Fills the suggestion combo before Load sets its index from the stored
                    // Default= value further down.
                    recreateCmbVorschlagItems("");

                    this.toolAutomatischAufklappen.Checked = _comfo.AutomAufklappen;
                    this.toolZiffernwahl.Checked = _comfo.WithNumSelect;

                    // A forbidden user or a NoEdit list gets a read-only grid and no editing
                    // buttons at all.
                    if (_activeUserForbidden || _comfo.NoEdit)
                    {
                        btnNeu.Enabled = false;
                        btnLoeschen.Enabled = false;
                        btnVerschieben.Enabled = false;
                        toolAutomatischAufklappen.Enabled = false;
                        toolZiffernwahl.Enabled = false;
                        this.Grid.ReadOnly = true;
                        this.toolAutomatischAufklappen.Enabled = false;
                        this.toolZiffernwahl.Enabled = false;
                    }

                    // NoMove and NoInsert each disable only their own command, so a list can allow
                    // editing but not moving or inserting.
                    if (_activeUserForbidden || _comfo.NoMove) btnVerschieben.Enabled = false;

                    if (_activeUserForbidden || _comfo.NoInsert) this.mnuAktuellePosition.Enabled = false;

                    // MaxLength holds one '#'-separated length per column; empty entries leave 0,
                    // which text columns later turn into 255.
                    String sFormat = _comfo.MaxLength;
                    string[] arrCells = sFormat.Split(Convert.ToChar(35));

                    string sDummy = "";

                    for (int j = 0; j < _comfo.Cols; j++)
                    {
                        sDummy += "#";
                    }
                    // Sized to the column count; the loop below fills one entry per '#'-separated
                    // value.
                    iMaxLenth = new int[_comfo.Cols];
                    for (i = 0; i < arrCells.Count(); i++)
                    {
                        if (!string.IsNullOrEmpty(arrCells[i]))
                        {
                            iMaxLenth[i] = int.Parse(arrCells[i]);
                        }
                    }

                    // Appending one '#' per column guarantees at least Cols+1 entries after the
                    // split, so indexing by column never runs past the array even when ValidChars
                    // is short or empty.
                    sFormat = _comfo.ValidChars + sDummy;
                    arr_sValidChars = sFormat.Split(Convert.ToChar(35));
                    for (i = 0; i < arr_sValidChars.Count(); i++)
                    {
                        arr_sValidChars[i] = ParseValidChar(arr_sValidChars[i]);
                    }

                    // Same padding as for ValidChars; a column attribute of LOCKED makes that
                    // column read-only, any other value leaves it editable.
                    sFormat = _comfo.ColAttrib + sDummy;
                    arrCells = sFormat.Split(Convert.ToChar(35));
                    for (i = 0; i < _comfo.Cols; i++)
                    {
                        switch (enColType[i])
                        {
                            case enumColType.File:
                                DataGridViewTextBoxColumn col = (DataGridViewTextBoxColumn)this.Grid.Columns[i];
                                switch (arrCells[i])
                                {
                                    case "LOCKED":
                                        col.ReadOnly = true;
                                        break;
                                    default:
                                        break;
                                }
                                // File and Color columns skip the length setup, because only text
                                // box columns get MaxInputLength.
                                continue;
                            case enumColType.Color:
                                ColorColumn colc = (ColorColumn)this.Grid.Columns[i];
                                switch (arrCells[i])
                                {
                                    case "LOCKED":
                                        colc.ReadOnly = true;
                                        break;
                                    default:
                                        break;
                                }
                                continue;
                        }
                        // A missing or zero length turns into 255, so every text column has a
                        // limit.
                        if (iMaxLenth[i] < 1)
                        {
                            iMaxLenth[i] = 255;
                        }
                        DataGridViewTextBoxColumn gridCol = (DataGridViewTextBoxColumn)this.Grid.Columns[i];
                        switch (arrCells[i])
                        {
                            case "LOCKED":
                                gridCol.ReadOnly = true;
                                break;
                            default:
                                break;
                        }

                        gridCol.MaxInputLength = iMaxLenth[i];

                    }

                    if (_comfo.NoDel)
                    {
                        this.btnLoeschen.Enabled = false;
                    }

                    // Selects the suggestion stored under Default= in FormatMaske; SaveData writes
                    // it back the same way, with index 0 for the blank first entry.
                    cmbVorschlag.SelectedIndex = ra.data.mask.Mask.GetIntFormatValues("Default=", _comfo.FormatMaske);

                    this.sSources = _comfo.Source;

                    // Inserting at the current position needs a current row, so it starts disabled
                    // for an empty list; mnuAnhaengen enables it again.
                    if (Grid.RowCount == 0) { this.mnuAktuellePosition.Enabled = false; }


                }

                // The help file is opened on a topic id, so F1 on this form goes straight to the
                // selection list topic.
                this.helpProvider1.HelpNamespace = Path.Combine(RA.HelpPath, "hd-h.chm");
                helpProvider1.SetHelpKeyword(this, "7000"); //Dokumenten-Auswahllisten
                helpProvider1.SetHelpNavigator(this, HelpNavigator.TopicId);
                helpProvider1.SetShowHelp(this, true);

            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        /// <summary>
        /// Only weighted widths are recomputed on resize; equal widths from a zero total stay as
        /// Load set them.
        /// </summary>
        private void Grid_Resize(object sender, EventArgs e)
        {

            if (_comfo != null && iGesamtBreite > 0)
            {
                for (int i = 0; i < _comfo.Cols; i++)
                {
                    this.Grid.Columns[i].Width = (this.Grid.Width - 20) * _comfo.ArrWidth[i] / iGesamtBreite; // Etwas Platz lassen da der Scrollbar rechts ist.
                }
            }
        }

        /// <summary>
        /// Saves into _comfo and its file before closing with OK; SaveData has no exception
        /// handling, so a failure leaves the form open.
        /// </summary>
        private void xpsAbschluss1_ButtonOKClick(object sender, EventArgs e)
        {
            this.SaveData();
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Inserts an empty row above the current row, which moves down by one; ResetAction first
        /// discards a blank row left by an earlier insert or append.
        /// </summary>
        private void mnuAktuellePosition_Click(object sender, EventArgs e)
        {
            if (Grid.RowCount > 0 && Grid.CurrentRow != null)
            {

                int iRow = Grid.CurrentRow.Index;

                if (Grid.RowCount > iRow)
                {
                    this.ResetAction();
                    iAction = enumAction.InsertCurrentPos;
                    // The new row takes the current index, so iEditRow points at it and the former
                    // current row is now at iRow + 1.
                    Grid.Rows.Insert(iRow, 1);
                    iEditRow = iRow;
                    Grid.FirstDisplayedScrollingRowIndex = iEditRow;
                    // The shifted row is deselected so that only the new row stays highlighted
                    // when the grid is not at its end.
                    if (Grid.RowCount > iRow + 1)
                    {
                        Grid.Rows[iRow + 1].Selected = false;
                    }
                    Grid.Rows[iRow].Selected = true;

                    //Kurzfristig wird auf False gesetzt beim selektieren der 
                    //Row und sollte gleich darauf selektiert sein.
                    try
                    {
                        Grid.Rows[iRow].Cells[0].Selected = true;
                    }
                    catch
                    {
                    }
                }
            }
            // The combo index is row index plus one, so after the shift it is rebuilt and the old
            // suggestion is found again by its text.
            recreateCmbVorschlagItems(_oldDefaultValue);
        }

        /// <summary>
        /// Appends an empty row at the end and makes it the edit row; failures in any step are
        /// swallowed and only the combo is rebuilt.
        /// </summary>
        private void mnuAnhaengen_Click(object sender, EventArgs e)
        {
            try
            {
                //Um zu erkennen welche Ursprungsrow zuletzt bearbeitet wurde wird die Aktuelle selektiert gehalten
                int iTmp = 0; //Wenn nichts selektiert ist, wird die 0 genommen.
                // With an empty grid iTmp stays 0, which after the Add is the new row itself; it
                // is deselected and then selected again below.
                if (Grid.CurrentRow != null)
                {
                    iTmp = Grid.CurrentRow.Index;
                }

                ResetAction();
                iAction = enumAction.Append;

                // Adding the row changes Rows.Count, so the scroll position and iEditRow are both
                // taken from the new count.
                Grid.Rows.Add();
                Grid.FirstDisplayedScrollingRowIndex = Grid.Rows.Count - 1;
                iEditRow = Grid.Rows.Count - 1;

                //Die Ursprungsrow wieder deselektieren bzw. auf die neue Row gehen
                Grid.Rows[iTmp].Selected = false;
                Grid.Rows[iEditRow].Selected = true;
                // After an append there is at least one row, so inserting at the current position
                // becomes possible again.
                this.mnuAktuellePosition.Enabled = true;
                //Kurzfristig wird auf False gesetzt beim selektieren der 
                //Row und sollte gleich darauf selektiert sein.
                try
                {
                    Grid.Rows[iEditRow].Cells[0].Selected = true;
                }
                catch
                {
                }
            }
            catch
            {
            }
            recreateCmbVorschlagItems(_oldDefaultValue);
        }

        /// <summary>
        /// Only switches into Move mode; the actual relocation happens over Grid_CellMouseDown,
        /// Grid_CellMouseEnter and Grid_CellMouseUp.
        /// </summary>
        private void btnVerschieben_Click(object sender, EventArgs e)
        {
            this.ResetAction();
            iAction = enumAction.Move;
            Grid.Cursor = Cursors.SizeNS;
        }

        /// <summary>
        /// Deletes the current row only when it is also the row of the first selected cell; with no
        /// current row or no selection the exception is swallowed and nothing is removed.
        /// </summary>
        private void btnLoeschen_Click(object sender, EventArgs e)
        {
            iAction = enumAction.Nothing;
            try
            {
                if (Grid.CurrentRow.Index == Grid.SelectedCells[0].RowIndex)
                {
                    Grid.Rows.Remove(Grid.CurrentRow);
                    this.ResetAction();
                    // Once the last row is gone, the plain New button replaces the drop-down one,
                    // as in Load.
                    if (Grid.RowCount > 0)
                    {
                        btnNeu.Visible = true;
                        btnNeu2.Visible = false;
                    }
                    else
                    {
                        btnNeu.Visible = false;
                        btnNeu2.Visible = true;
                    }

                }
            }
            catch
            {
            }
            recreateCmbVorschlagItems(_oldDefaultValue);
        }

        private void mnuAutomatischAufklappen_CheckedChanged(object sender, EventArgs e)
        {
            this.ResetAction();
        }

        private void mnuZiffernwahl_CheckedChanged(object sender, EventArgs e)
        {
            this.ResetAction();
        }

        /// <summary>
        /// Copies the dialog state into _comfo, rebuilds the list file text as a format line
        /// followed by one tab-separated line per row, writes it in code page 1252 and replaces
        /// _comfo.Items.
        /// </summary>
        private void SaveData()
        {
            const string sCR = "\r";
            const string sLF = "\n";

            string sCRLF = sCR.ToString() + sLF.ToString();
            this._comfo.AutomAufklappen = this.toolAutomatischAufklappen.Checked;
            this._comfo.WithNumSelect = this.toolZiffernwahl.Checked;

            string sMaske = "";

            // For file-based lists the auto-expand flag is kept per user as J or N in masken.ini,
            // in the section named by UIGlobalVars.SplitFile for the list file.
            if (_comfo.Maske != galvolin.common.contracts.XPMasken.Benutzerdefiniert)
            {
                string sDir = "";
                string sDatei = "";
                string sName = UIGlobalVars.SplitFile(_comfo.Filename, ref sDir, ref sDatei);
                sName = UIGlobalVars.SplitFile(_comfo.Filename, ref sDir, ref sDatei);

                string sAutomatischAufklappen;
                if (_comfo.AutomAufklappen)
                {
                    sAutomatischAufklappen = "J";
                }
                else
                {
                    sAutomatischAufklappen = "N";
                }
                // The ini path is DatPath\benutzer\<user number>\masken.ini, so each user keeps
                // their own setting.
                IniFile iniFile = new IniFile(RA.DatPath + "\\benutzer\\" + RA.UserNumber.ToString() + "\\masken.ini");
                iniFile.Write(sName, "AutomatischAufklappen", sAutomatischAufklappen);
            }
            else
            {
                // User-defined lists keep the auto-expand flag inside FormatMaske; SetValue writes
                // AutoAuf=1, and for 0 it removes the entry.
                sMaske = _comfo.FormatMaske;
                if (!sMaske.EndsWith(";"))
                {
                    sMaske += ";";
                }
                if (_comfo.AutomAufklappen)
                {
                    SetValue(ref this._comfo.FormatMaske, "AutoAuf=", "1");
                }
                else
                {
                    SetValue(ref this._comfo.FormatMaske, "AutoAuf=", "0");
                }
            }


            // Digit selection is stored as ZWahl=-1 when on; passing 0 makes SetValue drop the
            // ZWahl= entry.
            if (_comfo.WithNumSelect)
            {
                SetValue(ref this._comfo.FormatMaske, "ZWahl=", "-1");
            }
            else
            {
                SetValue(ref this._comfo.FormatMaske, "ZWahl=", "0");
            }



            // Index 0 is the blank first combo entry, so choosing it removes Default= from
            // FormatMaske, while a real suggestion stores its combo index.
            if (cmbVorschlag.SelectedIndex >= 0)
            {
                this._comfo.DefaultIndex = cmbVorschlag.SelectedIndex;
                SetValue(ref this._comfo.FormatMaske, "Default=", cmbVorschlag.SelectedIndex.ToString());
            }

            // The first line of the file is the format string; every following line is one grid
            // row.
            sMaske = sMaske + _comfo.FormatMaske + sCRLF;
            if (_comfo != null)
            {
                // Items are rebuilt from the grid in row order, so deletes, inserts and moves in
                // the grid all reach _comfo.
                _comfo.Items.Clear();
                for (int i = 0; i < Grid.Rows.Count; i++)
                {
                    // Cells are joined with a tab, the same separator Grid_CellMouseUp splits on.
                    sMaske = sMaske + this.GetRowText(i, Convert.ToChar(9).ToString()) + sCRLF;

                    _comfo.Items.Add(new XPComfoItem(GetRowText(i, Convert.ToChar(9).ToString())));
                }
            }
            else
            {
                for (int i = 0; i < Grid.Rows.Count; i++)
                {
                    sMaske += this.GetRowText(i, Convert.ToChar(9).ToString()) + sCRLF;
                }
            }
            // The text is written only when the list has a complete file name; user-defined lists
            // keep it in MaskenDataUserdef.
            if (_comfo.FilenameComplete.Length > 0)
            {
                System.IO.File.WriteAllText(_comfo.FilenameComplete, sMaske, System.Text.Encoding.GetEncoding(1252));
            }

            if (_comfo.Maske == galvolin.common.contracts.XPMasken.Benutzerdefiniert)
            {
                _comfo.MaskenDataUserdef = sMaske;
            }

            // Called only after the file and Items reflect the grid, for the list's mask type.
            ra.data.mask.MaskList.OnMaskRefreshed(_comfo.Maske);
        }

        /// <summary>
        /// Ends the pending action: refreshes the toggle images, sets the delete button and cleans
        /// up what the action left behind.
        /// </summary>
        private void ResetAction()
        {
            try
            {
                // CheckOnClick toggles the Checked state, and the images are swapped here to show
                // it.
                this.toolAutomatischAufklappen.Image = toolAutomatischAufklappen.Checked ? ResUI.Check : ResUI.UnCheck;
                this.toolZiffernwahl.Image = toolZiffernwahl.Checked ? ResUI.Check : ResUI.UnCheck;

                // The delete button works only while more than one row exists, so this path never
                // deletes the last row.
                if (Grid.Rows.Count > 1)
                {
                    this.btnLoeschen.Enabled = true;
                }
                else
                {
                    this.btnLoeschen.Enabled = false;
                }

                // Nothing returns here; iAction is already Nothing and iEditRow is not touched.
                switch (iAction)
                {
                    case enumAction.Nothing:
                        return;

                    case enumAction.InsertCurrentPos:
                    case enumAction.Append:
                        // A row added by insert or append that is still blank is removed;
                        // GetRowText with an empty separator gives "" only when every cell is
                        // empty or a non-opaque color.
                        if (iEditRow > -1)
                        {
                            if (Grid.Rows[iEditRow].Cells.Count > 0)
                            {
                                string sText = GetRowText(iEditRow, "");
                                if (sText.Length == 0)
                                {
                                    Grid.Rows.RemoveAt(iEditRow);
                                }
                            }
                            this.iEditRow = -1;
                        }
                        break;

                    // Move and Moving only changed the cursor, so restoring it is all the cleanup
                    // they need.
                    case enumAction.Move:
                    case enumAction.Moving:
                        Grid.Cursor = Cursors.Default;
                        break;
                }

                // Every other path ends with no pending action and no edit row.
                iAction = enumAction.Nothing;
                this.iEditRow = -1;
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        /// <summary>
        /// Rebuilds the suggestions from the first cell of each row and reselects the entry whose
        /// text equals oldVorschlag.
        /// </summary>
        private void recreateCmbVorschlagItems(string oldVorschlag)
        {
            this.cmbVorschlag.Items.Clear();
            // The leading blank entry shifts every row by one, so row i is combo index i + 1.
            this.cmbVorschlag.Items.Add("");
            _oldDefaultValue = "";
            // _oldDefaultValue was cleared above and is set again only on a match; if the text is
            // gone, no suggestion is selected.
            for (int i = 0; i < Grid.Rows.Count; i++)
            {
                if (Grid.Rows[i].Cells[0].Value != null)
                {
                    string sVal = Grid.Rows[i].Cells[0].Value.ToString();

                    this.cmbVorschlag.Items.Add(sVal);
                    // The loop does not stop at a match, so with duplicate texts the last matching
                    // row is selected.
                    if (sVal == oldVorschlag)
                    {
                        _oldDefaultValue = oldVorschlag;
                        this.cmbVorschlag.SelectedIndex = i + 1;
                    }
                }
                else
                {
                    // A null first cell still adds a blank entry, keeping the combo index in step
                    // with the row index.
                    this.cmbVorschlag.Items.Add("");
                }
            }

        }

        /// <summary>
        /// Sets, replaces or removes the sItem entry in the ';'-separated sLine; a nonzero sValue
        /// is written as sItem+sValue, a zero one removes the entry together with its ';'.
        /// </summary>
        private void SetValue(ref string sLine, string sItem, string sValue)
        {
            string sAfter = "";
            int iPos = sLine.IndexOf(sItem);
            // An existing entry is cut out from its position up to and including the next ';'.
            if (iPos > -1)
            {
                // For a nonzero value the name stays and only the old value is replaced:
                // "ZWahl=0;" with "-1" gives iPos 6, iPos2 2, sBefore "ZWahl=" and the result
                // "ZWahl=-1;".
                if (int.Parse(sValue) != 0)
                {
                    iPos += sItem.Length;
                }
                // iPos2 becomes the length of the part to replace, including the ';'; without a
                // ';' it stays -1 and nothing after iPos is kept.
                int iPos2 = sLine.IndexOf(";", iPos);
                if (iPos2 >= 0)
                {
                    iPos2 = iPos2 - iPos;
                    iPos2 = iPos2 + 1;
                }
                string sBefore = sLine.Substring(0, iPos);
                if (sLine.Length - (iPos + iPos2) > 0 && iPos2 > -1)
                {
                    sAfter = sLine.Substring(iPos + iPos2);
                }

                // Zero removes the entry: "AutoAuf=0;ZWahl=-1;" with ZWahl= and "0" keeps sBefore
                // "AutoAuf=0;" and ends as "AutoAuf=0;".
                if (int.Parse(sValue) != 0)
                {
                    sLine = sBefore + sValue + ";" + sAfter;
                }
                else
                {
                    sLine = sBefore + sAfter;
                }
            }
            else
            {
                // A missing entry is only added for a nonzero value, with a ';' in front unless
                // sLine is empty or already ends with one; no trailing ';' is added.
                if (int.Parse(sValue) != 0)
                {
                    if (sLine.Length == 0 || sLine.Substring(sLine.Length - 1, 1) == ";")
                    {
                        sLine = sLine + sItem + sValue;
                    }
                    else
                    {
                        sLine = sLine + ";" + sItem + sValue;
                    }
                }
            }
        }

        /// <summary>
        /// Replaces the $Pool and $Dat placeholders with the program folders.
        /// </summary>
        private string PreparePath(string sPath)
        {
            sPath = sPath.Replace("$Pool", (RA.PoolPath));
            sPath = sPath.Replace("$Dat", (RA.DatPath));
            return sPath;
        }

        /// <summary>
        /// Turns a comma-separated list of allowed characters into one string: "A-C" gives "ABC",
        /// "ASC(65)" gives "A", and anything else is copied as written.
        /// </summary>
        private string ParseValidChar(string sVorgabe)
        {
            string sValids = "";
            if (sVorgabe.Length > 0)
            {
                // The added comma leaves an empty last entry, which adds nothing.
                string[] arr_sVorgabe = (sVorgabe + ",").Split(Convert.ToChar(44));
                for (int j = 0; j < arr_sVorgabe.Count(); j++)
                {
                    // A range needs the '-' after the first character and uses characters 0 and 2;
                    // "0-9" counts up to give "0123456789", while a lone "-" falls through and
                    // stays a literal dash.
                    if (arr_sVorgabe[j].IndexOf("-") > 0)
                    {
                        string sTemp = "";
                        char[] iCharArr = arr_sVorgabe[j].ToCharArray();
                        sTemp = iCharArr[0].ToString();
                        while (iCharArr[0] != iCharArr[2])
                        {
                            iCharArr[0]++;
                            sTemp += iCharArr[0].ToString();
                        }
                        sValids += sTemp;
                    }
                    else
                        if (arr_sVorgabe[j].IndexOf("ASC(") == 0)
                    {
                        // The decimal code between "ASC(" and ")" becomes a single character; a
                        // ")" right after the "(" leaves the code empty and adds nothing.
                        string sZeichen = "";
                        if (arr_sVorgabe[j].IndexOf(")") > 4)
                        {
                            sZeichen = arr_sVorgabe[j].Substring(4, arr_sVorgabe[j].IndexOf(")") - 4);
                        }
                        if (sZeichen.Length > 0)
                        {
                            sValids += ((char)Convert.ToInt32(sZeichen)).ToString();
                        }
                    }
                    else
                    {
                        sValids += arr_sVorgabe[j];
                    }
                }
            }
            return sValids;
        }

        /// <summary>
        /// Joins all cell values of a row with sSeparator; null cells add only their separator.
        /// </summary>
        private string GetRowText(int iRow, string sSeparator)
        {
            string sText = "";
            for (int iCol = 0; iCol < Grid.Rows[iRow].Cells.Count; iCol++)
            {
                if (iCol > 0)
                {
                    sText += sSeparator;
                }
                if (Grid.Rows[iRow].Cells[iCol].Value != null)
                {
                    // Color cells are written as three-digit blue, green and red, so R=255, G=128,
                    // B=0 gives "000128255".
                    if (Grid.Rows[iRow].Cells[iCol].Value.GetType() == typeof(Color))
                    {
                        Color iSel = (Color)(Grid.Rows[iRow].Cells[iCol].Value);
                        // A color that is not fully opaque contributes no text, so that cell
                        // counts as blank.
                        if (iSel.A == 255)
                        {
                            sText += iSel.B.ToString("000") + iSel.G.ToString("000") + iSel.R.ToString("000");
                        }
                    }
                    else
                    {
                        sText += Grid.Rows[iRow].Cells[iCol].Value.ToString();
                    }
                }
                else
                {
                    sText = sText ?? "";
                }
            }
            return sText;
        }

        /// <summary>
        /// The first left press in Move mode starts the drag and remembers the pressed row in
        /// iEditRow.
        /// </summary>
        private void Grid_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                switch (iAction)
                {
                    case enumAction.Move:
                        iAction = enumAction.Moving;
                        iEditRow = e.RowIndex;
                        break;
                }
            }
        }

        /// <summary>
        /// Releasing over another row moves the dragged row there; the row is removed first, so
        /// A,B,C,D with A dropped on row 2 ends as B,C,A,D.
        /// </summary>
        private void Grid_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                switch (iAction)
                {
                    case enumAction.Moving:
                        int iRow = e.RowIndex;
                        if (iRow != iEditRow)
                        {
                            // The row goes back in as the tab-separated texts from GetRowText, so
                            // cell values are reinserted as strings.
                            string[] arr_sText = GetRowText(iEditRow, (Convert.ToChar(9)).ToString()).Split(Convert.ToChar(9));
                            Grid.Rows.RemoveAt(iEditRow);
                            Grid.Rows.Insert(iRow, arr_sText);
                            Grid.Rows[iRow].Selected = true;
                        }
                        this.ResetAction();
                        recreateCmbVorschlagItems(_oldDefaultValue);
                        break;
                }
            }
        }

        /// <summary>
        /// While dragging, the row under the mouse is highlighted instead of the current row to
        /// show the drop target.
        /// </summary>
        private void Grid_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            switch (iAction)
            {
                case enumAction.Moving:
                    int iRow = e.RowIndex;
                    if (Grid.CurrentRow != null)
                    {
                        if (iRow != Grid.CurrentRow.Index)
                        {
                            Grid.Rows[Grid.CurrentRow.Index].Selected = false;
                            Grid.Rows[iRow].Selected = true;
                        }
                    }
                    else
                    {
                        Grid.Rows[iRow].Selected = true;
                    }

                    break;
            }
        }

        /// <summary>
        /// Tab in the last column or Enter in the last row adds a new row; otherwise keys are
        /// checked against the column's allowed characters.
        /// </summary>
        private void Grid_KeyDownEx(object sender, KeyEventArgs e)
        {
            if (Grid.CurrentCell == null) return;
            bool tabNewRow = (e.KeyValue == 9
                && (this.Grid.CurrentCell.ColumnIndex == (this.Grid.ColumnCount - 1)));

            bool CrNewRow = (e.KeyValue == 13);
            // New rows from the keyboard are only allowed when the user may edit and the list is
            // not NoEdit.
            bool lastRowEditable = this.Grid.CurrentCell.RowIndex == (this.Grid.RowCount - 1)
                && (!_activeUserForbidden && !_comfo.NoEdit)
                 ;
            if (lastRowEditable && (tabNewRow || CrNewRow))
            {
                this.Grid.Rows[Grid.RowCount - 1].Selected = false; // needed here, otherwise next code would continue editing of the following row!
                                this.Grid.RowCount++;
                this.Grid.FirstDisplayedScrollingRowIndex = this.Grid.RowCount - 1;
                this.Grid.CurrentCell = this.Grid[0, this.Grid.RowCount - 1];
                e.Handled = true;
            }
            else
            {
                // Codes up to 17, such as Shift and Control, are never filtered.
                if (e.KeyValue > 17)
                {
                    if (arr_sValidChars[Grid.CurrentCell.ColumnIndex].Length > 0)
                    {
                        int iKeyVal = e.KeyValue;
                        // The numeric keypad decimal key is mapped to the comma key code, which
                        // the step below turns into ','.
                        if (iKeyVal == 110)
                        {
                            iKeyVal = 188;
                        }
                        // Numeric keypad digits 96 to 105 are moved to 48 to 57, the codes of the
                        // characters '0' to '9'.
                        if (iKeyVal >= 96 && iKeyVal <= 105)
                        {
                            iKeyVal -= 48;
                        }
                        // Punctuation key codes above 150 are moved down by 144, so the comma key
                        // 188 becomes 44, ',' and the period key 190 becomes 46, '.'.
                        if (iKeyVal > 150)
                        {
                            iKeyVal -= 144;
                        }
                        string sChar = ((char)iKeyVal).ToString();

                        // A key whose character is not in the column's list is marked handled, so
                        // it does not reach the cell.
                        if (arr_sValidChars[Grid.CurrentCell.ColumnIndex].IndexOf(sChar) < 0)
                        {
                            e.Handled = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Keeps everything up to and including the last backslash, so "C:\Texte\*.rtf" gives
        /// "C:\Texte\"; a string without a backslash after position 0 is returned unchanged.
        /// </summary>
        private string GetNurDir(string sFolder)
        {
            if (sFolder.LastIndexOf("\\") > 0)
            {
                return sFolder.Substring(0, sFolder.LastIndexOf("\\") + 1);
            }
            return sFolder;
        }
        /// <summary>
        /// Keeps the part from the last dot, so "*.rtf" gives ".rtf"; a dot at position 0 or none
        /// returns the whole string.
        /// </summary>
        private string GetNurExt(string sExt)
        {
            if (sExt.LastIndexOf(".") > 0)
            {
                return sExt.Substring(sExt.LastIndexOf("."));
            }
            return sExt;
        }

        /// <summary>
        /// Looks for the file named in the cell in each of the three search folders with each of
        /// the three extensions; the first existing file sets sDatei to name plus extension and its
        /// folder is returned.
        /// </summary>
        private string GetFolder(string sFilename, ref string sDatei)
        {
            sDatei = "";
            // "..." never names a file, so the search is skipped for it.
            if (sFilename != "...")
            {
                for (int i = 0; i < 3; i++)
                {
                    if (arr_sDir[i].Length > 0)
                    {
                        for (int j = 0; j < 3; j++)
                        {
                            if (arr_sExt[j].Length > 0)
                            {
                                string sTestDatei = GetNurDir(arr_sDir[i]) + sFilename + GetNurExt(arr_sExt[j]);
                                if (File.Exists(sTestDatei))
                                {
                                    sDatei = sFilename + GetNurExt(arr_sExt[j]);
                                    return GetNurDir(arr_sDir[i]);
                                }
                            }
                        }
                    }
                }
            }
            // Without a match the dialog starts in the first search folder with no file name
            // preset.
            return GetNurDir(arr_sDir[0]);
        }

        /// <summary>
        /// Builds the OpenFileDialog filter from the name pattern of the first search path and up
        /// to three extensions, as description|pattern pairs joined with '|'.
        /// </summary>
        private string GetFilter()
        {
            string sFilter = "";
            string sDatei = "*";

            // The pattern is the last path segment without a trailing '.', and "??" becomes "*":
            // "C:\Texte\AB??." gives "AB*".
            if (arr_sDir[0].Length > 0)
            {
                if (arr_sDir[0].LastIndexOf("\\") > 0)
                {
                    sDatei = arr_sDir[0].Substring(arr_sDir[0].LastIndexOf("\\") + 1);
                    if (sDatei.Substring(sDatei.Length - 1) == ".")
                    {
                        sDatei = sDatei.Substring(0, sDatei.Length - 1);
                    }
                }
            }

            sDatei = sDatei.Replace("??", "*");

            // Extensions are expected with a leading dot; ".rtf" gives "RTF-Texte
            // (AB*.rtf)|AB*.rtf", and an unknown one like ".doc" gives "doc-Texte
            // (AB*.doc)|AB*.doc".
            for (int i = 0; i < 3; i++)
            {
                if (arr_sExt[i].Length > 0)
                {
                    switch (arr_sExt[i].ToLower())
                    {
                        case ".rtf":
                            if (sFilter.Length > 0)
                            {
                                sFilter += "|";
                            }
                            sFilter += "RTF-Texte (" + sDatei + ".rtf)|" + sDatei + ".rtf";
                            break;
                        case ".txt":
                            if (sFilter.Length > 0)
                            {
                                sFilter += "|";
                            }
                            sFilter += "DOS-Texte (" + sDatei + ".txt)|" + sDatei + ".txt";
                            break;
                        default:
                            if (sFilter.Length > 0)
                            {
                                sFilter += "|";
                            }
                            sFilter += arr_sExt[i].Substring(1) + "-Texte (" + sDatei + arr_sExt[i] + ")|" + sDatei + arr_sExt[i];
                            break;
                    }
                }
            }

            return sFilter;
        }

        /// <summary>
        /// Lets the user pick a file for the file column of the current row, starting where the
        /// current name is found.
        /// </summary>
        private void btnFileSelect_Click(object sender, EventArgs e)
        {
            string sDatei = "";
            string sVzeichnis;
            string sLW = "";

            this.openFileDialog1.Filter = GetFilter();

            string sFilename = ""; // Gridwert
            // TextCol is 1-based, so the file column of the current row is index TextCol - 1.
            DataGridViewCell cell = Grid.CurrentRow.Cells[_comfo.TextCol - 1];
            if (cell != null && cell.Value != null)
            {
                sFilename = cell.Value.ToString();
            }
            sVzeichnis = GetFolder(sFilename, ref sDatei);

            this.openFileDialog1.InitialDirectory = sVzeichnis;
            this.openFileDialog1.FileName = sDatei;
            this.openFileDialog1.CheckFileExists = true;
            // The dialog result is not checked; the cell changes only when the resulting FileName
            // names an existing file.
            this.openFileDialog1.ShowDialog(this);

            string sFinDatei = this.openFileDialog1.FileName.ToLower();
            // The path is lowercased, and the cell gets the value UIGlobalVars.SplitFile returns
            // for it.
            if (sFinDatei.Length > 0 && File.Exists(sFinDatei))
            {
                cell.Value = UIGlobalVars.SplitFile(sFinDatei, ref sVzeichnis, ref sLW);
            }
        }

        /// <summary>
        /// Starts the external text program 32sttext.exe from ExePath for the file named in the
        /// current row's file column.
        /// </summary>
        private void btnFileEdit_Click(object sender, EventArgs e)
        {
            string sBenutzerProgramm = Path.Combine(RA.ExePath, "32sttext.exe");
            string sCompareFile = _comfo.Filename;
            DataGridViewCell cell = Grid.CurrentRow.Cells[_comfo.TextCol - 1];
            if (cell != null && cell.Value != null)
            {
                string sXFile = _comfo.GetFilePath(cell.Value.ToString());
                // The argument is the list file name, a '*', the path from _comfo.GetFilePath and
                // a fixed padded suffix, all in one string.
                System.Diagnostics.Process.Start(sBenutzerProgramm, sCompareFile + "*" + sXFile + "        00000000");
            }
        }

        /// <summary>
        /// Keeps the selected text so the selection can be found again after rows change position.
        /// </summary>
        private void cmbVorschlag_SelectedIndexChanged(object sender, EventArgs e)
        {
            _oldDefaultValue = cmbVorschlag.Text;
        }

        /// <summary>
        /// Used when the grid is empty, where appending is the only way to add a row; focus moves
        /// to the grid for typing.
        /// </summary>
        private void btnNeu2_Click(object sender, EventArgs e)
        {
            mnuAnhaengen_Click(this, new EventArgs());
            this.Grid.Focus();
        }

        /// <summary>
        /// Keeps the file buttons panel level with the current row while scrolling.
        /// </summary>
        private void Grid_Scroll(object sender, ScrollEventArgs e)
        {
            if (pnlFileControl.Visible)
            {
                Rectangle cellRect = Grid.GetCellDisplayRectangle(Grid.CurrentCell.ColumnIndex, Grid.CurrentCell.RowIndex, false);

                int topP = cellRect.Top;
                // A cell scrolled out of view gets an empty display rectangle with Top 0, so the
                // panel is hidden instead of being placed above the grid.
                if (topP <= 0)
                {
                    pnlFileControl.Visible = false;
                }
                else
                {
                    // Panel and grid share the frame, so adding Grid.Top turns the row position in
                    // the grid into frame coordinates.
                    pnlFileControl.Top = topP + Grid.Top - 2;
                }
            }
        }

        /// <summary>
        /// Leaving the form or sorting the grid hides the panel, because its position no longer
        /// matches the current row.
        /// </summary>
        private void frmComfoEdit_Leave(object sender, EventArgs e)
        {
            pnlFileControl.Hide();
        }

        private void Grid_Sorted(object sender, EventArgs e)
        {
            pnlFileControl.Hide();
        }

        /// <summary>
        /// Runs only after Load has set up the column kinds and only for data rows, not headers.
        /// </summary>
        private void Grid_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (enColType != null && enColType.Length > 0)
            {
                if (e.RowIndex >= 0)
                {
                    // The panel follows any entered cell's row, in every column, whenever the list
                    // has a file column.
                    if (addFileButtons)
                    {
                        pnlFileControl.Top = Grid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false).Top + Grid.Top - 2;
                        pnlFileControl.Visible = true;
                    }

                    switch (enColType[e.ColumnIndex])
                    {
                        case enumColType.File:
                            break;
                        case enumColType.Color:
                            // Color cells go straight into edit mode so the color editor opens
                            // when the cell is entered.
                            Grid.BeginEdit(true);
                            break;
                    }
                }
            }
        }

    }
}
