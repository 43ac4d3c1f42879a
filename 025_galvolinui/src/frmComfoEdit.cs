/*
 * Lets the user edit the rows of an XPComfoBase selection list in a grid and write them back. The
 * caller assigns _comfo before the form loads. Load then sets up typed columns (plain text,
 * read-only file column, color column) and per-column length, character and attribute rules, and
 * copies the items into the grid. Toolbar and mouse handlers insert, append, delete and drag rows
 * through the shared iAction/iEditRow state, which ResetAction clears and which drops a new row
 * left empty. cmbVorschlag mirrors the first column so one row can be picked as default. OK calls
 * SaveData, which stores the flags in the format mask, rebuilds _comfo.Items and writes the list
 * file.
 */
using Selvolio.Central;
using galvolin.common.contracts;
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace galvolin.ui
{

    public partial class frmComfoEdit : XPForm
    {
        /// <summary>
        /// Per-column kind chosen in Load. Text is the enum default, so any column not marked
        /// otherwise stays a plain editable text column.
        /// </summary>
        private enum enumColType
        {
            Text,
            File,
            Color
        }

        private const string S_MENUE_Aufklappen = "Automatisch aufklappen";
        private const string S_MENUE_Ziffernwahl = "Ziffernwahl";

        /// <summary>
        /// List being edited. The caller sets it before the form is shown; with null, Load skips
        /// all grid setup.
        /// </summary>
        internal XPComfoBase _comfo;
        /// <summary>
        /// Index of the row being inserted, appended or dragged, or -1 when there is none.
        /// ResetAction reads it to drop an empty new row.
        /// </summary>
        private int iEditRow = -1;
        /// <summary>
        /// Sum of all ArrWidth entries, used as the divisor for proportional column widths. Zero
        /// means equal widths are used instead.
        /// </summary>
        private int iGesamtBreite = 0;
        private enumAction iAction = enumAction.Nothing;
        /// <summary>
        /// Maximum input length per column, filled from _sMaxLength. Text columns with no value get
        /// 255.
        /// </summary>
        private int[] iMaxLenth = null;
        private string sSources = "";
        /// <summary>
        /// Allowed characters per column, expanded by ParseValidChar. An empty string means
        /// Grid_KeyDownEx does not filter that column.
        /// </summary>
        private string[] arr_sValidChars = null;
        /// <summary>
        /// Search folders and extensions for the file column. Only indexes 0 to 2 are filled and
        /// read.
        /// </summary>
        private string[] arr_sDir = new string[4];
        private string[] arr_sExt = new string[4];
        private enumColType[] enColType = null;
        /// <summary>
        /// True when the list has a text column, so the file select/edit panel follows the current
        /// row.
        /// </summary>
        private bool _addFileButtons = false;
        /// <summary>
        /// Starts as restricted and is replaced in the constructor from the caller's permission.
        /// </summary>
        bool _activeUserForbidden = true;
        /// <summary>
        /// Caller's ShowAllData value, saved in Load and restored in FormClosing.
        /// </summary>
        bool _showAllData = false;
        /// <summary>Damit man alte Auswahlen wieder finden kann</summary>
        string _oldDefaultValue = "";

        /// <summary>
        /// Stores the inverted permission before building the controls. An exception is logged, not
        /// rethrown, so the form may come up partly built.
        /// </summary>
        public frmComfoEdit(bool activeUserMayDoThat)
        {
            try
            {
                _activeUserForbidden = !activeUserMayDoThat;
                InitializeComponent();
                // xpToolBar1 exists only after InitializeComponent, so this setting has to follow
                // it.
                this.xpToolBar1.DochMitIcons = true;
            }
            catch (Exception exc)
            {
                Logger.AppendEx(exc);
            }
        }

        /// <summary>
        /// Cancel closes with DialogResult.Abort and never calls SaveData, so grid edits are
        /// discarded.
        /// </summary>
        private void xpsAbschluss1_ButtonAbbruchClick(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Abort;
            this.Close();
        }

        private void frmComfoEdit_Load(object sender, EventArgs e)
        {
            try
            {
                // When UIGlobalVars.parameter_137_p is set, the form opens maximized with
                // minimize/maximize buttons and rows twice the template height.
                if (UIGlobalVars.parameter_137_p)
                {
                    WindowState = FormWindowState.Maximized;
                    xpsAbschluss1.ButtonMinimizeVisible = true;
                    xpsAbschluss1.ButtonMaximizeVisible = true;
                    Grid.RowTemplate.Height *= 2;
                    btnNeu.DropDownItems.Add("\n\n").Visible = false;
                }
                Grid.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F);
                if (_comfo != null)
                {
                    // ShowAllData is forced on so _comfo.Items supplies every entry for editing.
                    // The previous value is restored on closing.
                    _showAllData = _comfo.ShowAllData;
                    _comfo.ShowAllData = true;

                    Text = "Auswahlliste bearbeiten";
                    xpFrame1.Text = this._comfo._sName;

                    Grid.Columns.Clear();
                    int iPos;
                    // Column captions come as one '#'-separated string; a missing or empty entry
                    // gives an empty header below.
                    string[] arr = _comfo._sColCaptions.Split(new char[] { '#' });
                    enColType = new enumColType[_comfo._iCols];
                    _addFileButtons = false;
                    for (iPos = 0; iPos < _comfo._iCols; iPos++)
                    {
                        // _iTextCol is 1-based. A text column with width 0 would be hidden, so it
                        // gets a width: the second column copies the first column's width, any
                        // other gets 150.
                        if ((_comfo._iTextCol == (iPos + 1)) && _comfo.ArrWidth[iPos] == 0)
                        {
                            if (iPos == 1) //wir setzen zwingend die gleiche Spaltenbreite wie für den Code 
                                _comfo.ArrWidth[iPos] = _comfo.ArrWidth[0];
                            else
                                _comfo.ArrWidth[iPos] = 150;
                        }
                        iGesamtBreite += _comfo.ArrWidth[iPos];
                    }
                    // The text column (1-based) is marked File, making it read-only in the grid,
                    // and turns on the file buttons.
                    iPos = this._comfo._iTextCol;
                    if (iPos != 0)
                    {
                        enColType[iPos - 1] = enumColType.File;
                        if (iPos == this._comfo._iTextCol)
                            _addFileButtons = true;
                    }
                    // The color column, also 1-based, gets a ColorColumn. If it equals the text
                    // column, Color overrides File.
                    iPos = this._comfo._iColorCol;
                    if (iPos != 0)
                    {
                        enColType[iPos - 1] = enumColType.Color;
                    }

                    // $Pool and $Dat placeholders in the three search paths are expanded through
                    // PreparePath.
                    arr_sDir[0] = PreparePath(_comfo._sSearch);
                    arr_sDir[1] = PreparePath(_comfo._sSearch2);
                    arr_sDir[2] = PreparePath(_comfo._sSearch3);
                    arr_sExt[0] = this._comfo._sExt;
                    arr_sExt[1] = this._comfo._sExt2;
                    arr_sExt[2] = this._comfo._sExt3;

                    // Spalten anlegen
                    for (iPos = 0; (iPos < this._comfo._iCols); iPos++)
                    {
                        DataGridViewColumn col;
                        switch (enColType[iPos])
                        {
                            case enumColType.File:
                                col = new DataGridViewTextBoxColumn { ReadOnly = true };
                                break;
                            case enumColType.Color:
                                col = new ColorColumn();
                                break;
                            default:
                                col = new DataGridViewTextBoxColumn();
                                break;
                        }
                        if (iPos < arr.Count() && arr[iPos].Length > 0)
                            col.HeaderText = arr[iPos];
                        else
                            col.HeaderText = "";
                        Grid.Columns.Add(col);
                        // A width of 0 hides the column. Visible widths are shares of the grid
                        // width less 20. Example: grid 733 wide gives 713; widths 50 and 150
                        // (total 200) give 713*50/200 = 178 and 713*150/200 = 534 by integer
                        // division.
                        if (_comfo.ArrWidth[iPos] == 0)
                            Grid.Columns[iPos].Visible = false;
                        if (iGesamtBreite == 0)
                            Grid.Columns[iPos].Width = (Grid.Width - 20) / _comfo._iCols;
                        else
                            Grid.Columns[iPos].Width = ((Grid.Width - 20) * _comfo.ArrWidth[iPos]) / iGesamtBreite;
                        // Minimum width equals the start width, so neither the user nor
                        // Grid_Resize can make a column narrower than it loaded.
                        Grid.Columns[iPos].MinimumWidth = Grid.Columns[iPos].Width;
                    }

                    Grid.Rows.Clear();
                    // User-defined lists keep their data in _sMaskenDataUserdef. A temporary
                    // XPComfoBase with the BuildUserdefComfo mask reads it, and its items fill the
                    // grid instead of _comfo.Items.
                    if (this._comfo._sMaskenDataUserdef.Length > 0)
                    {
                        var udcomfo = new XPComfoBase
                        {
                            Maske = XPMasken.BuildUserdefComfo,
                            _sMaskenDataUserdef = this._comfo._sMaskenDataUserdef
                        };
                        udcomfo.readUserData();
                        foreach (XPComfoItem item in udcomfo.Items)
                        {
                            Grid.Rows.Add(item.Cells);
                        }
                    }
                    else
                    {

                        foreach (XPComfoItem item in _comfo.Items)
                        {
                            Grid.Rows.Add(item.Cells);
                        }
                    }
                    // With rows present, the drop-down Neu (insert at current position or append)
                    // is shown. With an empty grid, only the plain Neu button, which appends, is
                    // shown.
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

                    // Fills the suggestion box from the first column. The default index from the
                    // format mask is applied further below.
                    this.recreateCmbVorschlagItems(this._oldDefaultValue);

                    toolAutomatischAufklappen.Checked = _comfo._bAutomAufklappen;
                    toolZiffernwahl.Checked = _comfo._withNumSelect;
                    ResetAction();
                    // Without permission, or for a no-edit list, every editing control is disabled
                    // and the grid is read-only.
                    if (_activeUserForbidden || _comfo._noEdit)
                    {
                        btnNeu.Enabled = false;
                        btnLoeschen.Enabled = false;
                        btnVerschieben.Enabled = false;
                        toolAutomatischAufklappen.Enabled = false;
                        toolZiffernwahl.Enabled = false;
                        Grid.ReadOnly = true;
                        toolAutomatischAufklappen.Enabled = false;
                        toolZiffernwahl.Enabled = false;
                    }
                    if (_activeUserForbidden || _comfo._noMove)
                        btnVerschieben.Enabled = false;
                    // Inserting at the current position is blocked when any column attribute holds
                    // NUMAUTOINCR. Only append and Enter on the last row call set_autonum_value.
                    if (_activeUserForbidden || _comfo._noInsert || _comfo._sColAttrib.ToUpper().Contains("NUMAUTOINCR"))
                        mnuAktuellePosition.Enabled = false;

                    string sLine;

                    //Lenght und Zeichenvorgaben
                    sLine = _comfo._sMaxLength;
                    {
                        // VS holds one '#' per column. Appending it before a split gives at least
                        // one entry per column. Example: three columns and "a-z" give "a-z###",
                        // split into "a-z","","","".
                        int iCols;
                        string[] arrStr;
                        string VS = "";

                        arrStr = sLine.Split(new char[] { '#' });
                        iCols = this._comfo._iCols;
                        for (iPos = 0; (iPos < iCols); iPos++)
                        {
                            VS += "#";
                        }

                        iMaxLenth = new int[iCols];
                        // Entries from _sMaxLength fill iMaxLenth by position. Empty entries stay
                        // 0 and become 255 for text columns below.
                        for (iPos = 0; (iPos < arrStr.Count()); iPos++)
                        {
                            if (!string.IsNullOrEmpty(arrStr[iPos]))
                                iMaxLenth[iPos] = int.Parse(arrStr[iPos]);
                        }

                        sLine = _comfo._sValidChars + VS;
                        arr_sValidChars = sLine.Split(new char[] { '#' });
                        for (iPos = 0; (iPos < arr_sValidChars.Count()); iPos++)
                        {
                            // Each column's rule string (ranges, ASC codes, literals) becomes the
                            // flat set of allowed characters.
                            arr_sValidChars[iPos] = ParseValidChar(arr_sValidChars[iPos]);
                        }

                        sLine = _comfo._sColAttrib + VS;
                        arrStr = sLine.Split(new char[] { '#' });
                        for (iPos = 0; (iPos < iCols); iPos++)
                        {
                            // An attribute containing LOCKED makes the column read-only. Only
                            // plain text columns also get a MaxInputLength.
                            switch (enColType[iPos])
                            {
                                case enumColType.File:
                                    DataGridViewTextBoxColumn col = (DataGridViewTextBoxColumn)Grid.Columns[iPos];
                                    if (arrStr[iPos].ToUpper().Contains("LOCKED"))
                                        col.ReadOnly = true;
                                    break;
                                case enumColType.Color:
                                    ColorColumn chcol = (ColorColumn)Grid.Columns[iPos];
                                    if (arrStr[iPos].ToUpper().Contains("LOCKED"))
                                        chcol.ReadOnly = true;
                                    break;
                                default:
                                    if (iMaxLenth[iPos] < 1)
                                        iMaxLenth[iPos] = 255;
                                    DataGridViewTextBoxColumn txtcol = (DataGridViewTextBoxColumn)Grid.Columns[iPos];
                                    if (arrStr[iPos].ToUpper().Contains("LOCKED"))
                                        txtcol.ReadOnly = true;
                                    txtcol.MaxInputLength = iMaxLenth[iPos];
                                    break;
                            }

                            //NumAutoIncr?
                            if (arrStr[iPos].ToUpper().Contains("NUMAUTOINCR"))
                            {
                                // NUMAUTOINCR attributes are comma-separated. Example
                                // "NUMAUTOINCR,1-999,FORMAT=000": the Tag becomes "1-999" and the
                                // column format "000", with Substring(7) dropping the 7-character
                                // "FORMAT=" prefix.
                                string[] attributes = arrStr[iPos].Split(new char[] { ',' });
                                if (attributes[0].ToUpper().Contains("NUMAUTOINCR"))
                                    this.Grid.Columns[iPos].Tag = attributes[1].Trim();
                                for (int i = 2; i < attributes.Length; i++)
                                {
                                    if (attributes[i].ToUpper().Contains("FORMAT="))
                                        this.Grid.Columns[iPos].DefaultCellStyle.Format = attributes[i].Substring(7);
                                }
                            }
                        }
                        if (this._comfo._noDel)
                            btnLoeschen.Enabled = false;

                        // Default= in the format mask is the 1-based suggestion index. Example:
                        // Default=3 selects the third item; Default=0 sets SelectedIndex -1, so
                        // nothing is selected.
                        var defaultValue = XPComfoBase.getIntFormatValues("Default=", this._comfo._sFormatMaske);

                        if (defaultValue >= -1 && this.cmbVorschlag.Items != null && defaultValue <= this.cmbVorschlag.Items.Count)
                            this.cmbVorschlag.SelectedIndex = defaultValue - 1;

                        sSources = this._comfo._sSource;
                        // An empty grid has no current row to insert before, so only appending
                        // stays possible.
                        if (Grid.RowCount == 0)
                            mnuAktuellePosition.Enabled = false;
                    }
                }

                // F1 opens the fixed topic id in the help file under RA.HelpPath.
                helpProvider1.HelpNamespace = Path.Combine(RA.HelpPath, "hd-h.chm");
                helpProvider1.SetHelpKeyword(this, "7000");
                helpProvider1.SetHelpNavigator(this, HelpNavigator.TopicId);
                helpProvider1.SetShowHelp(this, true);
            }
            catch (Exception exc)
            {
                Logger.AppendEx(exc);
            }
        }

        /// <summary>
        /// Reapplies the proportional widths from Load whenever the grid resizes. It is skipped
        /// when all widths are zero, since iGesamtBreite is the divisor.
        /// </summary>
        private void Grid_Resize(object sender, EventArgs e)
        {
            if (_comfo != null && iGesamtBreite > 0)
            {
                for (int iCol = 0; (iCol < _comfo._iCols); iCol++)
                {
                    Grid.Columns[iCol].Width = ((Grid.Width - 20) * _comfo.ArrWidth[iCol]) / iGesamtBreite;
                }
            }
        }

        /// <summary>
        /// SaveData runs before the dialog closes, so the caller sees the updated _comfo when
        /// DialogResult is OK.
        /// </summary>
        private void xpsAbschluss1_ButtonOKClick(object sender, EventArgs e)
        {
            SaveData();
            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Inserts a blank row above the current one and marks it as iEditRow. If it stays empty,
        /// the next ResetAction removes it.
        /// </summary>
        private void mnuAktuellePosition_Click(object sender, EventArgs e)
        {
            if (Grid.RowCount > 0 && Grid.CurrentRow != null)
            {
                int iRow = Grid.CurrentRow.Index;
                if (Grid.RowCount > iRow)
                {
                    // Ends any pending action first, so an earlier empty new row is removed before
                    // this insert.
                    ResetAction();
                    iAction = enumAction.InsertCurrentPos;
                    Grid.Rows.Insert(iRow);
                    iEditRow = iRow;
                    Grid.FirstDisplayedScrollingRowIndex = iEditRow;
                    if (Grid.RowCount > iRow + 1)
                        Grid.Rows[iRow + 1].Selected = false;
                    Grid.Rows[iRow].Selected = true;
                    try { Grid.Rows[iRow].Cells[0].Selected = true; } catch { }
                }
            }
            // The suggestion list is rebuilt after every row change so that item i matches grid
            // row i. The old choice is found again by its text.
            this.recreateCmbVorschlagItems(this._oldDefaultValue);
        }

        /// <summary>
        /// Appends a blank row at the end, scrolls to it, selects it and fills an automatic number
        /// if column 0 has one. Errors are swallowed.
        /// </summary>
        private void mnuAnhaengen_Click(object sender, EventArgs e)
        {
            try
            {
                int iRow = 0;
                if (Grid.CurrentRow != null)
                    iRow = Grid.CurrentRow.Index;
                ResetAction();
                iAction = enumAction.Append;
                Grid.Rows.Add();
                Grid.FirstDisplayedScrollingRowIndex = Grid.Rows.Count - 1;
                iEditRow = Grid.Rows.Count - 1;
                Grid.Rows[iRow].Selected = false;
                Grid.Rows[iEditRow].Selected = true;
                mnuAktuellePosition.Enabled = true; //es wurde theoretisch was gemacht
                set_autonum_value();

            }
            catch { }
            this.recreateCmbVorschlagItems(this._oldDefaultValue);
        }

        /// <summary>
        /// Fills column 0 of iEditRow from the "min-max" range in column 0's Tag. It scans all rows
        /// for the largest integer and uses that value + 1 while it is at least min and below max,
        /// otherwise min. Example "1-99" with "5" and "12" gives "13"; with no numeric values the
        /// start of -999999 is below min, giving "1"; "99" wraps to "1".
        /// </summary>
        private void set_autonum_value()
        {
            try
            {
                string tmp = this.Grid.Columns[0].Tag as string;
                if (!string.IsNullOrEmpty(tmp))
                {
                    var parms = tmp.Split(new char[] { '-' });
                    if (parms.Length == 2)
                    {
                        int minValue = int.Parse(parms[0].Trim());
                        int maxValue = int.Parse(parms[1].Trim());

                        int maxIntValue = -999999;
                        foreach (DataGridViewRow row in this.Grid.Rows)
                        {
                            if (row.Cells[0].Value != null)
                            {
                                var intVal = -99999;
                                try
                                {
                                    if (int.TryParse(row.Cells[0].Value as string, out intVal))
                                    {
                                        if (intVal > maxIntValue)
                                            maxIntValue = intVal;
                                    }
                                }
                                catch { }
                            }
                        }
                        if (maxIntValue >= minValue && maxIntValue < maxValue)
                            this.Grid.Rows[this.iEditRow].Cells[0].Value = (maxIntValue + 1).ToString();
                        else
                            this.Grid.Rows[this.iEditRow].Cells[0].Value = minValue.ToString();
                    }
                }
                // The first cell of the new row is selected even when no automatic number applies.
                this.Grid.Rows[this.iEditRow].Cells[0].Selected = true;

            }
            catch
            {
            }
        }

        /// <summary>
        /// Move mode only sets the cursor. The drag starts on the next left press
        /// (Grid_CellMouseDown) and ends on release (Grid_CellMouseUp).
        /// </summary>
        private void btnVerschieben_Click(object sender, EventArgs e)
        {
            ResetAction();
            iAction = enumAction.Move;
            Grid.Cursor = System.Windows.Forms.Cursors.SizeNS;
        }

        /// <summary>
        /// Removes the current row only when the first selected cell is on it. A missing current
        /// row throws and is swallowed.
        /// </summary>
        private void btnLoeschen_Click(object sender, EventArgs e)
        {
            iAction = enumAction.Nothing;
            try
            {
                if (Grid.CurrentRow.Index == Grid.SelectedCells[0].RowIndex)
                {
                    Grid.Rows.Remove(Grid.CurrentRow);
                    // ResetAction also updates the delete button, which needs more than one row
                    // left.
                    ResetAction();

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
            this.recreateCmbVorschlagItems(this._oldDefaultValue);
        }

        /// <summary>
        /// Toggling either option calls ResetAction, which redraws the checkbox images from the new
        /// Checked state.
        /// </summary>
        private void mnuAutomatischAufklappen_CheckedChanged(object sender, EventArgs e)
        {
            ResetAction();
        }

        private void mnuZiffernwahl_CheckedChanged(object sender, EventArgs e)
        {
            ResetAction();
        }

        /// <summary>
        /// Builds the list file text: first the format mask line, then one tab-separated line per
        /// grid row. Toolbar flags are copied to _comfo first.
        /// </summary>
        private void SaveData()
        {
            string NL = Environment.NewLine;
            _comfo._bAutomAufklappen = toolAutomatischAufklappen.Checked;
            _comfo._withNumSelect = toolZiffernwahl.Checked;

            string sLine = "";
            // For normal lists the auto-open flag goes to the user's masken.ini as J/N, under the
            // section SplitFile returns for the list file name.
            if (_comfo._maske != XPMasken.BuildUserdefComfo)
            {


                string sFolder = "";
                string sDatei = "";

                string sMaske = UIGlobalVars.SplitFile(_comfo._sFilename, ref sFolder, ref sDatei);
                string sFlag;
                if (_comfo._bAutomAufklappen)
                    sFlag = "J";
                else
                    sFlag = "N";
                IniFile objMaskenIni = new IniFile(RA.DatPath + "\\benutzer\\" + RA.UserNumber + "\\masken.ini");
                objMaskenIni.Write(sMaske, "AutomatischAufklappen", sFlag);
            }
            else
            {
                sLine = _comfo._sFormatMaske;
                if (!sLine.EndsWith(";"))
                    sLine += ";";

                // User-defined lists keep the flag inside the format mask as AutoAuf=1 or 0.
                // SetValue removes the entry for 0.
                _comfo._sFormatMaske = this.SetValue(_comfo._sFormatMaske, "AutoAuf=", this._comfo._bAutomAufklappen ? "1" : "0");
            }
            // ZWahl is written as 1 or -1. Since -1 is non-zero, SetValue keeps the entry instead
            // of removing it.
            this._comfo._sFormatMaske = this.SetValue(this._comfo._sFormatMaske, "ZWahl=", this._comfo._withNumSelect ? "1" : "-1");
            if (this.cmbVorschlag.SelectedIndex >= -1)
            {
                this._oldDefaultValue = cmbVorschlag.Text;
                // Combo index is stored 1-based. No selection (-1) gives 0, and SetValue then
                // deletes the Default= entry.
                this._comfo._iDefaultIndex = this.cmbVorschlag.SelectedIndex + 1;
                var defaultIndex = this._comfo._iDefaultIndex;
                this._comfo._sFormatMaske = this.SetValue(this._comfo._sFormatMaske, "Default=", defaultIndex.ToString());
            }
            sLine = sLine + this._comfo._sFormatMaske + NL;


            if (_comfo != null)
            {
                // _comfo.Items is rebuilt from the grid in its current order, each item taking the
                // tab-joined text of one row.
                this._comfo.Items.Clear();
                for (int iRow = 0; iRow < Grid.Rows.Count; iRow++)
                {
                    sLine = sLine + GetRowText(iRow, '\t'.ToString()) + NL;
                    _comfo.Items.Add(new XPComfoItem(GetRowText(iRow, '\t'.ToString())));
                }
            }
            else
            {
                for (int iRow = 0; iRow < Grid.Rows.Count; iRow++)
                {
                    sLine = sLine + GetRowText(iRow, '\t'.ToString()) + NL;
                }
            }
            // Written in code page 1252 only when a complete file name is set. User-defined lists
            // also get the text in _sMaskenDataUserdef.
            if (_comfo._sFilenameComplete.Length > 0)
                File.WriteAllText(_comfo._sFilenameComplete, sLine, System.Text.Encoding.GetEncoding(1252));
            if (_comfo._maske == XPMasken.BuildUserdefComfo)
                _comfo._sMaskenDataUserdef = sLine;
        }

        /// <summary>
        /// Refreshes the checkbox images and delete button, then ends the pending action. Delete
        /// needs more than one row and no restriction, so the last row can't be deleted. With no
        /// pending action it returns early and leaves iEditRow unchanged.
        /// </summary>
        private void ResetAction()
        {
            try
            {
                toolAutomatischAufklappen.Image = toolAutomatischAufklappen.Checked ? ResUI.Check : ResUI.UnCheck;
                toolZiffernwahl.Image = toolZiffernwahl.Checked ? ResUI.Check : ResUI.UnCheck;
                if (Grid.Rows.Count > 1)
                {
                    if (_activeUserForbidden || _comfo._noEdit || _comfo._noDel)
                    {
                        btnLoeschen.Enabled = false;
                    }
                    else
                    {
                        btnLoeschen.Enabled = true;
                    }
                }
                else
                    btnLoeschen.Enabled = false;
                switch (iAction)
                {
                    case enumAction.Nothing:
                        return;
                    case enumAction.InsertCurrentPos:
                    case enumAction.Append:
                        // A new row whose cells join to an empty string with no separator is
                        // treated as abandoned and removed.
                        if (iEditRow > -1)
                        {
                            if (Grid.Rows[iEditRow].Cells.Count > 0)
                            {
                                string sText = GetRowText(iEditRow, "");
                                if (sText.Length == 0)
                                    Grid.Rows.RemoveAt(iEditRow);
                            }
                            iEditRow = -1;
                        }
                      break;
                    case enumAction.Move:
                    case enumAction.Moving:
                        // Both drag states restore the normal cursor that btnVerschieben replaced.
                        Grid.Cursor = System.Windows.Forms.Cursors.Default;
                        break;
                }
                iAction = enumAction.Nothing;
                iEditRow = -1;
            }
            catch(Exception exc)
            {
                Logger.AppendEx(exc);
            }
        }

        /// <summary>
        /// Adds one entry per grid row, "" for a null first cell, so combo and grid indexes match.
        /// _oldDefaultValue is cleared and set again only if some row's text equals oldVorschlag.
        /// With duplicates the last match stays selected.
        /// </summary>
        private void recreateCmbVorschlagItems(string oldVorschlag)
        {
            this.cmbVorschlag.Items.Clear();
            this._oldDefaultValue = "";
            for (int i = 0; i < this.Grid.Rows.Count; i++)
            {
                if (this.Grid.Rows[i].Cells[0].Value != null)
                {
                    string text = this.Grid.Rows[i].Cells[0].Value.ToString();
                    this.cmbVorschlag.Items.Add(text);
                    if (text == oldVorschlag)
                    {
                        this._oldDefaultValue = oldVorschlag;
                        this.cmbVorschlag.SelectedIndex = i;
                    }
                }
                else
                {
                    this.cmbVorschlag.Items.Add("");
                }
            }
        }

        /// <summary>
        /// Replaces, adds or removes "item=value;" in a ';'-separated string, with value 0 meaning
        /// remove. Example "ZWahl=1;Default=2;", "Default=", "3": iPos 8+8=16, ';' at 17 gives
        /// iPos2 2, result "ZWahl=1;Default=3;". With "0", iPos stays 8, iPos2 is 10, result
        /// "ZWahl=1;".
        /// </summary>
        private string SetValue(string sLine, string sItem, string sValue)
        {
            string sRes = "";
            int iPos = sLine.IndexOf(sItem);
            if ((iPos > -1))
            {
                if (Int32.Parse(sValue) != 0)
                    iPos += sItem.Length;
                // With no ';' after the entry, iPos2 stays -1 and everything after the prefix is
                // dropped.
                int iPos2 = sLine.IndexOf(";", iPos);
                if ((iPos2 >= 0))
                {
                    iPos2 = (iPos2 - iPos);
                    iPos2++;
                }
                string sAnfang = sLine.Substring(0,iPos);
                if (((sLine.Length - (iPos + iPos2)) > 0) && (iPos2 > -1))
                {
                    sRes = sLine.Substring(iPos + iPos2);
                }
                if (Int32.Parse(sValue) != 0)
                    return sAnfang + sValue + ";" + sRes;
                else
                    return sAnfang + sRes;
            }
            else if (Int32.Parse(sValue) != 0)
            {
                // A new entry is appended after a ';' separator; an empty string gets no
                // separator. No trailing ';' is added.
                if (sLine.Length == 0 || sLine.Substring(sLine.Length - 1, 1) == ";")
                {
                    return sLine + sItem + sValue;
                }
                else
                {
                    return sLine + ";" + sItem + sValue;
                }
            }
            else
            {
                return sLine;
            }
        }

        /// <summary>
        /// Expands the $Pool and $Dat placeholders to RA.PoolPath and RA.DatPath.
        /// </summary>
        private string PreparePath(string sPath)
        {
            string sRes = sPath.Replace("$Pool", RA.PoolPath);
            return sRes.Replace("$Dat", RA.DatPath);
        }

        /// <summary>
        /// Comma-separated rules become a character string. "x-y" adds every character from x up to
        /// y, "ASC(n)" adds the single char with code n, and anything else is added literally.
        /// Example "0-3,x" gives "0123x". The appended comma only adds an empty last entry.
        /// </summary>
        private string ParseValidChar(string sVorgabe)
        {
            // Zwingende Zeichen extrahieren
            string sRes = "";
            if (sVorgabe.Length > 0)
            {
                string sResAbschnitt;
                string[] arrVorgabe = (sVorgabe + ",").Split(',');
                for (int i = 0; i < arrVorgabe.Count(); i++)
                {
                    if (arrVorgabe[i].IndexOf("-") > 0)
                    {
                        // Zeichenvorgabe a-z / ABC-Z / A-9
                        char[] arrSub = arrVorgabe[i].ToCharArray();
                        sResAbschnitt = arrSub[0].ToString();
                        // Only the characters before and after the '-' count. Characters after the
                        // third are ignored.
                        while (arrSub[0] != arrSub[2])
                        {
                            arrSub[0]++;
                            sResAbschnitt += arrSub[0].ToString();
                        }
                        sRes += sResAbschnitt;
                    }
                    else if (arrVorgabe[i].IndexOf("ASC(") == 0)
                    {
                        // Asciicode von ... bis .. , oder + resp. kein ende
                        sResAbschnitt = "";
                        if (arrVorgabe[i].IndexOf(")") > 4)
                            sResAbschnitt = arrVorgabe[i].Substring(4, arrVorgabe[i].IndexOf(")") - 4);
                        if (sResAbschnitt.Length > 0)
                            sRes += ((Char)(Int32.Parse(sResAbschnitt))).ToString();
                    }
                    else
                    {
                        sRes += arrVorgabe[i];
                    }
                }
            }
            return sRes;
        }

        /// <summary>
        /// Joins every cell of a row with sSeparator, with null as an empty field. A Color cell
        /// with alpha 255 becomes three 3-digit values in B, G, R order (R=1, G=2, B=3 gives
        /// "003002001"); other colors give an empty field.
        /// </summary>
        private string GetRowText(int iRow, string sSeparator)
        {
            string sRes = "";

            for (int iCol = 0; iCol < Grid.Rows[iRow].Cells.Count; iCol++)
            {
                if (iCol > 0)
                    sRes += sSeparator;

                if (Grid.Rows[iRow].Cells[iCol].Value != null)
                {
                    if (Grid.Rows[iRow].Cells[iCol].Value.GetType() == typeof(System.Drawing.Color))
                    {
                        var clr = (System.Drawing.Color)Grid.Rows[iRow].Cells[iCol].Value;
                        if (clr.A == 255)
                            sRes += clr.B.ToString("000") + clr.G.ToString("000") + clr.R.ToString("000");
                    }
                    else
                        sRes += Grid.Rows[iRow].Cells[iCol].Value.ToString();
                }
                else
                    sRes += "";
            }
            return sRes;
        }

        /// <summary>
        /// In Move mode a left press on a data row (not the header, index -1) records it as the
        /// source and starts Moving.
        /// </summary>
        private void Grid_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                switch (iAction)
                {
                    case enumAction.Move:
                        if (e.RowIndex >= 0)
                        {
                            iAction = enumAction.Moving;
                            iEditRow = e.RowIndex;
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Moves the source row by removing it and reinserting its tab-split text at the target
        /// index, which refers to the shortened list. Example: rows A B C D E, dragging B onto D
        /// gives A C D B E. Released over the header, the target becomes row 0.
        /// </summary>
        private void Grid_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                switch (iAction)
                {
                    case enumAction.Moving:
                        int ziel = e.RowIndex;
                        if (ziel < 0)
                            ziel = 0;
                        if (ziel != iEditRow && iEditRow >= 0)
                        {
                            string sText = GetRowText(iEditRow, '\t'.ToString());
                            Grid.Rows.RemoveAt(iEditRow);
                            // Cells are reinserted as the strings GetRowText produced, so a color
                            // value comes back in its encoded text form.
                            Grid.Rows.Insert(ziel, sText.Split('\t'));
                            Grid.Rows[ziel].Selected = true;
                        }
                        ResetAction();
                        this.recreateCmbVorschlagItems(this._oldDefaultValue);
                        break;
                }
            }
        }

        /// <summary>
        /// While dragging, the row under the pointer is highlighted and the current row unselected,
        /// to show the drop target.
        /// </summary>
        private void Grid_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            switch (iAction)
            {
                case enumAction.Moving:
                    int ziel = e.RowIndex;
                    if (ziel < 0)
                        ziel = 0;
                    if (Grid.CurrentRow != null)
                    {
                        if (ziel != Grid.CurrentRow.Index)
                        {
                            Grid.Rows[Grid.CurrentRow.Index].Selected = false;
                            Grid.Rows[ziel].Selected = true;
                        }
                    }
                    else
                        Grid.Rows[ziel].Selected = true;
                    break;
            }
        }

        /// <summary>
        /// Enter, or Tab in the last column, on the last row adds a new row when editing is
        /// allowed. Other keys above 17 are checked against the column's allowed characters and
        /// swallowed if not listed.
        /// </summary>
        private void Grid_KeyDownEx(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (Grid.CurrentCell == null)
                return;

            if (Grid.CurrentCell.RowIndex == Grid.RowCount - 1 && !_activeUserForbidden && !_comfo._noEdit)
            {
                if (e.KeyValue == 13 ||
                    (e.KeyValue == 9 && Grid.CurrentCell.ColumnIndex == Grid.ColumnCount - 1))
                {
                    // Wenn Enter auf letzte Zeile, dann autom. neue erstellen
                    Grid.Rows[Grid.RowCount - 1].Selected = false;
                    // The row is added by raising RowCount. iAction is not set, so ResetAction
                    // will not remove it if it stays empty.
                    Grid.RowCount++;
                    iEditRow = Grid.RowCount - 1;
                    Grid.FirstDisplayedScrollingRowIndex = iEditRow;
                    this.set_autonum_value();
                    Grid.CurrentCell = Grid[0, iEditRow]; // immer zuerst Spalte 1
                    e.Handled = true;
                    return;
                }
            }
            // Virtual key codes are mapped to characters: numpad digits 96–105 become 48–57 ("7"
            // is 103 → 55 → '7'), numpad decimal 110 becomes 188, and codes above 150 lose 144
            // (188 → ',', 190 → '.'). Letter keys give their uppercase character.
            if (e.KeyValue > 17 && arr_sValidChars[Grid.CurrentCell.ColumnIndex].Length > 0)
            {
                int i = e.KeyValue;
                if (i == 110) // Punkt des Hilfstaste
                    i = 188;
                else if (i >= 96 && i <= 105) // Zahlen des Hilfstaste
                    i -= 48;
                if (i > 150) // Sonderzeichen windows-kompatibel machen
                    i -= 144;
                string sZeichen = ((Char)(i)).ToString();
                if (arr_sValidChars[Grid.CurrentCell.ColumnIndex].IndexOf(sZeichen) < 0)
                    e.Handled = true;
            }
        }

        /// <summary>
        /// Returns the path up to and including its last backslash, e.g. "C:\a\b*.rtf" gives
        /// "C:\a\". A path without one is returned unchanged.
        /// </summary>
        private string GetNurDir(string sFolder)
        {
            if (sFolder.LastIndexOf("\\") > 0)
                return sFolder.Substring(0, sFolder.LastIndexOf("\\") + 1);
            else
                return sFolder;
        }

        /// <summary>
        /// Returns the part from the last dot, e.g. "x.rtf" gives ".rtf". A dot at position 0
        /// leaves ".rtf" unchanged.
        /// </summary>
        private string GetNurExt(string sExt)
        {
            if (sExt.LastIndexOf(".") > 0)
                return sExt.Substring(sExt.LastIndexOf("."));
            else
                return sExt;
        }

        /// <summary>
        /// Looks for sFilename with each of the three extensions in each of the three search
        /// folders. The first existing file sets sDatei and returns its folder. For "..." or no
        /// match it returns the first folder and leaves sDatei empty.
        /// </summary>
        private string GetFolder(string sFilename, ref string sDatei)
        {
            sDatei = "";
            if (sFilename != "...")
            {
                string sTemp;
                for (int iSearchDir = 0; iSearchDir < 3; iSearchDir++)
                {
                    if (arr_sDir[iSearchDir].Length > 0)
                    {
                        for (int i = 0; i < 3; i++)
                        {
                            if (arr_sExt[i].Length > 0)
                            {
                                sTemp = GetNurDir(arr_sDir[iSearchDir]) + sFilename + GetNurExt(arr_sExt[i]);
                                if (System.IO.File.Exists(sTemp))
                                {
                                    sDatei = sFilename + GetNurExt(arr_sExt[i]);
                                    return GetNurDir(arr_sDir[iSearchDir]);
                                }
                            }
                        }
                    }
                }
            }
            return GetNurDir(arr_sDir[0]);
        }

        /// <summary>
        /// Builds the OpenFileDialog filter. The name pattern is the part of the first search path
        /// after its last backslash, without a trailing dot and with "??" as "*". Example
        /// "C:\t\AB??." with ".rtf" gives "RTF-Texte (AB*.rtf)|AB*.rtf".
        /// </summary>
        private string GetFilter()
        {
            string sRes = "";
            string sFile = "*";
            if (arr_sDir[0].Length > 0 && arr_sDir[0].LastIndexOf("\\") > 0)
            {
                sFile = arr_sDir[0].Substring(arr_sDir[0].LastIndexOf("\\") + 1);
                if (sFile.Substring(sFile.Length - 1) == ".")
                    sFile = sFile.Substring(0, sFile.Length - 1);
            }
            sFile = sFile.Replace("??", "*");
            for (int i = 0; i < 3; i++)
            {
                if (arr_sExt[i].Length > 0)
                {
                    switch (arr_sExt[i].ToLower())
                    {
                        case ".rtf":
                            if (sRes.Length > 0)
                                sRes += "|";
                            sRes += "RTF-Texte (" + sFile + ".rtf)|" + sFile + ".rtf";
                            break;
                        case ".txt":
                            if (sRes.Length > 0)
                                sRes += "|";
                            sRes += "DOS-Texte (" + sFile + ".txt)|" + sFile + ".txt";
                            break;
                        default:
                            if (sRes.Length > 0)
                                sRes += "|";
                            // Other extensions are named by their text without the leading dot,
                            // e.g. ".doc" gives "doc-Texte (…)".
                            sRes += arr_sExt[i].Substring(1) + "-Texte (" + sFile + arr_sExt[i] + ")|" + sFile + arr_sExt[i];
                            break;
                    }
                }
            }
            return sRes;
        }

        /// <summary>
        /// Opens the file dialog at the folder of the file named in the current row's text column.
        /// A chosen existing file is lowercased and stored in that cell as the name SplitFile
        /// returns.
        /// </summary>
        private void btnFileSelect_Click(object sender, EventArgs e)
        {
            string sFilename = "";
            string sFolder;
            string sDatei = "";
            openFileDialog1.Filter = GetFilter();
            string sCurFile = "";
            DataGridViewCell cell = Grid.CurrentRow.Cells[_comfo._iTextCol - 1];
            if (cell != null && cell.Value != null)
                sCurFile = cell.Value.ToString();
            sFolder = GetFolder(sCurFile, ref sFilename);
            openFileDialog1.InitialDirectory = sFolder;
            openFileDialog1.FileName = sFilename;
            openFileDialog1.CheckFileExists = true;
            openFileDialog1.ShowDialog(this);
            sCurFile = openFileDialog1.FileName.ToLower();
            if (sCurFile.Length > 0 && System.IO.File.Exists(sCurFile))
            {
                cell.Value = UIGlobalVars.SplitFile(sCurFile, ref sFolder, ref sDatei);
            }
        }

        /// <summary>
        /// Opens the current row's file in the external text editor, passing the list file name and
        /// resolved path as "mask*file" plus a fixed suffix. If the editor is absent from
        /// RA.ExePath, the call goes through the 32ra launcher with /XShellEx. Errors are
        /// swallowed.
        /// </summary>
        private void btnFileEdit_Click(object sender, EventArgs e)
        {
            try
            {
                DataGridViewCell cell = Grid.CurrentRow.Cells[_comfo._iTextCol - 1];
                if (cell != null && cell.Value != null)
                {

                    string h32sTextPath = Path.Combine(RA.ExePath, "32sttext.exe");
                    string sFile = _comfo.GetFilePath(cell.Value.ToString());
                    string sMaske = _comfo._sFilename;

                    if (File.Exists(h32sTextPath))
                        Process.Start(h32sTextPath, sMaske + "*" + sFile + "        00000000");
                    else
                    {
                        string h32raPath = Path.Combine(RA.ExeRaPath, "ra\\winexe\\rmx.32ra.exe");
                        Process.Start(h32raPath, "/XShellEx=" + h32sTextPath + " " + sMaske + "*" + sFile + "\"        00000000\"");
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Tracks the chosen text so recreateCmbVorschlagItems can reselect it after rows change.
        /// </summary>
        private void cmbVorschlag_SelectedIndexChanged(object sender, EventArgs e)
        {
            this._oldDefaultValue = this.cmbVorschlag.Text;

        }

        /// <summary>
        /// Used when the grid is empty; appends the first row and moves focus into the grid.
        /// </summary>
        private void btnNeu2_Click(object sender, System.EventArgs e)
        {
            this.mnuAnhaengen_Click(this, new EventArgs());
            this.Grid.Focus();
        }

        /// <summary>
        /// Keeps the file panel level with the current cell while scrolling, and hides it once that
        /// cell scrolls above the grid's top.
        /// </summary>
        private void Grid_Scroll(object sender, ScrollEventArgs e)
        {
            if (pnlFileControl.Visible)
            {
                int y = Grid.GetCellDisplayRectangle(Grid.CurrentCell.ColumnIndex, Grid.CurrentCell.RowIndex, false).Top;
                if (y <= 0)
                {
                    pnlFileControl.Visible = false;
                    return;
                }
                pnlFileControl.Top = y + Grid.Top - 2;
            }
        }

        private void frmComfoEdit_Leave(object sender, EventArgs e)
        {
            pnlFileControl.Hide();
        }

        /// <summary>
        /// Sorting moves rows away from the panel's position, so the panel is hidden until a cell
        /// is entered again.
        /// </summary>
        private void Grid_Sorted(object sender, EventArgs e)
        {
            pnlFileControl.Hide();
        }

        /// <summary>
        /// Shows the file panel beside the entered row whenever the list has a text column,
        /// whichever column was entered. A color cell opens its editor right away.
        /// </summary>
        private void Grid_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (enColType != null && enColType.Length > 0)
            {
                if (e.RowIndex >= 0)
                {
                    if (_addFileButtons)
                    {
                        pnlFileControl.Top = Grid.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false).Top + Grid.Top - 1;
                        pnlFileControl.Visible = true;
                        pnlFileControl.Height = Grid.RowTemplate.Height;
                    }
                    switch (enColType[e.ColumnIndex])
                    {
                        case enumColType.File:
                            break;
                        case enumColType.Color:
                            Grid.BeginEdit(true);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// Restores the ShowAllData value that Load replaced, whether the dialog was confirmed or
        /// cancelled.
        /// </summary>
        private void frmComfoEdit_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (_comfo != null)
                _comfo.ShowAllData = _showAllData;
        }

    }
}
