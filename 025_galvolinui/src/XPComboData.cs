/*
 * Holds one selected combo "mask", an XPComboItems list, and answers lookups on it. CboSetMaske
 * fills the shared ComboVars.pMasken list once from masken.dat and xjustiz.dat under RA.DatPath,
 * then selects the entry with the requested ID. If no entry has that ID, it selects an empty list
 * carrying that ID. Each data line is split on tabs by the private Get* helpers into file name,
 * enum name, ID and format text, and the ID decides the combo style. The search methods do
 * case-insensitive prefix matching over the current list, and GetMaskeFileName turns a selected
 * row into an existing file path.
 */
using System;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using galvolin.common.contracts;

namespace galvolin.ui
{
    /// <summary>
    /// wird nicht direkt verwendet
    /// </summary>
    class XPComboData : IDisposable
    {
        /// <summary>
        /// Starts with an empty item list, so the Cbo* accessors work before any CboSetMaske call.
        /// </summary>
        public XPComboData()
        {
            bDisposed = false;
            csCurrentMaske = new XPComboItems();
        }

        private bool bDisposed;
        internal XPComboItems csCurrentMaske = null;

        /// <summary>
        /// Set to true when either masken.dat or xjustiz.dat exists at load time.
        /// </summary>
        internal bool bMaskenDat = false;

        public void Dispose()
        {
            if (!bDisposed)
            {
                bDisposed = true;
                GC.SuppressFinalize(this);
            }
        }

        /// <summary>
        /// Case-insensitive prefix search on item Text in the current mask; see FindString.
        /// </summary>
        public int CboFindString(int iStartIndex, string sSearchString, int iExact)
        {
            return FindString(iStartIndex, sSearchString, iExact, this.csCurrentMaske);
        }

        public int CboFindStringCol(int iStartIndex, string sSearchString, int iExact, int iCol)
        {
            return FindStringCol(iStartIndex, sSearchString, iExact, iCol, this.csCurrentMaske);
        }


        /// <summary>
        /// Returns the ID of the selected list, which is the requested ID even when that ID was not
        /// found in the table.
        /// </summary>
        public int CboGetMaske()
        {
            return csCurrentMaske.Internal_lID;
        }
        public int CboSetMaske(XPMasken iMaske)
        {
            // Passes the enum's integer value on to the int overload; the result is always 0.
            CboSetMaske((int)iMaske);
            return 0;
        }

        public int CboSetMaske(int iMaske)
        {
            // Cleared first so that the fallback below runs when no entry matches. For ID 0 the
            // table is not loaded, but any entries loaded earlier are still searched.
            csCurrentMaske = null;
            if (iMaske != 0)
            {
                InitMasken();
            }
            foreach (XPComboItems item in ComboVars.pMasken)
            {
                if (item.Internal_lID == iMaske)
                {
                    // Only the first entry with a matching ID is used, and its contents are read
                    // through Internal_ReadMaske each time it is selected.
                    item.Internal_ReadMaske(iMaske);
                    csCurrentMaske = item;
                    break;
                }
            }
            if (csCurrentMaske == null)
            {
                csCurrentMaske = new XPComboItems();
                csCurrentMaske.Internal_lID = iMaske;
            }

            return 0;
        }

        public int CboGetCount()
        {
            return csCurrentMaske.Count;
        }

