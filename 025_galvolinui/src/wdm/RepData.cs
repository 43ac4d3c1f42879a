/*
 * Holds a multi-page form read from numbered files under a pool directory, together with field
 * values and disabled flags keyed by variable name, and renders it as XML, HTML, printed pages or
 * an RTF letterhead. LoadWdmFrm fills the page list by loading consecutive pages until one fails.
 * Field values set here are stored locally and then forwarded to every page. Print(bool) wires a
 * PrintDocument so that BeginPrint resets the print counter, QueryPageSettings sets the next
 * page's orientation and each PrintPage call draws one page. ToRtf fills placeholders in a
 * letterhead template with stored field values and a barcode picture.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Drawing.Imaging;
using System.Drawing;
using System.ComponentModel;

namespace galvolin.ui.wdm
{
    /// <summary>
    /// Implements IPObject so this form can be printed or exported the same way as the other
    /// printable objects that share that interface.
    /// </summary>
    public class RepData : IPObject
    {
        private string m_prg_kennzeichen = "";
        private int m_formular_typ = 0;
        private int m_formular_nummer = 0;
        private string m_file_name = "";
        private string m_pool_path;
        private enumModus m_modus = enumModus.DatenEingabe;
        private bool m_schreibschutz = false;
        /// <summary>
        /// Pages in file order, where index 0 is the first page; replaced as a whole by LoadWdmFrm.
        /// </summary>
        private List<RepDataPage> m_pages = new List<RepDataPage>();
        private bool m_clip_off = false;
        /// <summary>
        /// Zero-based page index; CurrentPage and Page() expose it one-based, and LoadWdmFrm also
        /// uses it as the page number while loading.
        /// </summary>
        private int m_current_page = 0;
        /// <summary>
        /// Zero-based index of the next page to print, kept apart from m_current_page so printing
        /// does not move the edit position.
        /// </summary>
        private int m_current_print_page = 0;
        /// <summary>
        /// Last known value per variable name, filled by Set_FeldVarValue and by text changes in
        /// elements; ToRtf reads its placeholders from here.
        /// </summary>
        private Dictionary<string, string> m_FeldValues = new Dictionary<string, string>();
        /// <summary>
        /// Disabled flag per variable name, keyed exactly as passed to Set_DisableFeld.
        /// </summary>
        private Dictionary<string, bool> m_FeldDisable = new Dictionary<string, bool>();
        protected System.Drawing.Printing.PrintDocument printDoc;
        /// <summary>
        /// When true, ToRtf reads the bk template; otherwise it reads the texttk template.
        /// </summary>
        public bool RTFBK = false;
        /// <summary>
        /// Set by ToHTML from the last page that reports a non-empty start marker.
        /// </summary>
        public string HtmlFollowBlockStart = "";
        public string HtmlFollowBlockStop = "";
        public System.Drawing.PointF Offset = new System.Drawing.PointF(5.0f, 5.0f);

        public string PrgKennzeichen
        {
            get
            {
                return m_prg_kennzeichen;
            }
            set
            {
                if (m_prg_kennzeichen != value)
                {
                    m_prg_kennzeichen = value;
                }

            }
        }
        public int FormularTyp
        {
            get
            {
                return m_formular_typ;
            }
            set
            {
                if (m_formular_typ != value)
                {
                    m_formular_typ = value;
                }

            }
        }
        [System.ComponentModel.Category("galvolin.ui")]
        [System.ComponentModel.DefaultValue(0)]
        [System.ComponentModel.Description("Gibt zurück und legt fest, die Nummer des Formulars / Briefkopfes")]
        public int FormularNr
        {
            get
            {
                return m_formular_nummer;
            }

            set
            {
                if (m_formular_nummer != value)
                {
                    m_formular_nummer = value;
                }

            }
        }
        public enumModus Modus
        {
            get
            {
                return m_modus;
            }

            set
            {
                if (m_modus != value)
                {
                    m_modus = value;
                }

            }
        }
        public bool SchreibSchutz
        {
            get
            {
                return m_schreibschutz;
            }
            set
            {
                if (m_schreibschutz != value)
                {
                    m_schreibschutz = value;
                }

            }
        }
        // Typ und Nummer des Formulars
        public string FileName
        {
            get
            {
                return m_file_name;
            }
            set
            {
                if (m_file_name != value)
                {
                    m_file_name = value;
                }

            }
        }
        public bool ClipOff
        {
            get
            {
                return m_clip_off;
            }
            set
            {
                if (m_clip_off != value)
                {
                    m_clip_off = value;
                }

            }
        }
        [System.ComponentModel.Category("galvolin.ui")]
        [System.ComponentModel.DefaultValue(1)]
        [System.ComponentModel.Description("Gibt zurück und legt fest, die aktuelle Seite des Berichtes (VB6 konform)")]
        public int CurrentPage
        {
            get
            {
                // Converts the stored zero-based index to the one-based value, so index 0 reads as
                // page 1.
                return m_current_page + 1;
            }
            set
            {
                // Setting 3 stores 2; the page list is not checked here, which is why dataEditPage
                // returns null for an index past the end.
                if (m_current_page != value - 1)
                {
                    m_current_page = value - 1;
                }
            }
        }
        public int Pages()
        {
            return m_pages.Count;
        }
        public int Page()
        {
            return m_current_page + 1;
        }
        /// <summary>
        /// PageIndex is one-based: 1 reads m_pages[0], and a value outside the range makes the list
        /// indexer throw ArgumentOutOfRangeException.
        /// </summary>
        public int VarCount(int PageIndex)
        {
            return m_pages[PageIndex - 1].VarCount();
        }
        public string VarList(int pageIndex, int varIndex)
        {
            return m_pages[pageIndex - 1].VarList(varIndex);
        }
        /// <summary>
        /// Handler for an element's text change: stores the new text under the element's VarName,
        /// then raises VarChanged with the element as sender.
        /// </summary>
        private void elemTextChanged(object sender, EventArgs e)
        {
            RepElemenetBaseClass elem = (RepElemenetBaseClass)sender;
            VarChangedEventArgs ex = new VarChangedEventArgs();
            ex.VarName = elem.VarName;
            ex.Text = elem.Text;
            m_FeldValues[elem.VarName] = elem.Text;

            if (VarChanged != null)
                VarChanged(elem, ex);
        }

        public delegate void VarChangedEvent(object sender, VarChangedEventArgs e);
        [Category("galvolin.ui")]
        public event VarChangedEvent VarChanged;
        public class VarChangedEventArgs : EventArgs
        {
            public string VarName;
            public string Text;
        }

        public class SeiteDurchExEventArgs : EventArgs
        {
            public int Richtung;
            public bool FocusBeibehalten;
        }

        /// <summary>
        /// Stores the form type first, because the overload below uses it to pick the directory and
        /// the generated file name.
        /// </summary>
        public bool LoadWdmFrm(string poolPath, string fileName, int formularTyp)
        {
            m_formular_typ = formularTyp;
            return LoadWdmFrm(poolPath, fileName);
        }
        public bool LoadWdmFrm(string poolPath, string fileName)
        {
            m_pool_path = poolPath;
            // A non-empty fileName is used as given; otherwise a name is built from the form
            // settings and the current page.
            if (fileName.Length > 0)
                m_file_name = fileName;
            else
            {
                if (m_formular_typ == 2)
                {
                    // For type 2 the leading characters of the existing name are overwritten by
                    // the page number; with page 0 and name "X1234", the result is "0" + "1234".
                    m_file_name = m_current_page.ToString() + m_file_name.Substring(m_current_page.ToString().Length);
                } else
                    m_file_name = m_prg_kennzeichen + m_formular_typ.ToString("X3") + "0" + m_formular_nummer.ToString("X3") + ".#" + m_current_page.ToString("X2");
            }
            string filePath = poolPath;
            // Type 1 reads from standard, type 2 from formular, type 3 straight from the pool
            // path, and any other type from ims\frm.
            if (m_formular_typ == 1)
                filePath += @"\standard\";
            else if (m_formular_typ == 2)
                filePath += @"\formular\";
            else if (m_formular_typ != 3) filePath += @"\ims\frm\";
            filePath += m_file_name;
            // Only the first file is checked here; whether further pages exist is decided by each
            // RepDataPage.LoadWdmFrm call.
            if (File.Exists(filePath))
            {
                m_pages = new List<RepDataPage>();
                bool isFile = true;
                while (isFile)
                {
                    m_pages.Add(new RepDataPage());
                    // The index of the just-added page equals m_current_page only when
                    // m_current_page is 0 on entry, since the list starts empty.
                    if (m_pages[m_current_page].LoadWdmFrm(poolPath, m_file_name, m_formular_typ, m_current_page))
                        m_current_page++;
                    else
                        isFile = false;
                }
                // The last page added is the one whose load failed, so it is dropped; with two
                // good pages, three are added and the third is removed.
                m_pages.Remove(m_pages[m_current_page]);
                m_current_page--;
            }
            else
            {
                // A missing first file leaves the earlier page list unchanged and returns false.
                MessageBox.Show("File '" + filePath + "' not found!");
                return false;
            }

            // Loading always ends on the first page for editing.
            m_current_page = 0;
            return true;
        }
        public string ToXml()
        {
            StringBuilder outString = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?>\n");
            outString.Append("<frmWdm>\n");
            outString.Append("\t<pages>\n");
            foreach (RepDataPage page in m_pages)
            {
                // Each page's XML is indented two tabs deeper by putting tabs after every newline.
                outString.Append("\t\t" + page.ToXml().Replace("\n", "\n\t\t"));
            }
            outString.Append("\t</pages>\n");
            outString.Append("</frmWdm>\n");
            return outString.ToString();
        }
        public string ToHTML()
        {

            StringBuilder outString = new StringBuilder("");
            foreach (RepDataPage page in m_pages)
            {
                // Page HTML is appended with no separator between pages.
                outString.Append(page.ToHTML().Replace("\n", "\n\t\t"));
                if (!string.IsNullOrEmpty(page.HtmlFollowBlockStart))
                {
                    HtmlFollowBlockStart = page.HtmlFollowBlockStart;
                    HtmlFollowBlockStop = page.HtmlFollowBlockStop;
                }
            }
            return outString.ToString();
        }
        /// <summary>
        /// The selection flag is ignored, so the whole form is always returned.
        /// </summary>
        public string ToHTML(bool bSelectionOnly)
        {
            return ToHTML();
        }
        public void Set_FeldVarValue(string varName, string value)
        {
            // An empty or null name is ignored; a null value is stored as an empty string.
            if (!(string.IsNullOrEmpty(varName)))
            {
                string sValue;
                if (string.IsNullOrEmpty(value))
                    sValue = string.Empty;
                else
                    sValue = value;
                if (m_FeldValues.ContainsKey(varName))
                {
                    m_FeldValues[varName] = sValue;
                }
                else
                {
                    m_FeldValues.Add(varName, sValue);
                }
                // Every page receives the value, so a variable that appears on several pages shows
                // the same text on all of them.
                foreach (RepDataPage page in m_pages)
                {
                    page.Set_FeldVarValue(varName, sValue);
                }
            }
        }
        public string Get_FeldVarValue(string varName)
        {
            // Unknown names read as an empty string rather than throwing.
            if (!m_FeldValues.Keys.Contains(varName))
                return "";
            return m_FeldValues[varName];
        }
        /// <summary>
        /// Asks the pages, not m_FeldValues, so a name that was only set through Set_FeldVarValue
        /// does not count as existing.
        /// </summary>
        public bool FeldVarExists(string varName)
        {
            foreach (RepDataPage page in m_pages)
            {
                if (page.FeldVarExists(varName))
                    return true;
            }
            return false;
        }
        public void Set_DisableFeld(string varName, bool value)
        {
            if (m_FeldDisable.ContainsKey(varName))
            {
                m_FeldDisable[varName] = value;
            }
            else
            {
                m_FeldDisable.Add(varName, value);
            }
            foreach (RepDataPage page in m_pages)
            {
                foreach (RepElemenetBaseClass relem in page.RepElemList)
                {
                    // Element names are compared with the upper-cased argument, so "name" matches
                    // an element whose VarName is "NAME".
                    if (relem.VarName == varName.ToUpper())
                    {
                        // A value of true disables the element.
                        relem.Enabled = (!value);
                    }
                }
            }
        }
        public void PrintInit()
        {
            m_current_print_page = 0;
        }
        /// <summary>
        /// Draws one page per call and tells the print system whether another follows; until_page
        /// is a one-based last page, and 0 or less means all pages.
        /// </summary>
        public void Print(System.Drawing.Printing.PrintPageEventArgs e, int until_page)
        {
            PrinterBounds bounds = new PrinterBounds(e);
            e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
            e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
            // 0.393700787 is 1/2.54, the ratio of centimetres to inches, applied while the page
            // draws and reset to 1 below.
            e.Graphics.PageScale = 0.393700787f;
            if (m_pages.Count > m_current_print_page)
            {
                RepDataPage data_page = m_pages[m_current_print_page];
                data_page.PaintOn(e.Graphics, false);
                if (until_page > 0)
                    e.HasMorePages = m_current_print_page < until_page - 1;
                else
                    e.HasMorePages = m_current_print_page < m_pages.Count - 1;
                // Keeps the text area of the last printed page for GetBottom and GetSubArea.
                this.TextArea = data_page.TextArea;
                m_current_print_page++;
            }
            else
            {
                // Called past the last page, nothing is drawn and the job ends.
                e.HasMorePages = false;
            }
            e.Graphics.PageScale = 1.0f;
        }
        [Category("galvolin.ui")]
        [DefaultValue(false)]
        [Obsolete("Bitte PDoc benutzen, da es mehrseitig funktionieren soll")]
        public bool Signet
        {
            get
            {
                // Always false, and the setter discards the value.
                return false;
            }
            set
            {
            }
        }
        /// <summary>
        /// Returns the page at the current edit index, or null when that index is past the end of
        /// the list.
        /// </summary>
        public RepDataPage dataEditPage()
        {
            if (m_current_page >= m_pages.Count)
                return null;
            return m_pages[m_current_page];
        }
        private string GetTypeName()
        {
            return "RepData";
        }
        #region IPObject
        /// <summary>
        /// Number used in the letterhead template file name and written into the RABKNR document
        /// variable; when empty, ToRtf returns an empty string.
        /// </summary>
        public string ZBriefkopfNummer = "";
        private SubArea TextArea = new SubArea();
        public void BeginPrint(object sender, System.Drawing.Printing.PrintEventArgs e)
        {
            
                // Each print job starts again from the first page.
                PrintInit();


        }

        public int GetBottom()
        {
            // The top of the last printed page's text area, truncated to an int.
            return (int)TextArea.Top;
        }
        public SubArea GetSubArea()
        {
            // With one page, that page's area is returned even before printing; otherwise it is
            // the area stored by the last Print call.
            if (m_pages.Count == 1)
                return (m_pages[0].TextArea);
            else
                return TextArea;
        }
        public void SetDefaultFont(System.Drawing.Font font) { }
        public void Print()
        {
            Print(false);
        }
        public void Print(bool bSelectionOnly)
        {
            // The document is created here only if SetPrintDoc did not supply one.
            if (printDoc == null)
                printDoc = new System.Drawing.Printing.PrintDocument();
            // Removing each handler before adding it keeps exactly one subscription, even when
            // Print runs several times on the same document.
            printDoc.BeginPrint -= new System.Drawing.Printing.PrintEventHandler(this.BeginPrint);
            printDoc.BeginPrint += new System.Drawing.Printing.PrintEventHandler(this.BeginPrint);
            printDoc.PrintPage -= new System.Drawing.Printing.PrintPageEventHandler(this.PrintPage);
            printDoc.PrintPage += new System.Drawing.Printing.PrintPageEventHandler(this.PrintPage);
            printDoc.QueryPageSettings -= new System.Drawing.Printing.QueryPageSettingsEventHandler(this.printDoc_QueryPageSettings);
            printDoc.QueryPageSettings += new System.Drawing.Printing.QueryPageSettingsEventHandler(this.printDoc_QueryPageSettings);
            printDoc.Print();
        }

        private void printDoc_QueryPageSettings(object sender, System.Drawing.Printing.QueryPageSettingsEventArgs e)
        {
            // PrintDocument raises this before each page, while m_current_print_page already
            // points at the page about to print, so each page gets its own orientation.
            e.PageSettings.Landscape = m_pages[m_current_print_page].Landscape;
        }

        public void PrintPage(object sender, System.Drawing.Printing.PrintPageEventArgs e)
        {
            // -1 means no page limit, so every page prints.
            Print(e, -1);
        }
        public void SetPrintDoc(System.Drawing.Printing.PrintDocument printDocument)
        {
            printDoc = printDocument;
        }
        public void SetSelectionOnly(bool bSelectionOnly) { }
        public void ToClipboard() { }
        public void ToClipboard(bool bSelectionOnly) { }
        public string ToRtf() { return ToRtf(false); }
        public string ToRtf(bool bSelectionOnly)
        {
            string rtf;
            // The template is looked up first under the pool path's standard folder and then under
            // the data path; if neither exists, the read throws, the error is logged and the
            // result is an empty string.
            if (!(string.IsNullOrEmpty(ZBriefkopfNummer)))
            {
                try
                {
                    if (RTFBK)
                    {
                        if (File.Exists(Path.Combine(RA.PoolPath, @"standard\bk" + ZBriefkopfNummer + ".rtf")))
                            rtf = File.ReadAllText(Path.Combine(RA.PoolPath, @"standard\bk" + ZBriefkopfNummer + ".rtf"), System.Text.Encoding.Default);
                        else
                            rtf = File.ReadAllText(Path.Combine(RA.DatPath, @"standard\bk" + ZBriefkopfNummer + ".rtf"), System.Text.Encoding.Default);
                    }
                    else
                    {
                        if (File.Exists(Path.Combine(RA.PoolPath, @"standard\texttk" + ZBriefkopfNummer + ".rtf")))
                            rtf = File.ReadAllText(Path.Combine(RA.PoolPath, @"standard\texttk" + ZBriefkopfNummer + ".rtf"), System.Text.Encoding.Default);
                        else
                            rtf = File.ReadAllText(Path.Combine(RA.DatPath, @"standard\texttk" + ZBriefkopfNummer + ".rtf"), System.Text.Encoding.Default);
                    }
                    // The empty Aktennummer variable is replaced by four document variables: the
                    // letterhead number, the address number, the file number and a Bemerkung with
                    // a single space.
                    if (rtf.Contains(@"{\*\docvar {Aktennummer}{}}")) {
                        // wenn Aktennummer im QMPS nicht gefüllt ist, benutze RABKNR, wird im Email-Stempel gebraucht
                        string sDocVals = "\r\n" +
                           @"{\*\docvar {RABKNR}{" + ZBriefkopfNummer.ToString() + @"}}" + "\r\n" +
                           @"{\*\docvar {Adressnummer}{" + Get_FeldVarValue(BKVar.ADRESSNUMMER) + @"}}" + "\r\n" +
                           @"{\*\docvar {Aktennummer}{" + Get_FeldVarValue(BKVar.AKTENNUMMER) + @"}}" + "\r\n" + 
                           @"{\*\docvar {Bemerkung}{ }}" + "\r\n";
                        rtf = rtf.Replace(@"{\*\docvar {Aktennummer}{}}", sDocVals);
                    }

                    int posDiffAdr = rtf.IndexOf("$DINAdresse");
                    // A marker at position 0 is not handled by this branch and falls through to
                    // the numbered placeholders below.
                    if (posDiffAdr > 0)
                    {

                        int posLastDiffAdr = rtf.LastIndexOf("$DINAdresse");
                        // Removes everything from the first marker up to the last one, leaving a
                        // single marker; with only one marker, nothing is removed.
                        rtf = rtf.Remove(posDiffAdr, posLastDiffAdr - posDiffAdr);
                        string sAdresse = Get_FeldVarValue(BKVar.ADRESSE).Replace("\r\n", "\r");
                        int sAdresselength = sAdresse.Split(new char[] { '\r' }).Length;
                        // Pads the address with leading empty lines until it has at least nine
                        // lines; a three-line address gets six leading breaks.
                        while (sAdresselength < 9)
                        {
                            sAdresse = "\r" + sAdresse;
                            sAdresselength = sAdresse.Split(new char[] { '\r' }).Length;
                        }

                        // The line breaks become RTF paragraph marks only after the padding,
                        // because the line count above depends on them.
                        sAdresse = sAdresse.Replace("\r", @"\par ");

                        rtf = rtf.Replace("$DINAdresse", sAdresse);
                    }
                    else
                    {
                        rtf = rtf.Replace("\r\n", "");
                        // Line breaks are removed first so that a placeholder and its \par stay
                        // next to each other; including \par keeps "$1" from matching "$10".
                        rtf = rtf.Replace("$1\\par", Get_FeldVarValue(BKVar.ADRESSE + "ZCode") + "\\par ");
                        rtf = rtf.Replace("$2\\par", Get_FeldVarValue(BKVar.ADRESSE + "ZName") + "\\par ");
                        rtf = rtf.Replace("$5\\par", Get_FeldVarValue(BKVar.ADRESSE + "ZZusatz") + "\\par ");
                        rtf = rtf.Replace("$3\\par", Get_FeldVarValue(BKVar.ADRESSE + "ZStrasse") + "\\par ");
                        // "$4a" and "$4b" are replaced before "$4", otherwise "$4" would consume
                        // their prefix.
                        rtf = rtf.Replace("$4a", Get_FeldVarValue(BKVar.ADRESSE + "ZAdresse1") + "\\par ");
                        rtf = rtf.Replace("$4b", Get_FeldVarValue(BKVar.ADRESSE + "ZOrt") + "\\par ");
                        rtf = rtf.Replace("$4", Get_FeldVarValue(BKVar.ADRESSE + "ZOrt") + "\\par ");
                    }

                    // Inserts the current date as day.month.four-digit year.
                    rtf = rtf.Replace("$6", DateTime.Now.ToString("dd.MM.yyyy"));
                    rtf = rtf.Replace("$7", Get_FeldVarValue(BKVar.AKTENNUMMER));
                    rtf = rtf.Replace("$8", Get_FeldVarValue(BKVar.DATUM));
                    rtf = rtf.Replace("$9", Get_FeldVarValue(BKVar.ANREDE));
                    rtf = rtf.Replace("$10", Get_FeldVarValue(BKVar.AKTENKURZBEZEICHNUNG));
                    // Placeholders $11 and $18 to $21 are always cleared.
                    rtf = rtf.Replace("$11", "");
                    // Line breaks in the subject become RTF paragraph marks, so a subject of
                    // several lines stays on several lines.
                    rtf = rtf.Replace("$12", Get_FeldVarValue(BKVar.BETREFF).Replace("\r\n", "\\par "));
                    rtf = rtf.Replace("$18", "");
                    rtf = rtf.Replace("$19", "");
                    rtf = rtf.Replace("$20", "");
                    rtf = rtf.Replace("$21", "");
                    rtf = rtf.Replace("$22", Get_FeldVarValue(BKVar.DURCHWAHL));

                    // The &bar marker becomes the barcode picture, or is removed when no barcode
                    // could be built.
                    rtf = rtf.Replace(@"&bar", get_bar_code_image());

                    return rtf;
                }
                catch (System.Exception ee)
                {
                    Logger.AppendEx(ee);
                    return "";
                }
            }
            else
            {
                return "";
            }





        }

        private string get_bar_code_image()
        {
            try
            {
                // Builds a 20-digit string from the file number and the address number: six digits
                // of running number, two of year, three of sub-file, six of address and "000".
                uiAktennummer aktennummer = new uiAktennummer(Get_FeldVarValue(BKVar.AKTENNUMMER), true, false);
                int adrnr;
                // A non-numeric address number gives no barcode, and the method returns an empty
                // string.
                if (int.TryParse(Get_FeldVarValue(BKVar.ADRESSNUMMER), out adrnr))
                {

                    System.Text.StringBuilder barcodeStr = new System.Text.StringBuilder(aktennummer.LaufendeNummer.ToString("000000"));
                    // Only the last two digits of the year are used; for example, a year ending in
                    // 87 writes "87".
                    barcodeStr.Append((aktennummer.Jahrgang % 100).ToString("00"));
                    barcodeStr.Append(aktennummer.UnteraktenNummer.ToString("000"));
                    barcodeStr.Append(adrnr.ToString("000000"));
                    barcodeStr.Append("000");
                    // Code 128 set C encodes pairs of digits, which fits the even, all-digit
                    // length of the string.
                    System.Drawing.Image barcode = galvolin.ui.barcode.Code128Rendering.MakeBarcodeImage("C", barcodeStr.ToString(), 1, false);
                    System.IO.MemoryStream ms = new System.IO.MemoryStream();
                    barcode.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    byte[] bmpBytes = ms.ToArray();
                    // The PNG bytes are written as one continuous hex string, the form that \pict
                    // expects after \hex.
                    string barCodeHex = BitConverter.ToString(bmpBytes, 0).Replace("-", string.Empty);
                    // \picw and \pich are set to the image's pixel width and height.
                    string BarCodeRTF = @"{\pict\pngblip" + @"\picw" + barcode.Width.ToString() + @"\pich" + barcode.Height.ToString() + @"\hex " + barCodeHex + @"}";

                    return BarCodeRTF;
                }

            }
            catch (System.Exception ex)
            {
                Logger.AppendEx("get_bar_code_image", ex);
            }
            return "";

        }

        public string ToText() { return ToText(false); }
        public string ToText(bool bSelectionOnly) { return "not implemented"; }

        #endregion
    }
}
