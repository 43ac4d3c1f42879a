/*
 * Shows the entries of an `XPComboItems` list in a grid so the user can edit them, and writes them
 * back when the dialog is confirmed. `frmComboEdit_Load` reads the list's format string to decide,
 * for each column, its type (text, file button or colour), width, maximum length, allowed
 * characters and lock state. It then fills the grid and the "Vorschlag" (suggestion) combo from
 * the items. The toolbar handlers and mouse handlers share `iAction` and `iEditRow`, and
 * `ResetAction` ends whichever insert, append or move is in progress. On OK, `SaveData` serialises
 * the format mask plus one tab-separated line per row to the list's file and to its attached
 * combo.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace galvolin.ui {
    public partial class frmComboEdit : Form
    {
        /// <summary>
        /// States of the row-editing workflow. `Move` means the move button was pressed and the
        /// next left press picks the row. `Moving` means a row has been picked and the next left
        /// release drops it.
        /// </summary>
        private enum enumAction
        {
            Nothing,
            Move,
            InsertCurrentPos,
            Append,
            Moving
        }

        /// <summary>
        /// How a column is rendered and edited: plain text box, button that opens a file dialog, or
        /// colour cell.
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
        /// Must be assigned before the form loads. When it is null, `frmComboEdit_Load` only sets
        /// up help, and `SaveData`, reached through OK, dereferences it.
        /// </summary>
        public XPComboItems cboItems;
        /// <summary>
        /// Sum of all configured column widths. Columns are sized in proportion to it. Zero means
        /// widths are split evenly, and `Grid_Resize` then leaves them alone.
        /// </summary>
        private int iGesamtBreite;
        /// <summary>
        /// Current editing workflow; `ResetAction` returns it to `Nothing`.
        /// </summary>
        private enumAction iAction;
        /// <summary>
        /// Per-column `MaxInputLength` for text columns, read from `MaxLength=`. A value below 1
        /// becomes 255.
        /// </summary>
        private int[] iMaxLenth;
        /// <summary>
        /// Per-column string of allowed characters, already expanded by `ParseValidChar`. An empty
        /// string means any key is accepted.
        /// </summary>
        private string[] arr_sValidChars;
        /// <summary>
        /// Row created by an insert or append, or the source row of a move; -1 when there is none.
        /// </summary>
        private int iEditRow = -1;
        private enumColType[] enColType;

        private string sSources = "";
        /// <summary>
        /// Search folders and extensions from `Search=`/`Search2=`/`Search3=` and
        /// `Ext=`/`Ext2=`/`Ext3=`. Only the first three slots are filled and looked up.
        /// </summary>
        private string[] arr_sDir = new string[4];
        private string[] arr_sExt = new string[4];

        public frmComboEdit()
        {
            InitializeComponent();
            xpToolBar1.DochMitIcons = true;
        }

        /// <summary>
        /// Cancel closes with `DialogResult.Abort` without calling `SaveData`, so the items stay
        /// unchanged.
        /// </summary>
        private void xpsAbschluss1_ButtonAbbruchClick(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Abort;
            Close();
        }

        /// <summary>
        /// Builds the grid from `cboItems`. Steps in order: column types, then columns with headers
        /// and widths, then rows and suggestions, then permission flags, then length, character and
        /// lock rules, then the default suggestion and combo style.
        /// </summary>
        private void frmComboEdit_Load(object sender, EventArgs e)
        {
            int iCol, iIdx;
            string[] arrCol;
            DataGridViewColumn col;
            string sValue;

            Grid.Font = new Font("Microsoft Sans Serif", 8);
            if (cboItems != null)
            {
                Text = "Auswahlliste bearbeiten";
                xpFrame1.Text = cboItems.sName;

                Grid.Columns.Clear();
                arrCol = cboItems.sColCaptions.Split('#');

                enColType = new enumColType[cboItems.iCols];
                for (iCol = 0; iCol < cboItems.iCols; iCol++)
                {
                    // `iGesamtBreite` is a field starting at 0 and is only added to here, so this
                    // sum assumes Load runs once per form instance.
                    iGesamtBreite += cboItems.Internal_arrWidth[iCol];
                }

                // `TextCol=` and `ColorCol=` hold a 1-based column number, hence `iCol - 1`. Zero
                // means no such column. For example, `TextCol=2` makes the second column a file
                // column.
                iCol = XPComboData.GetIntFormatValues("TextCol=", cboItems.Internal_sFormat);
                if (iCol != 0)
                {
                    enColType[iCol - 1] = enumColType.File;
                }

                iCol = XPComboData.GetIntFormatValues("ColorCol=", cboItems.Internal_sFormat);
                if (iCol != 0)
                {
                    enColType[iCol - 1] = enumColType.Color;
                }

                arr_sDir[0] = PreparePath(XPComboData.GetFormatValues("Search=", cboItems.Internal_sFormat));
                arr_sDir[1] = PreparePath(XPComboData.GetFormatValues("Search2=", cboItems.Internal_sFormat));
                arr_sDir[2] = PreparePath(XPComboData.GetFormatValues("Search3=", cboItems.Internal_sFormat));

                arr_sExt[0] = XPComboData.GetFormatValues("Ext=", cboItems.Internal_sFormat);
                arr_sExt[1] = XPComboData.GetFormatValues("Ext2=", cboItems.Internal_sFormat);
                arr_sExt[2] = XPComboData.GetFormatValues("Ext3=", cboItems.Internal_sFormat);

                for (iCol = 0; iCol < cboItems.iCols; iCol++)
                {
                    switch (enColType[iCol])
                    {
                        case enumColType.File:
                            col = new DataGridViewButtonColumn();
                            break;
                        
                        case enumColType.Color:
                            col = new ColorColumn();
                            break;

                        default:
                            col = new DataGridViewTextBoxColumn();
                            break;
                    }


                    // A column without a matching `#`-separated caption, or with an empty one,
                    // gets an empty header.
                    if (iCol < arrCol.Count())
                    {
                        if (arrCol[iCol].Length > 0)
                        {
                            col.HeaderText = arrCol[iCol];
                        }
                        else
                        {
                            col.HeaderText = "";
                        }
                    }
                    else
                    {
                        col.HeaderText = "";
                    }

                    Grid.Columns.Add(col);

                    // Example: with a grid width of 735 and widths 2 and 1, the total is 3. The
                    // 715 usable pixels split into 715*2/3 = 476 and 715*1/3 = 238.
                    if (iGesamtBreite == 0)
                    {
                        Grid.Columns[iCol].Width = (Grid.Width - 20) / cboItems.iCols;
                    }
                    else
                    {
                        Grid.Columns[iCol].Width = ((Grid.Width - 20) * cboItems.Internal_arrWidth[iCol]) / iGesamtBreite;
                    }
                }

                Grid.Rows.Clear();

                cmbVorschlag.Items.Clear();
                // Entry 0 is a blank meaning "no suggestion", so suggestion index k corresponds to
                // grid row k-1. `SaveData` relies on this offset.
                cmbVorschlag.Items.Add("");

                // When user-defined mask data exists, rows come from a temporary `XPComboItems`
                // with ID 51 that parses `sMaskenDataUserdef`, instead of from `cboItems` itself.
                if (cboItems.sMaskenDataUserdef.Length > 0)
                {
                    XPComboItems combo;

                    combo = new XPComboItems();
                    combo.Internal_lID = 51;
                    combo.sMaskenDataUserdef = cboItems.sMaskenDataUserdef;
                    combo.Internal_ReadUserData();

                    foreach (CboItem item in combo)
                    {
                        Grid.Rows.Add(item.Internal_sText);
                        cmbVorschlag.Items.Add(item.Internal_sText[0]);
                    }
                }
                else
                {
                    foreach (CboItem item in cboItems)
                    {
                        Grid.Rows.Add(item.Internal_sText);
                        cmbVorschlag.Items.Add(item.Internal_sText[0]);
                    }
                }

                mnuAutomatischAufklappen.Checked = cboItems.Internal_bAutomAufklappen;
                mnuZiffernwahl.Checked = cboItems.Internal_bMitZiffernwahl;

                // `NotEdit=` disables new, delete and move and makes the whole grid read-only.
                // `NotMovet=`, `NotInsert=` and `NotDel=` each switch off one action.
                if (XPComboData.GetIntFormatValues("NotEdit=", cboItems.Internal_sFormat) != 0)
                {
                    btnNeu.Enabled = false;
                    btnLoeschen.Enabled = false;
                    btnVerschieben.Enabled = false;

                    Grid.ReadOnly = true;
                }

                if (XPComboData.GetIntFormatValues("NotMovet=", cboItems.Internal_sFormat) != 0)
                {
                    btnVerschieben.Enabled = false; ;
                }

                if (XPComboData.GetIntFormatValues("NotInsert=", cboItems.Internal_sFormat) != 0)
                {
                    mnuAktuellePosition.Enabled = false; 
                }

                sValue = XPComboData.GetFormatValues("MaxLength=", cboItems.Internal_sFormat);
                string[] arr;
                string maskenzeilen = "";

                // `MaxLength=` values are `#`-separated and assigned to columns by position. Empty
                // entries leave the length at 0, so text columns get the 255 default further down.
                arr = sValue.Split('#');
                var icols = cboItems.iCols;

                // One `#` per column is appended to `ValidChars=` and `ColAttrib=`. This way their
                // splits always have an entry, possibly empty, for every column index. Example:
                // with 2 columns, "0-9" becomes "0-9##", which splits into "0-9", "" and "".
                for(iIdx = 0; iIdx < icols; iIdx++)
                {
                    maskenzeilen += "#";
                }

                iMaxLenth = new int[icols];
                for (iIdx = 0; iIdx < arr.Count(); iIdx++)
                {
                    if (String.IsNullOrEmpty(arr[iIdx])==false)
                        iMaxLenth[iIdx] = int.Parse(arr[iIdx]);
                }

                sValue = XPComboData.GetFormatValues("ValidChars=", cboItems.Internal_sFormat) + maskenzeilen;
                arr_sValidChars = sValue.Split('#');

                for (iIdx = 0; iIdx < arr_sValidChars.Count(); iIdx++)
                {
                    arr_sValidChars[iIdx] = ParseValidChar(arr_sValidChars[iIdx]);
                }

                // `ColAttrib=` entries are matched per column, and only the value "LOCKED" has an
                // effect: it makes that column read-only.
                sValue = XPComboData.GetFormatValues("ColAttrib=", cboItems.Internal_sFormat) + maskenzeilen;

                arr = sValue.Split('#');
                for (iCol = 0; iCol < icols; iCol++)
                {
                    switch (enColType[iCol])
                    {
                        case enumColType.File:
                            DataGridViewButtonColumn colFile;

                            colFile = (DataGridViewButtonColumn)Grid.Columns[iCol];
                            switch (arr[iCol])
                            {
                                case "LOCKED":
                                    colFile.ReadOnly = true;
                                    break;
                            }
                            break;

                        case enumColType.Color:
                            ColorColumn colColor;

                            colColor = (ColorColumn)Grid.Columns[iCol];
                            switch (arr[iCol])
                            {
                                case "LOCKED":
                                    colColor.ReadOnly = true;
                                    break;
                            }
                            break;

                        default:
                            if (iMaxLenth[iCol] < 1)
                            {
                                iMaxLenth[iCol] = 255;
                            }

                            DataGridViewTextBoxColumn colText;

                            colText = (DataGridViewTextBoxColumn)Grid.Columns[iCol];
                            switch (arr[iCol])
                            {
                                case "LOCKED":
                                    colText.ReadOnly = true;
                                    break;
                            }

                            colText.MaxInputLength = iMaxLenth[iCol];
                            break;
                    }
                }

                if (XPComboData.GetIntFormatValues("NotDel=", cboItems.Internal_sFormat) != 0)
                {
                    btnLoeschen.Enabled = false;
                }

                // `Default=` is read from the mask string, not from the format string, and selects
                // the suggestion entry directly (0 = blank).
                cmbVorschlag.SelectedIndex = XPComboData.GetIntFormatValues("Default=", cboItems.Internal_sFormatMaske);

                // Style 2 marks a list with `Sources=`. Otherwise style 1 is used for ordinary
                // lists and style 0 for the user-defined list with ID 51. `SaveData` only stores
                // and applies the default suggestion for styles 0 and 1.
                sSources = XPComboData.GetFormatValues("Sources=", cboItems.Internal_sFormat);
                if (sSources.Length > 0)
                {
                    cboItems.clsXPComboC.iStyle = 2;
                }
                else
                {
                    if (cboItems.Internal_lID != 51)
                    {
                        cboItems.clsXPComboC.iStyle = 1;
                    }
                    else
                    {
                        cboItems.clsXPComboC.iStyle = 0;
                    }
                }
            }

            helpProvider1.HelpNamespace = Path.Combine(RA.HelpPath, "hd-h.chm");
            helpProvider1.SetHelpKeyword(this, "7000");
            helpProvider1.SetHelpNavigator(this, HelpNavigator.TopicId);
            helpProvider1.SetShowHelp(this, true);
        }

        /// <summary>
        /// Keeps proportional column widths after resizing. It uses the same formula as Load and
        /// skips the even-split case, where `iGesamtBreite` is 0.
        /// </summary>
        private void Grid_Resize(object sender, EventArgs e)
        {
            if ((cboItems != null) 
                && (iGesamtBreite > 0))
            {
                for (int iCol = 0; iCol < cboItems.iCols; iCol++)
                {
                    Grid.Columns[iCol].Width = ((Grid.Width - 20) * cboItems.Internal_arrWidth[iCol]) / iGesamtBreite;
                }
            }
        }

        private void xpsAbschluss1_ButtonOKClick(object sender, EventArgs e)
        {
            SaveData();
            DialogResult = DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Inserts an empty row above the current one. The previously current row moves to `iPos +
        /// 1`, which is why that row is deselected and the new row selected. If the new row is left
        /// empty, the next `ResetAction` removes it again.
        /// </summary>
        private void mnuAktuellePosition_Click(object sender, EventArgs e)
        {
            int iPos;

            if (Grid.CurrentRow != null)
            {
                iPos = Grid.CurrentRow.Index;
                ResetAction();
                iAction = enumAction.InsertCurrentPos;
                Grid.Rows.Insert(iPos, 1);
                iEditRow = iPos;
                Grid.FirstDisplayedScrollingRowIndex = iEditRow;

                Grid.Rows[iPos + 1].Selected = false;
                Grid.Rows[iPos].Selected = true;
                try
                {
                    Grid.Rows[iPos].Cells[0].Selected = true;
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Appends an empty row at the end and selects it. Any exception, for example when `iPos`
        /// no longer indexes a row, is swallowed.
        /// </summary>
        private void mnuAnhaengen_Click(object sender, EventArgs e)
        {
            try
            {
                int iPos = 0;

                if (Grid.CurrentRow != null)
                {
                    iPos = Grid.CurrentRow.Index;
                }

                ResetAction();
                iAction = enumAction.Append;
                Grid.Rows.Add();
                Grid.FirstDisplayedScrollingRowIndex = Grid.Rows.Count - 1;

                iEditRow = Grid.Rows.Count - 1;
                Grid.Rows[iPos].Selected = false;
                Grid.Rows[iEditRow].Selected = true;
                try
                {
                    Grid.Rows[iEditRow].Cells[0].Selected = true;
                }
                catch
                { }
            }
            catch
            { }
        }

        /// <summary>
        /// Only arms the move: the cursor changes and `Grid_CellMouseDown` picks the source row on
        /// the next left press.
        /// </summary>
        private void btnVerschieben_Click(object sender, EventArgs e)
        {
            ResetAction();
            iAction = enumAction.Move;
            Grid.Cursor = Cursors.SizeNS;
        }

        /// <summary>
        /// Deletes only when the current row is also the row of the first selected cell.
        /// Exceptions, such as when there is no current row or no selection, are swallowed.
        /// `ResetAction` afterwards updates the delete button's enabled state.
        /// </summary>
        private void btnLoeschen_Click(object sender, EventArgs e)
        {
            iAction = enumAction.Nothing;
            try
            {
                if (Grid.CurrentRow.Index == Grid.SelectedCells[0].RowIndex)
                {
                    Grid.Rows.Remove(Grid.CurrentRow);
                    ResetAction();
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Toggling either setting ends any pending insert, append or move, just like the toolbar
        /// actions do.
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
        /// Builds the file content: a first line holding the format mask, then one tab-separated
        /// line per grid row, each ending in CR LF. It writes this in code page 1252 when a full
        /// file name is set. It also refills the attached combo and, for ID 51, keeps the text in
        /// `sMaskenDataUserdef`.
        /// </summary>
        private void SaveData()
        {
            string sNewLine = Char.ConvertFromUtf32(13) + Char.ConvertFromUtf32(10);
            int iIdx;
            string sOut;

            // Vorbereitung ...
            cboItems.Internal_bAutomAufklappen = mnuAutomatischAufklappen.Checked;
            cboItems.Internal_bMitZiffernwahl = mnuZiffernwahl.Checked;

            sOut = "";
            // For ordinary lists the mask is rebuilt from empty, and the auto-open setting goes to
            // masken.ini in the user's folder under the section returned by `SplitFile`. For ID 51
            // the output starts with `Internal_sFormat` ending in ';', and the auto-open setting
            // is stored as `AutoAuf=` inside the mask.
            if (cboItems.Internal_lID != 51)
            {
                string sDir = "", sFile = "", sRein;
                string sJN;

                cboItems.Internal_sFormatMaske = "";
                sRein = UIGlobalVars.SplitFile(cboItems.Internal_sFilename, ref sDir, ref sFile);

                if (cboItems.Internal_bAutomAufklappen)
                {
                    sJN = "J";
                }
                else
                {
                    sJN = "N";
                }
                var iniFile = new IniFile(RA.DatPath + @"\benutzer\" + RA.UserNumber + @"\masken.ini");
                iniFile.Write(sRein, "AutomatischAufklappen", sJN);
            }
            else
            {
                sOut = cboItems.Internal_sFormat;
                if (sOut.Substring(sOut.Length - 1, 1) != ";")
                {
                    sOut += ";";
                }

                if (cboItems.Internal_bAutomAufklappen)
                {
                    SetValue(ref cboItems.Internal_sFormatMaske, "AutoAuf=", "1");
                }
                else
                {
                    SetValue(ref cboItems.Internal_sFormatMaske, "AutoAuf=", "0");
                }
            }

            // Passing "0" to `SetValue` removes the key. So with digit selection on, `ZWahl=` is
            // dropped from the mask, and with it off, `ZWahl=-1` is written.
            if (cboItems.Internal_bMitZiffernwahl)
            {
                SetValue(ref cboItems.Internal_sFormatMaske, "ZWahl=", "0");
            }
            else 
            {
                SetValue(ref cboItems.Internal_sFormatMaske, "ZWahl=", "-1");
            }

            switch (cboItems.clsXPComboC.iStyle)
            {
                case 0:
                case 1:
                    SetValue(ref cboItems.Internal_sFormatMaske, "Default=", cmbVorschlag.SelectedIndex.ToString());
                    break;
                default:
                    break;
            }
            sOut += cboItems.Internal_sFormatMaske + sNewLine;

            if (cboItems.Internal_thisCombo != null)
            {
                cboItems.Internal_thisCombo.Items.Clear();
                
                for (iIdx = 0; iIdx < Grid.Rows.Count; iIdx++)
                {
                    sOut += GetRowText(iIdx, Char.ConvertFromUtf32(09)) + sNewLine;
                    cboItems.Internal_thisCombo.Items.Add(GetRowText(iIdx, Char.ConvertFromUtf32(09)));
                }
            }
            else
            {
                for (iIdx = 0; iIdx < Grid.Rows.Count; iIdx++)
                {
                    sOut += GetRowText(iIdx, Char.ConvertFromUtf32(09)) + sNewLine;
                }
            }

            if (cboItems.Internal_sFilenameComplete.Length > 0)
            {
                File.WriteAllText(cboItems.Internal_sFilenameComplete, sOut, Encoding.GetEncoding(1252));
            }

            if (cboItems.Internal_lID == 51)
            {
                cboItems.sMaskenDataUserdef = sOut;
            }

            switch (cboItems.clsXPComboC.iStyle)
            {
                case 0:
                case 1:
                    if (cboItems.Internal_thisCombo != null)
                    {
                        // Undoes the blank-entry offset of the suggestion combo. For example,
                        // suggestion index 3 selects combo item 2, and index 0 gives -1, meaning
                        // no selection.
                        cboItems.Internal_thisCombo.SelectedIndex = cmbVorschlag.SelectedIndex - 1;
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Ends the current workflow. The delete button is enabled only while more than one row
        /// exists. An abandoned insert or append row is removed if all of its cells join to an
        /// empty string, so no blank rows remain. A move restores the normal cursor.
        /// </summary>
        private void ResetAction()
        {
            if (Grid.Rows.Count > 1)
            {
                btnLoeschen.Enabled = true;
            }
            else
            {
                btnLoeschen.Enabled = false;
            }

            switch (iAction)
            {
                case (enumAction.Nothing):
                    return;

                case (enumAction.InsertCurrentPos):
                case (enumAction.Append):
                    if (iEditRow > -1)
                    {
                        if (Grid.Rows[iEditRow].Cells.Count > 0)
                        {
                            string sRow;

                            sRow = GetRowText(iEditRow, "");
                            if (sRow.Length == 0)
                            {
                                Grid.Rows.RemoveAt(iEditRow);
                            }
                        }
                        iEditRow = -1;
                    }
                    break;

                case (enumAction.Move):
                case (enumAction.Moving):
                    Grid.Cursor = Cursors.Default;
                    break;

                default:
                    break;
            }
            iAction = enumAction.Nothing;
            iEditRow = -1;
        }

        /// <summary>
        /// Sets or removes `sItem` + `sValue` in a ';'-separated string. A value that parses to 0
        /// removes the key instead. Example: "AutoAuf=1;ZWahl=-1;" with ("ZWahl=", "0") finds the
        /// key at 10 and the ';' at 18, and removes those 9 characters, leaving "AutoAuf=1;".
        /// `sValue` must parse as an int.
        /// </summary>
        private void SetValue(ref string sLine, string sItem, string sValue)
        {
            string sNew;
            int iPos;
            int iLenth;
            
            sNew = "";
            iPos = sLine.IndexOf(sItem);
            if (iPos > -1)
            {
                // For a non-zero value only the old value is replaced, so the start moves past the
                // key. For zero the key itself is cut as well.
                if (int.Parse(sValue) != 0)
                {
                    iPos += sItem.Length;
                }
                iLenth = sLine.IndexOf(";", iPos);
                
                // With no ';' after the key, `iLenth` stays -1. The rest of the string is then
                // dropped, and a replacement value gets a closing ';'.
                if (iLenth >= 0)
                {
                    iLenth -= iPos;
                    iLenth++;
                }

                string sRest = sLine.Substring(0, iPos);
                if ((sLine.Length - (iPos + iLenth) > 0) && (iLenth > -1))
                {
                    sNew = sLine.Substring(iPos + iLenth);
                }

                if (int.Parse(sValue) != 0)
                {
                    sLine = sRest + sValue + ";" + sNew;
                }
                else
                {
                    sLine = sRest + sNew;
                }
            }
            else
            {
                // A missing key is appended only for non-zero values, with a ';' inserted when the
                // string does not already end in one. Example: "" becomes "AutoAuf=1", and then
                // "AutoAuf=1;ZWahl=-1".
                if (int.Parse(sValue) != 0)
                {
                    if ((sLine.Length == 0) || (sLine.Substring(sLine.Length - 1, 1) == ";"))
                    {
                        sLine += sItem + sValue;
                    }
                    else 
                    {
                        sLine += ";" + sItem + sValue;
                    }
                }
            }
        }

        /// <summary>
        /// Expands the `$Pool` and `$Dat` placeholders in search paths to the application's pool
        /// and data folders.
        /// </summary>
        private string PreparePath(string sPath)
        {
            string sTMP;

            sTMP = sPath.Replace("$Pool", RA.PoolPath);
            sTMP = sTMP.Replace("$Dat", RA.DatPath);

            return sTMP;
        }

        /// <summary>
        /// Expands a comma-separated rule into a plain string of allowed characters. Ranges like
        /// "A-C" become "ABC", "ASC(n)" becomes the character with code n, and other parts are
        /// copied as they are. Example: "A-C,ASC(32),x" gives "ABC x". The appended ',' only adds a
        /// trailing empty part.
        /// </summary>
        private string ParseValidChar(string sVorgabe)
        {
            string sTMP = "";
            string[] arr;
            int iIdx;

            if (sVorgabe.Length > 0)
            {
                char[] lArr;
                string sNew;
                
                arr = (sVorgabe + ",").Split(',');

                for (iIdx = 0; iIdx < arr.Count(); iIdx++)
                {
                    // A range part is read as exactly first character, dash, last character. The
                    // loop counts up until it reaches the third character, so the first character
                    // must not be greater than the last.
                    if (arr[iIdx].IndexOf("-") > 0)
                    {
                        lArr = arr[iIdx].ToCharArray();
                        sNew = lArr[0].ToString();

                        while (lArr[0] != lArr[2])
                        {
                            lArr[0]++;
                            sNew += lArr[0].ToString();
                        }

                        sTMP += sNew;
                    }
                    else if (arr[iIdx].IndexOf("ASC(") == 0)
                    {
                        sNew = "";
                        if (arr[iIdx].IndexOf(")") > 4)
                        {
                            sNew = arr[iIdx].Substring(4, arr[iIdx].IndexOf(")") - 4);
                        }

                        if (sNew.Length > 0)
                        {
                            sTMP += ((char)(int.Parse(sNew))).ToString();
                        }
                    }
                    else
                    {
                        sTMP += arr[iIdx];
                    }
                }
            }

            return sTMP;
        }

        /// <summary>
        /// Joins the row's cell values with `sSeparator`, treating null cells as empty. Opaque
        /// colours are written as blue, green and red with three digits each. For example, R=255,
        /// G=128, B=0 gives "000128255". Colours with alpha below 255 contribute nothing.
        /// </summary>
        private string GetRowText(int iRow, string sSeparator)
        {
            string sLine = "";
            int iIdx;

            for (iIdx = 0; iIdx < Grid.Rows[iRow].Cells.Count; iIdx++)
            {
                if (iIdx > 0)
                {
                    sLine += sSeparator;
                }

                if (Grid.Rows[iRow].Cells[iIdx].Value != null)
                {
                    if (Grid.Rows[iRow].Cells[iIdx].Value.GetType() == typeof(System.Drawing.Color))
                    {
                        Color col = (Color)Grid.Rows[iRow].Cells[iIdx].Value;
                        if (col.A == 255)
                        {
                            sLine += col.B.ToString("000") + col.G.ToString("000") + col.R.ToString("000");
                        }
                    }
                    else
                    {
                        sLine += Grid.Rows[iRow].Cells[iIdx].Value.ToString();
                    }
                }
            }

            return sLine;
        }

        /// <summary>
        /// A left press while a move is armed picks the pressed row as the source and switches to
        /// `Moving`.
        /// </summary>
        private void Grid_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                switch (iAction)
                {
                    case (enumAction.Move):
                        iAction = enumAction.Moving;
                        iEditRow = e.RowIndex;
                        break;

                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// On release over another row, the source row is rebuilt from its tab-split text, removed
        /// and reinserted at the target index. Example with rows A B C D E: moving row 1 to row 3
        /// gives A C D B E, and moving row 3 to row 1 gives A D B C E. Any release ends the move
        /// through `ResetAction`.
        /// </summary>
        private void Grid_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                switch (iAction)
                {
                    case (enumAction.Moving):
                        if (e.RowIndex != iEditRow)
                        {
                            object[] arrText;

                            arrText = GetRowText(iEditRow, Char.ConvertFromUtf32(09)).Split('\t');
                            Grid.Rows.RemoveAt(iEditRow);

                            Grid.Rows.Insert(e.RowIndex, arrText);
                            Grid.Rows[e.RowIndex].Selected = true;
                        }
                        ResetAction();
                        break;

                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// While a row is being dragged, the row under the pointer is highlighted instead of the
        /// current row. Negative indexes belong to the header and are ignored.
        /// </summary>
        private void Grid_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            switch (iAction)
            {
                case (enumAction.Moving):
                    if(Grid.CurrentRow != null)
                    { 
                        if ((e.RowIndex != Grid.CurrentRow.Index) && (e.RowIndex >= 0))
                        {
                            Grid.Rows[Grid.CurrentRow.Index].Selected = false;
                            Grid.Rows[e.RowIndex].Selected = true;
                        }
                    }
                    else
                    {
                        if(e.RowIndex>=0)
                        { 
                            Grid.Rows[e.RowIndex].Selected = true;
                        }
                    }
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// Filters key presses against the current column's allowed characters. Keys with codes
        /// below 17, which covers control keys such as Backspace, Tab, Enter and Shift, always
        /// pass. The key code itself is taken as the character, so letter keys compare as
        /// uppercase.
        /// </summary>
        private void Grid_KeyDownEx(object sender, KeyEventArgs e)
        {
            if (Grid.CurrentCell == null)
            {
                return;
            }

            if (e.KeyValue < 17)
            {
                return;
            }

            if (arr_sValidChars[Grid.CurrentCell.ColumnIndex].Length > 0)
            {
                string sChar;
                int iValue;
                
                iValue = e.KeyValue;

                // Codes above 150 are shifted down by 144. This maps punctuation keys onto their
                // characters; for example, 188 becomes ',' (44) and 190 becomes '.' (46).
                if (iValue > 150)
                {
                    iValue -= 144;
                }

                sChar = ((char)iValue).ToString();

                if (arr_sValidChars[Grid.CurrentCell.ColumnIndex].IndexOf(sChar) < 0)
                {
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Returns the text up to and including the last backslash, for example "C:\Texte\*.rtf"
        /// gives "C:\Texte\". If there is no backslash after position 0, the input is returned
        /// unchanged.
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
        /// Returns the text from the last dot, so "*.rtf" gives ".rtf". A leading dot at position 0
        /// is not treated as a separator, so ".rtf" comes back whole.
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
        /// Looks for `sFilename` in each configured search folder with each configured extension,
        /// in folder order and then extension order. On the first existing file it returns that
        /// folder and sets `sDatei` to name plus extension. "..." or no match returns the first
        /// folder with `sDatei` left empty.
        /// </summary>
        private string GetFolder(string sFilename, ref string sDatei)
        {
            sDatei = "";
            if (sFilename != "...")
            {
                for (int iDir = 0; iDir < 3; iDir++)
                {
                    if (arr_sDir[iDir].Length > 0)
                    {
                        string sFull;

                        for (int iExt = 0; iExt < 3; iExt++)
                        {
                            if (arr_sExt[iExt].Length > 0)
                            {
                                sFull = GetNurDir(arr_sDir[iDir]) + sFilename + GetNurExt(arr_sExt[iExt]);
                                if (File.Exists(sFull))
                                {
                                    sDatei = sFilename + GetNurExt(arr_sExt[iExt]);
                                    return GetNurDir(arr_sDir[iDir]);
                                }
                            }
                        }
                    }
                }
            }

            return GetNurDir(arr_sDir[0]);
        }

        /// <summary>
        /// Builds an `OpenFileDialog` filter with one entry per configured extension. The name
        /// pattern is taken from the last part of the first search path with a trailing '.'
        /// removed, and defaults to "*". Example: a pattern of "*." with ".rtf" gives "RTF-Texte
        /// (*.rtf)|*.rtf", and ".doc" gives "doc-Texte (*.doc)|*.doc".
        /// </summary>
        private string GetFilter()
        {
            string sTMP = "";
            string sExt = "*";

            if (arr_sDir[0].Length > 0)
            {
                if (arr_sDir[0].LastIndexOf("\\") > 0)
                {
                    sExt = arr_sDir[0].Substring(arr_sDir[0].LastIndexOf("\\") + 1);

                    if (sExt.Substring(sExt.Length - 1) == ".")
                    {
                        sExt = sExt.Substring(0, sExt.Length - 1);
                    }
                }
            }

            for (int iExt = 0; iExt < 3; iExt++)
            {
                if (arr_sExt[iExt].Length > 0)
                {
                    switch (arr_sExt[iExt].ToLower())
                    {
                        case ".rtf": 
                            if (sTMP.Length > 0)
                            {
                                sTMP += "|";
                            }
                            sTMP += "RTF-Texte (" + sExt + ".rtf)|" + sExt + ".rtf";
                            break;
                        case ".txt":
                            if (sTMP.Length > 0)
                            {
                                sTMP += "|";
                            }
                            sTMP += "DOS-Texte (" + sExt + ".txt)|" + sExt + ".txt";
                            break;
                        default:
                            if (sTMP.Length > 0)
                            {
                                sTMP += "|";
                            }
                            sTMP += arr_sExt[iExt].Substring(1) + "-Texte (" + sExt + arr_sExt[iExt] + ")|" + sExt + arr_sExt[iExt];
                            break;
                    }
                }
            }

            return sTMP;
        }

        /// <summary>
        /// File columns open a file dialog starting at the folder where the cell's current file is
        /// found. A chosen, existing file replaces the cell value with the result of `SplitFile` on
        /// its lower-cased path. Colour and text columns go straight into edit mode on click.
        /// </summary>
        private void Grid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            switch (enColType[e.ColumnIndex])
            {
                case enumColType.File:
                    {
                        string sFile;
                        string sTextFolder = "";
                        string sFolder;
                        string sText;

                        openFileDialog1.Filter = GetFilter();
                        sText = "";
                        if (Grid.CurrentCell != null)
                        {
                            if (Grid.CurrentCell.Value != null)
                            {
                                sText = Grid.CurrentCell.Value.ToString();
                            }
                        }
                        sFolder = GetFolder(sText, ref sTextFolder);
                        openFileDialog1.InitialDirectory = sFolder;
                        openFileDialog1.FileName = sTextFolder;
                        openFileDialog1.CheckFileExists = true;
                        openFileDialog1.ShowDialog(this);
                        sFile = openFileDialog1.FileName.ToLower();

                        if ((sFile.Length > 0)
                            && File.Exists(sFile))
                        {
                            Grid.CurrentCell.Value = UIGlobalVars.SplitFile(sFile, ref sFolder, ref sText);
                        }
                    }
                    break;

                case enumColType.Color:
                    Grid.BeginEdit(true);
                    break;

                default:
                    Grid.BeginEdit(true);
                    break;
            }
        }
    }
}