        public string CboGetList(int iIndex)
        {
            // Indexes at or beyond Count give an empty string rather than an exception.
            if (iIndex < csCurrentMaske.Count)
            {
                return csCurrentMaske[iIndex].ToString();
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Combined setter and getter: a non-zero i_Set writes iValue (non-zero means true), and
        /// the call then always returns the current flag as 1 or 0.
        /// </summary>
        public int CboUseOnlyFirstCol(int iValue, int i_Set)
        {
            if (i_Set != 0)
            {
                if (iValue != 0)
                {
                    csCurrentMaske.UseOnlyFirstCol = true;
                }
                else
                {
                    csCurrentMaske.UseOnlyFirstCol = false;
                }
            }
            if (csCurrentMaske.UseOnlyFirstCol)
            {
                return 1;
            }
            else
            {
                return 0;
            }
        }

        public void SetMaskenInfos(ref XPComboItems csMaske, string sFormatString)
        {
            csMaske.Internal_ReadMaskenInfos(sFormatString);
        }

        /// <summary>
        /// führt Suche nach Text ab bestimmter Position im Combo durch
        /// </summary>
        /// <param name="iStartIndex">Startposition</param>
        /// <param name="sSearchString">Suchstring</param>
        /// <param name="iExact">Wenn 0 dann nicht exakt</param>
        /// <returns>Gefunden oder -1</returns>
        internal int FindStringCol(int iStartIndex, string sSearchString, int iExact, int iCol, XPComboItems Items)
        {
            int i = 0;
            int x = sSearchString.Length;
            int k = -1;
            string loSearch = sSearchString.ToLower();
            if ((x == 0))
            {
                return -1;
            }
            else
            {
                foreach (CboItem item in Items)
                {
                    if ((i >= iStartIndex) && (item.Internal_sText[iCol].Length >= x))
                    {
                        if ((loSearch == item.Internal_sText[iCol].Substring(0, x).ToLower()))
                        {
                            if (k == -1)
                            {
                                k = i;
                            }
                            if ((item.Internal_sText[iCol].Length == x))
                            {
                                k = i;
                                break;
                            }
                        }
                    }
                    i += 1;
                }
                return k;
            }
        }

        /// <summary>
        /// Same scheme as FindStringCol, but the prefix is tested on item.Text and the early stop
        /// needs the whole first column, Internal_sText[0], to equal the search text
        /// case-insensitively.
        /// </summary>
        internal int FindString(int iStartIndex, string sSearchString, int iExact, XPComboItems Items)
        {
            int i = 0;
            int x = sSearchString.Length;
            int k = -1;
            string loSearch = sSearchString.ToLower();
            if ((x == 0))
            {
                return -1;
            }
            foreach (CboItem item in Items)
            {
                if ((i >= iStartIndex) && (item.Text.Length >= x))
                {
                    if ((loSearch == item.Text.Substring(0, x).ToLower()))
                    {
                        if ((k == -1))
                        {
                            k = i;
                        }
                        if ((loSearch == item.Internal_sText[0].ToLower()))
                        {
                            k = i;
                            break;
                        }
                    }
                }
                i += 1;
            }
            return k;
        }

        /// <summary>
        /// Takes the value in the 1-based column iTextCol of the row at iIndex. It first replaces
        /// "$Pool" and "$Dat" in sSearch with RA.PoolPath and RA.DatPath, writing the result back
        /// into Items. The directory part is everything up to and including the last backslash, for
        /// example "C:\a\b\*.txt" gives "C:\a\b\". It tries that directory with sExt, then sExt2,
        /// and then does the same with sSearch2. It returns the first path that exists, or an empty
        /// string.
        /// </summary>
        public string GetMaskeFileName(int iIndex, XPComboItems Items)
        {
            string s = "";
            if (iIndex > -1 && iIndex < Items.Count && Items.iTextCol > 0)
            {
                CboItem lo = (CboItem)Items[iIndex];
                string sWert = lo.Internal_sText[Items.iTextCol - 1];
                Items.sSearch = Items.sSearch.Replace("$Pool", RA.PoolPath);
                Items.sSearch = Items.sSearch.Replace("$Dat", RA.DatPath);
                string sPath = Items.sSearch.Substring(0, Items.sSearch.LastIndexOf('\\') + 1);
                if (File.Exists(sPath + sWert + Items.sExt))
                {
                    s = sPath + sWert + Items.sExt;
                    return s;
                }
                else if (Items.sExt2.Length != 0 && File.Exists(sPath + sWert + Items.sExt2))
                {
                    s = sPath + sWert + Items.sExt2;
                    return s;
                }
                else if (Items.sSearch2.Length != 0)
                {
                    Items.sSearch2 = Items.sSearch2.Replace("$Pool", RA.PoolPath);
                    Items.sSearch2 = Items.sSearch2.Replace("$Dat", RA.DatPath);
                    string sPath2 = Items.sSearch2.Substring(0, Items.sSearch2.LastIndexOf('\\') + 1);
                    if (File.Exists(sPath2 + sWert + Items.sExt))
                    {
                        s = sPath2 + sWert + Items.sExt;
                        return s;
                    }
                    else if (Items.sExt2.Length != 0 && File.Exists(sPath2 + sWert + Items.sExt2))
                    {
                        s = sPath2 + sWert + Items.sExt2;
                        return s;
                    }
                }
            }
            return s;
        }

        /// <summary>
        /// Returns the text from the first "/" to the end, slash included, and only when the slash
        /// is not the first character; otherwise it returns an empty string.
        /// </summary>
        internal static string GetComment(string sValue)
        {
            string sErg = "";
            int x = sValue.IndexOf("/");
            if (x > 0)
            {
                sErg = sValue.Substring(x);
            }
            return sErg;
        }

        /// <summary>
        /// Returns the text after the second tab, up to the third tab or to the end. Example:
        /// "f\tE=1\tFMT\tx" gives "FMT". Fewer than two tabs give an empty string.
        /// </summary>
        internal static string GetFormat(string sValue)
        {
            string sErg = "";
            int x = sValue.IndexOf('\t'.ToString());
            int x2;
            if (x > -1)
            {
                x = sValue.IndexOf('\t'.ToString(), x + 1);
                if (x > -1)
                {
                    x2 = sValue.IndexOf('\t'.ToString(), x + 1);
                    if (x2 > -1)
                    {
                        sErg = sValue.Substring(x + 1, x2 - x - 1);
                    }
                    else
                    {
                        sErg = sValue.Substring(x + 1);
                    }
                }
            }
            return sErg;
        }

        /// <summary>
        /// Returns the trimmed text between the first "=" after the first tab and the next tab.
        /// Example: "f\tE=12\tFMT" gives "12". The result is "0" when a piece is missing, so the
        /// int.Parse in InitMasken gets a number in that case.
        /// </summary>
        private string GetID(string sValue)
        {
            string sErg = "0";
            int x = sValue.IndexOf('\t'.ToString());
            int x2;
            if (x > -1)
            {
                x = sValue.IndexOf("=", x + 1);
                if (x > -1)
                {
                    x2 = sValue.IndexOf('\t'.ToString(), x + 1);
                    if (x2 > x)
                    {
                        sErg = sValue.Substring(x + 1, x2 - x - 1).Trim();
                    }
                }
            }
            return sErg;
        }

        /// <summary>
        /// Returns the trimmed text between the first tab and "=", but only if that "=" comes
        /// before a second tab. Example: "f\tE=12\tFMT" gives "E", while a line without a second
        /// tab gives an empty string.
        /// </summary>
        private string GetEnum(string sValue)
        {
            string sErg = "";
            int x = sValue.IndexOf('\t'.ToString());
            int x2;
            if (x > -1)
            {
                x2 = sValue.IndexOf("=", x + 1);
                if (x2 > -1)
                {
                    if (x2 < sValue.IndexOf('\t'.ToString(), x + 1))
                    {
                        sErg = sValue.Substring(x + 1, x2 - x - 1).Trim();
                    }
                }
            }
            return sErg;
        }

        /// <summary>
        /// Returns the trimmed text before the first tab; a line that starts with a tab or has no
        /// tab gives an empty string.
        /// </summary>
        private string GetFile(string sValue)
        {
            string sErg = "";
            int x = sValue.IndexOf('\t'.ToString());
            if (x > 0)
            {
                sErg = sValue.Substring(0, x).Trim();
            }
            return sErg;
        }

        /// <summary>
        /// Finds the key sFormat in the line and returns what follows it, up to the next ';' or the
        /// end. Example: key "W=" in "X=1;W=25;Y=3" gives "25". A missing key gives an empty
        /// string.
        /// </summary>
        internal static string GetFormatValues(string sFormat, string sZeile)
        {
            string sErg = "";
            int x = sZeile.IndexOf(sFormat);
            if (x > -1)
            {
                int x2 = sZeile.IndexOf(';', x + 1);
                if (x2 > -1)
                {
                    sErg = sZeile.Substring(x + sFormat.Length, sZeile.IndexOf(';', x) - (x + sFormat.Length));
                }
                else
                {
                    sErg = sZeile.Substring(x + sFormat.Length, sZeile.Length - (sFormat.Length + x));
                }
            }
            return sErg;
        }

        internal static int GetIntFormatValues(string sFormat, string sZeile)
        {
            string sVal = GetFormatValues(sFormat, sZeile);
            int iOut;
            // TryParse leaves iOut at 0 when the value is empty or not a number, so 0 is the
            // fallback result.
            Int32.TryParse(sVal, out iOut);
            return iOut;
        }

        private int InitMasken()
        {
            string sLine;
            // A non-zero count means the shared table is already loaded, so the files are read
            // only once. If neither file exists the count stays 0, and the load is tried again on
            // the next call.
            if (ComboVars.iMaskenCount > 0)
            {
                return ComboVars.iMaskenCount;
            }
            else
            {
                ComboVars.pMasken.Clear();
                string sPath = RA.DatPath + "\\mas\\masken.dat";
                if (File.Exists(sPath))
                {
                    bMaskenDat = true;
                    // The first line of the file is skipped by starting at 1, and each later line
                    // becomes one entry and adds one to the shared count.
                    string[] lo = File.ReadAllLines(sPath, System.Text.Encoding.UTF7);
                    for (int x = 1; x < lo.Count(); x++)
                    {
                        ComboVars.iMaskenCount += 1;
                        sLine = lo[x];
                        XPComboItems csMaske = new XPComboItems();
                        csMaske.Internal_sID = GetID(sLine);
                        csMaske.Internal_sEnum = GetEnum(sLine);
                        csMaske.Internal_sFilename = GetFile(sLine);
                        SetMaskenInfos(ref csMaske, sLine);
                        // Int32.Parse throws if the ID column is not numeric. IDs not listed below
                        // keep the style and flags that XPComboItems starts with.
                        switch (Int32.Parse(csMaske.Internal_sID))
                        {

                            case 2:
                            case 3:
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld; break;
                            case 13:
                                csMaske.Internal_bErsterEintragLeer = true;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Liste; break;
                            case 83:
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Liste; break;
                            case 44:
                            case 45:
                                csMaske.UseOnlyFirstCol = true;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld;
                                break;

                            case 4:
                            case 5:
                            case 25:
                            case 26:
                            case 27:
                            case 28:
                            case 29:
                            case 30:
                            case 32:
                            case 37:
                            case 38:
                            case 39:
                            case 40:
                            case 43:
                            case 46:
                            case 48:
                            case 49:
                            case 50:
                            case 69:
                            case 71:
                            case 72:
                            case 81:
                            case 82:
                            case 84:
                            case 85:
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld; break;

                            case 47:
                                csMaske.Internal_bErsterEintragLeer = true;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld; break;

                            case 35:
                            case 36:
                            case 10067:
                                csMaske.UseOnlyFirstCol = true;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Liste; break;

                            case 7:
                            case 17:
                                csMaske.UseOnlyFirstCol = false;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Liste; break;

                            case 6:
                            case 8:
                            case 9:
                            case 10:
                            case 11:
                            case 12:
                            case 14:
                            case 15:
                            case 16:
                            case 18:
                            case 19:
                            case 20:
                            case 21:
                            case 22:
                            case 23:
                            case 24:
                            case 31:
                            case 33:
                            case 34:
                            case 60:
                            case 61:
                            case 63:
                            case 64:
                            case 65:
                            case 66:
                            case 70:
                            case 73:
                            case 74:
                            case 75:
                            case 89:
                            case 1003:
                            case 10068:
                                csMaske.UseOnlyFirstCol = false;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Liste; break;

                            case 80:
                                csMaske.Internal_bErsterEintragLeer = true;
                                csMaske.UseOnlyFirstCol = false;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld; break;

                            case 76:
                            case 77:
                            case 78:
                            case 79:
                                csMaske.UseOnlyFirstCol = false;
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld; break;

                            case 52:
                            case 53:
                            case 54:
                            case 55:
                            case 56:
                            case 57:
                            case 58:
                            case 59:
                                csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Liste;
                                csMaske.UseOnlyFirstCol = true;
                                break;

                            default: break;
                        }
                        ComboVars.pMasken.Add(csMaske);
                    }
                }
                // Entries from this second file are appended after those from masken.dat. Only IDs
                // 1001 to 1019, 10067 and 10068 have their style set here.
                sPath = RA.DatPath + "\\mas\\xjustiz.dat";
                if (File.Exists(sPath))
                {
                    bMaskenDat = true;
                    string[] lo = File.ReadAllLines(sPath, System.Text.Encoding.UTF7);
                    for (int x = 1; x < lo.Count(); x++)
                    {
                        ComboVars.iMaskenCount += 1;
                        sLine = lo[x];
                        XPComboItems csMaske = new XPComboItems();
                        csMaske.Internal_sID = GetID(sLine);
                        csMaske.Internal_sEnum = GetEnum(sLine);
                        csMaske.Internal_sFilename = GetFile(sLine);
                        SetMaskenInfos(ref csMaske, sLine);
                        int iID = Int32.Parse(csMaske.Internal_sID);
                        if ((iID >= 1001 && iID <= 1019) || iID == 10067 || iID == 10068)
                        {
                            csMaske.Internal_iStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld;
                        }
                        ComboVars.pMasken.Add(csMaske);
                    }
                }
                return 0;
            }
        }
    }
}
