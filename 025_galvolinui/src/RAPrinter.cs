/*
 * Collects printable content in an internal PDoc and prints it through this PrintDocument, keeping
 * a set of properties and methods to which an older, VB6-style calling code is bound. Content
 * comes in two kinds: RTF or text blocks held in aktRTF, and WDM forms held in m_frmWdm as
 * RepData; m_FileTypeRTF decides which kind BChangeBlock and BPrintBlockPage work on. RTF blocks
 * reach the PDoc only in BPrintBlockPage, while forms and letterheads are added as soon as they
 * are loaded; PDrucken or CPrintFormular then set header and footer and print everything
 * collected. Printer and tray choices are matched against lists from UIGlobalVars, and
 * OnQueryPageSettings applies the stored tray to each page. The constructors must create the PDoc
 * before any other member is used, and setting PSpezial to false empties it for the next document.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using galvolin.ui.wdm;

namespace galvolin.ui
{
	/// <summary>
	/// RAPrinter - Component
	/// </summary>
	[ToolboxBitmap(typeof(galvolin.ui.UIGlobalVars), "galvolin.ui.Resources.RAPrinter.bmp")]
	[Description("SELVOLIO NET RAPrinter")]
	public class RAPrinter : PrintDocument
	{
		/// <summary>
		/// Legt fest oder fragt ab, ob sich der gedruckte Inhalt unter dem
		/// festen Briefkopf aufhören soll
		/// </summary>
		public bool Header = false;

		/// <summary>
		/// zu druckender Kopftext
		/// </summary>
		public string HText = "";

		/// <summary>
		/// Legt fest oder fragt ab, ob sich der gedruckte Inhalt über dem
		/// festen Briefkopf aufhören soll
		/// </summary>
		public bool Footer = false;

		/// <summary>
		/// zu druckender Fußtext
		/// </summary>
		public string FText = "";

		/// <summary>
		/// Nummer des Briefkopfes
		/// </summary>
		public int ZBriefkopfNummer = 0;

		/// <summary>
		/// Anrede bei der Ausgabe von Briefapramtern 
		/// (Briefkopf und Adresse werden nicht gedruckt)
		/// </summary>
		public bool ZAnredeNicht = false;

		/// <summary>
		/// Adressnummer für die Ausgabe von Briefkopfparamtern;
		/// gültige Adressnummer vorausgesetzt, so werden die fehlenden
		/// Paramter aus der Adresse gezogen
		/// </summary>
		public string ZAdressNummer = "";  // Adressnummer gegeben Daten aus der Adresse holen

		/// <summary>
		/// Aktennummer für die Ausgabe von Briefkopfparamtern;
		/// gültige Aktennummer vorausgesetzt, so werden die fehlenden
		/// Paramter aus der Akte gezogen
		/// </summary>
		public string ZAktenNummer = "";   // Aktennummer gegeben Daten aus der Akte holen

		/// <summary>
		/// Form ausdrucken im Fax-Modus
		/// </summary>
		public string ZTeleFax = "";   // Fax Drucken (mit Adresse und Versandkarte)

		/// <summary>
		/// Kurzbezeichnung der Akte nicht drucken
		/// </summary>
		public int ZAktenkurzNicht = 0; // Aktenkurzbezeichnung nicht drucken

		/// <summary>
		/// Codebuchstabe aus der Adresse hinter dem Namen nicht drucken
		/// </summary>
		public bool ZCodeNicht = false;      // Codebuchstabe aus der Adresse hinter dem Namen nicht drucken

        //Rechnungsnummer
        public string ZRechnungsNummer = "";
        //Aktenkurzbezeichnung
        public string ZAktenkurzbezeichnung = "";
        //Name
        public string ZName = "";
        //Straße
        public string ZStrasse = "";
        //Ort
        public string ZOrt = "";
        //Anrede
        public string ZAnrede = "";
        //Code
        public string ZCode = "";
        /// <summary>
        /// Extra address lines that PDruckeBriefKopf places between the name and the street, and
        /// between the street and the town.
        /// </summary>
        public string ZZusatz = "";
        public string ZAdresse1 = "";
        //USt-Nr.
        public string ZUStNr = "";
        //Betreff
        public string ZBetreff1 = "";
        //Betreff
        public string ZBetreff2 = "";
        //Betreff
        public string ZBetreff3 = "";

        /// <summary>
        /// Backing field of PSpezial; only a write of false has an effect on the document.
        /// </summary>
        private bool _pSpezial = false;

        /// <summary>
        /// Name der Instanz des RAPrinters
        /// </summary>
        private string _Name = "";

        /// <summary>
        /// Position der Komponente (es ist kein Control, also die Position im Designer)
        /// </summary>
        private Point _Location;

        /// <summary>
        /// Das interne PDoc
        /// </summary>
        private PDoc _pdoc;

        /// <summary>
        /// für BRIEFK / PBriefkopfDrucken (WBK-Struktur)
        /// </summary>
        private RepData m_frmWdm;

        /// <summary>
        /// Name of the chosen paper tray; it stays null until PTray is first set, and
        /// OnQueryPageSettings does nothing while it is null.
        /// </summary>
        private string m_inputTrayName;

        /// <summary>
        /// einige private Membervariablen
        /// </summary>
        private bool m_FileTypeRTF;
        /// <summary>
        /// Current RTF or text block; each RTF or text load replaces it, and it is added to the
        /// PDoc only by BPrintBlockPage.
        /// </summary>
        private XPRtf aktRTF;

        /// <summary>
        /// Page limit set through PrintUntilPage or GSonderFunktion and reset to 0 by PStartDoc and
        /// by setting PSpezial to false.
        /// </summary>
        private int m_print_until_page = 0;

        /// <summary>
        /// Liste mit Druckern
        /// </summary>
        private List<string> m_printer_list;

        /// <summary>
        /// Liste mit Schächten (des ausgewählten Druckers)
        /// </summary>
        private List<string> m_tray_list;

        /// <summary>
        /// Container created in InitializeComponent and disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// The overloads differ only in extra flags that are not used; every one ends in the
        /// three-argument version, with 1 as the number when none is given.
        /// </summary>
        public void BLoadBlockFile(string File, bool b)
        {
            BLoadBlockFile(File, 1, b);
        }
        public void BLoadBlockFile(string File, bool b, bool c)
        {
            BLoadBlockFile(File, 1, b);
        }
        public void BLoadBlockFile(string File, int i, bool b, bool c)
        {
            BLoadBlockFile(File, i, b);
        }
        public void BLoadBlockFile(string file, int i, bool b)
        {
            // Picks the loader by extension, regardless of case: ".rtf" is read as rich text,
            // ".txt" as plain text, and any other file is handled as a WDM form.
            switch (Path.GetExtension(file).ToLower())
            {
                case ".rtf":
                    aktRTF = new XPRtf();
                    m_FileTypeRTF = true;
                    aktRTF.LoadFile(file, RichTextBoxStreamType.RichText);
                    break;
                case ".txt":
                    aktRTF = new XPRtf();
                    m_FileTypeRTF = true;
                    // The text file is decoded as code page 850 (DOS Western European), not as the
                    // system default.
                    aktRTF.Text = File.ReadAllText(file, Encoding.GetEncoding(850));
                    break;
                default:
                    // Other files go to the form loader with an empty pool path and form type 3;
                    // its result is dropped, and the form is added to the PDoc at once.
                    CLoadWDMFormular("", file, 3);
                    break;
            }
        }
        /// <summary>
        /// Both BLoadBlock overloads ignore their number or flag arguments and start a new
        /// plain-text block from the given string.
        /// </summary>
        public void BLoadBlock(string Text, int i, int j, int k)
        {
            aktRTF = new XPRtf();
            m_FileTypeRTF = true;
            aktRTF.Text = Text;
        }
        public void BLoadBlock(string Text, int i, bool j, bool k)
        {
            aktRTF = new XPRtf();
            m_FileTypeRTF = true;
            aktRTF.Text = Text;
        }
        public void BChangeBlock(string Variable, string Value)
        {
            if (m_FileTypeRTF)
            {
                // Works on the raw RTF markup, so the variable must appear there verbatim; every
                // occurrence is replaced.
                aktRTF.Rtf = aktRTF.Rtf.Replace(Variable, Value);
            }
            else
            {
                // Without an RTF block, the change goes to the loaded form, which must exist.
                CChangeFormular(Variable, Value);
            }
        }
        /// <summary>
        /// Both arguments are unused and the result is always 0. For RTF blocks it replaces
        /// placeholders and queues the block; for forms it prints at once.
        /// </summary>
        public int BPrintBlockPage(int i, bool b)
        {
            int frist = 0;
            if (m_FileTypeRTF)
            {
                _pdoc.PrintDocument = this;
                // "$WZ" in the markup becomes the currency sign from RA.
                aktRTF.Rtf = aktRTF.Rtf.Replace("$WZ", RA.EuroZeichen);

				// "^Frist" is 6 characters long, so the day count starts at pos + 6. Two
				// characters are tried first, then one: "^Frist14" gives 14, while "^Frist7\par"
				// fails on "7\" and then gives 7. If neither parses, pos is set to 0 and the loop
				// does not run.
				int pos = aktRTF.Rtf.IndexOf("^Frist");
				string fristtage = aktRTF.Rtf.Substring(pos + 6, 2);
				int tage;
				if (!int.TryParse(fristtage, out tage))
				{
					fristtage = aktRTF.Rtf.Substring(pos + 6, 1);
					if (!int.TryParse(fristtage, out tage))
					{
						pos = 0;
					}
				}
				// Each round replaces one day count, then searches again for the next remaining
				// "^Frist". With today plus 7 days, every "^Frist7" becomes that date in the
				// current culture's short date format.
				while (pos > 0)
				{
					// Replaces every "^Frist" + this day count at once (also written "05"); one with more
					// digits ("^Frist14" when "^Frist1" is replaced) is left for its own turn.
					aktRTF.Rtf = System.Text.RegularExpressions.Regex.Replace(aktRTF.Rtf, @"\^Frist0*" + tage + @"(?!\d)", DateTime.Today.AddDays(tage).ToShortDateString());

					// After the replacement, the next "^Frist" left in the markup is parsed the
					// same way; when none is left, or its count does not parse, the loop ends.
					pos = aktRTF.Rtf.IndexOf("^Frist");
					fristtage = aktRTF.Rtf.Substring(pos + 6, 2);
					if (!int.TryParse(fristtage, out tage))
					{
						fristtage = aktRTF.Rtf.Substring(pos + 6, 1);
						if (!int.TryParse(fristtage, out tage))
						{
							pos = 0;
						}
					}
				}

                // The block is queued only here, so replacements made after this call no longer
                // reach the printed copy.
                _pdoc.Add(aktRTF);
            }
            else
            {
                // Unlike the RTF branch, a form is printed straight away together with everything
                // already in the PDoc.
                CPrintFormular();
            }
            return frist;
        }
        /// <summary>
        /// The page number is ignored; the value comes from the current form, so a form must be
        /// loaded.
        /// </summary>
        public string ZBKPlatzhalter(int page, string variable)
        { return CGetFormular(variable); }

        /// <summary>
        /// Loads letterhead BRIEFK&lt;number&gt;.WBK from RA.DatPath, fills its field variables
        /// from the Z fields, and queues it in the PDoc without printing.
        /// </summary>
        public void PDruckeBriefKopf()
        {
            RepData repdat = new RepData();
            repdat.LoadWdmFrm(RA.DatPath, "BRIEFK" + ZBriefkopfNummer.ToString() + ".WBK", 1);
            repdat.ZBriefkopfNummer = ZBriefkopfNummer.ToString();
            // Builds the address from six fields in a fixed order, one per line, so that empty
            // fields can be dropped below.
            string adresse = ZCode + "\r\n" + ZName + "\r\n" + ZZusatz + "\r\n" + ZStrasse + "\r\n" + ZAdresse1 + "\r\n" + ZOrt;

			// The address field always has six lines. Non-empty lines are copied to the end, so
			// the address sits at the bottom. Example: only name, street and town set gives [null,
			// null, null, name, street, town]. Join writes the nulls as empty lines, which yields
			// three blank lines first.
			string[] feldvar = new string[6];
        	var adrvars = adresse.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
			Array.Copy(adrvars, 0, feldvar, feldvar.Length - adrvars.Length, adrvars.Length);

        	// Each address part is also set separately, under the ADRESSE prefix plus the field
        	// name, for letterheads that place the parts one by one.
        	repdat.Set_FeldVarValue(BKVar.ADRESSE + "ZCode", ZCode);
            repdat.Set_FeldVarValue(BKVar.ADRESSE + "ZName", ZName);
            repdat.Set_FeldVarValue(BKVar.ADRESSE + "ZZusatz", ZZusatz);
            repdat.Set_FeldVarValue(BKVar.ADRESSE + "ZStrasse", ZStrasse);
            repdat.Set_FeldVarValue(BKVar.ADRESSE + "ZAdresse1", ZAdresse1);
            repdat.Set_FeldVarValue(BKVar.ADRESSE + "ZOrt", ZOrt);
			repdat.Set_FeldVarValue(BKVar.ADRESSE, string.Join("\r\n", feldvar));
        	repdat.Set_FeldVarValue(BKVar.ANREDE, ZAnrede);
            repdat.Set_FeldVarValue(BKVar.USTNR, ZUStNr);
            repdat.Set_FeldVarValue(BKVar.AKTENKURZBEZEICHNUNG, ZAktenkurzbezeichnung);
            repdat.Set_FeldVarValue(BKVar.AKTENNUMMER, ZAktenNummer);
            repdat.Set_FeldVarValue(BKVar.RECHNUNGSNUMMER, ZRechnungsNummer);
            // The date is always today in the current culture's short format.
            repdat.Set_FeldVarValue(BKVar.DATUM, DateTime.Today.ToShortDateString());
            // The three subject lines are joined even when some are empty, so the subject always
            // spans three lines.
            repdat.Set_FeldVarValue(BKVar.BETREFF, ZBetreff1 + "\r\n" + ZBetreff2 + "\r\n" + ZBetreff3);
            _pdoc.Add(repdat);
        }
        /// <summary>
        /// Uses the user pool when its "formular" subfolder holds the file, and RA.DatPath
        /// otherwise. The base path, not the folder, is passed on, with form type 2.
        /// </summary>
        public bool CLoadFormular(string fileName)
        {
            string poolPath = RA.PoolPath;
            if (!File.Exists(Path.Combine(poolPath, "formular", fileName)))
            {
                poolPath = RA.DatPath;
            }
            return CLoadWDMFormular(poolPath, fileName, 2);
        }
        /// <summary>
        /// Same as the three-argument version with form type 0. Each load replaces m_frmWdm, but
        /// earlier forms stay in the PDoc and are printed too.
        /// </summary>
        public bool CLoadWDMFormular(string poolPath, string fileName)
        {
            m_frmWdm = new RepData();
            m_frmWdm.FormularTyp = 0;
            bool b = m_frmWdm.LoadWdmFrm(poolPath, fileName, 0);
            _pdoc.Add(m_frmWdm);
            return b;
        }
        /// <summary>
        /// The form is added to the PDoc whether or not LoadWdmFrm reports success; only the result
        /// tells the caller.
        /// </summary>
        public bool CLoadWDMFormular(string PoolPath, string FileName, int FormularType)
        {
            m_frmWdm = new RepData();
            m_frmWdm.FormularTyp = FormularType;
            bool b = m_frmWdm.LoadWdmFrm(PoolPath, FileName, FormularType);
            _pdoc.Add(m_frmWdm);
            return b;
        }
        /// <summary>
        /// Needs a form loaded first; otherwise m_frmWdm is null and the call throws.
        /// </summary>
        public void CChangeFormular(string VarName, string Value)
        {
            m_frmWdm.Set_FeldVarValue(VarName, Value);
        }
        public string CGetFormular(string VarName)
        {
            return m_frmWdm.Get_FeldVarValue(VarName);
        }
        /// <summary>
        /// Prepares the current form, if any, then prints like PDrucken.
        /// </summary>
        public void CPrintFormular()
        {
            if (m_frmWdm != null)
            {
                m_frmWdm.PrintInit();
            }
            // Hands this PrintDocument, the header and footer flags and the title to the PDoc
            // before it prints.
            _pdoc.SetPrintDoc(this);
            _pdoc.PrintFooter = Footer;
            _pdoc.Title = HText;
            _pdoc.PrintHeader = Header;
            _pdoc.Print();
        }
        /// <summary>
        /// Called last in each constructor; every member that uses _pdoc depends on it.
        /// </summary>
        private void initPDoc()
        {
            _pdoc = new PDoc();
        }
        [Category("galvolin.ui")]
        [DefaultValue(null)]
        [Description("PDoc des RAPrinters - wird hauptsächlich für die VB6-Kompatibilität benutzt")]
        public PDoc PDoc
        {
            get
            {
                return _pdoc;
            }
        }
        [Category("galvolin.ui")]
        [DefaultValue("")]
        [Description("Name der Instanz des RAPrinters")]
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }
        }
        [Category("galvolin.ui")]
        [Description("Position der Komponente (es ist kein Control, also die Position im Designer)s")]
        public Point Location
        {
            get
            {
                return _Location;
            }
            set
            {
                _Location = value;
            }
        }
        /// <summary>
        /// kopiert das private Interne PDoc in die Zwischenablage
        /// </summary>
        [Category("galvolin.ui")]
        [Description("privates PDoc ins Clipboard kopieren")]
        public void PClipBoard(int i)
        {
            // The argument is not used.
            _pdoc.ToClipboard();
        }
        /// <param name="i">-</param>
        /// <param name="FileName">Name der Datei, nach der das PDoc in Rtf ausgeben wird</param>
        [Category("galvolin.ui")]
        [Description("privates PDoc als Rtf ausgeben")]
        public void PRtfFile(int i, string FileName)
        {
            // Overwrites the file with the PDoc's RTF, written as UTF-8 by File.WriteAllText.
            System.IO.File.WriteAllText(FileName, _pdoc.ToRtf());
        }
        /// <summary>
        /// neue Seite beginnen
        /// </summary>
        [Category("galvolin.ui")]
        [Description("neue Seite beginnen")]
        public void PNewPage()
        {
            _pdoc.Add(new PONewPage());
        }
        /// <summary>
        /// The argument is not used; prints everything collected so far with the current header and
        /// footer settings.
        /// </summary>
        public void PDrucken(int i)
        {
            _pdoc.SetPrintDoc(this);
            _pdoc.PrintFooter = Footer;
            _pdoc.Title = HText;
            _pdoc.PrintHeader = Header;
            _pdoc.Print();
        }
        public string ToHTML()
        {
            return _pdoc.ToHTML();
        }
        /// <summary>
        /// Falls PSpezial auf FALSE gesetzt wird, wird das interne PDoc gelöscht
        /// und initialisiert
        /// </summary>
        [DefaultValue(false)]
        [Description("Falls PSpezial auf FALSE gesetzt wird, wird das interne PDoc gelöscht und initialisiert")]
        public bool PSpezial
        {
            get
            {
                return _pSpezial;
            }
            // Writing false clears the PDoc, drops the form and resets the page limit, even when
            // the value was already false. Writing true only stores it. The RTF block in aktRTF is
            // kept.
            set
            {
                _pSpezial = value;
                if (!_pSpezial)
                {
                    _pdoc.Clear();
                    m_frmWdm = null;
                    PrintUntilPage = 0;
                }
            }
        }

        public float PLogOffsetX
        {
            get
            {
                return _pdoc.OffsetX;
            }
            set
            {
                // The offset is passed to the PDoc only when it changes.
                if (_pdoc.OffsetX != value)
                {
                    _pdoc.OffsetX = value;
                }
            }
        }

        public float PLogOffsetY
        {
            get
            {
                return _pdoc.OffsetY;
            }
            set
            {
                if (_pdoc.OffsetY != value)
                {
                    _pdoc.OffsetY = value;
                }
            }
        }

        /// <summary>
        /// Fragt ab, ob das Dokument im Porträt-Format ausgegeben wird.
        /// </summary>
        public bool PPortrait
        {
            get
            {
                // Portrait is the inverse of the page settings' Landscape flag.
                return !DefaultPageSettings.Landscape;
            }
            set
            {
                DefaultPageSettings.Landscape = !value;
            }
        }
        /// <summary>
        /// These properties keep the old interface: the getters return fixed values and the setters
        /// discard what they get.
        /// </summary>
        public bool PEloAkt
        {
            get
            {
                return false;
            }
            set
            {
                //Dummy
            }
        }
        public bool PFFAuto
        {
            get
            {
                return false;
            }
            set
            {
                //Dummy
            }
        }
        public string PFont
        {
            get
            {
                return "";
            }
            set
            {
                //Dummy
            }
        }
        public int PFontSize
        {
            get
            {
                return 0;
            }
            set
            {
                //Dummy
            }
        }

        /// <summary>
        /// [-] Dummy
        /// Legt fest oder fragt ab, ob das Dokument im Duplex ausgegeben wird.
        /// </summary>
        public bool PDuplex
        {
            get
            {
                return false;
            }
            set
            {
                //Dummy
            }
        }

        /// <summary>
        /// Legt fest oder fragt ab, ob das Dokument im Duplex-Modus ausgegeben wird.
        /// </summary>
        public bool PDuplexOn
        {
            get
            {
                // Only vertical duplex reads as on; a printer set to horizontal duplex reads as
                // off, and writing false sets simplex.
                return DefaultPageSettings.PrinterSettings.Duplex == Duplex.Vertical;
            }
            set
            {
                if (value)
                {
                    DefaultPageSettings.PrinterSettings.Duplex = Duplex.Vertical;
                }
                else
                {
                    DefaultPageSettings.PrinterSettings.Duplex = Duplex.Simplex;
                }
            }
        }
        /// <summary>
        /// Kept for the interface; it always reads 0 and ignores writes.
        /// </summary>
        public int GColSpace
        {
            get
            {
                return 0;
            }
            set
            {
                //Dummy
            }
        }
        #region Event-Defs
        /// <summary>
        /// hinterlegtes Event für PName
        /// </summary>
        [Category("galvolin.ui")]
        [Description("Wird ausgelöst, nachdem ein Drucker zugewiesen wurde")]
        public event EventHandler PNameChanged;
        /// <summary>
        /// hinterlegtes Event für PTray
        /// </summary>
        [Category("galvolin.ui")]
        [Description("Wird ausgelöst, nachdem ein Schacht zugewiesen wurde")]
        public event EventHandler PTrayChanged;
        #endregion
        /// <summary>
        /// standard ctor
        /// </summary>
        public RAPrinter()
        {
            // Order matters: the container is made first, then the margins and the printer lists,
            // and the PDoc last.
            InitializeComponent();
            initCtrl();
            initPDoc();
        }
        /// <summary>
        /// ctor
        /// </summary>
        /// <param name="container"></param>
        public RAPrinter(System.ComponentModel.IContainer container)
        {
            // Registers with the designer's container so that the component is disposed along with
            // the container.
            container.Add(this);
            InitializeComponent();
            initCtrl();
            initPDoc();
        }
        /// <summary>
        /// einige interne Variablen initialisieren
        /// </summary>
        private void initCtrl()
        {
            // Page margins are in hundredths of an inch, so each side is half an inch.
            DefaultPageSettings.Margins = new Margins(50, 50, 50, 50);
            // The tray list starts with the trays of the printer the settings name at
            // construction.
            m_tray_list = UIGlobalVars.GetTrayList(PrinterSettings.PrinterName);
            m_printer_list = UIGlobalVars.GetPrinterList();
        }
        /// <summary>
        /// Gibt zurück und legt fest, den gewählten Drucker (per Namen)
        /// </summary>
        [Category("galvolin.ui")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue("")]
        [Description("Gibt zurück und legt fest, den gewählten Drucker (per Namen)")]
        public string PName
        {
            get
            {
                return PrinterSettings.PrinterName;
            }
            // A name not found in the printer list leaves the printer unchanged. If the resulting
            // settings are invalid, PStandard is tried, then the previous printer. The tray list
            // is refreshed for whichever printer remains. PNameChanged fires only if the final
            // settings are valid, and when the name changed or the requested name was not in the
            // list.
            set
            {
                if (PrinterSettings.PrinterName != value)
                {
                    string sLastPrinter = PrinterSettings.PrinterName;
                    bool bFound = false;
                    if (m_printer_list.Contains(value))
                    {
                        PrinterSettings.PrinterName = value;
                        bFound = true;
                    }
                    if (!PrinterSettings.IsValid)
                    {
                        PrinterSettings.PrinterName = PStandard;
                    }
                    if (!PrinterSettings.IsValid)
                    {
                        PrinterSettings.PrinterName = sLastPrinter;
                    }
                    m_tray_list = UIGlobalVars.GetTrayList(PrinterSettings.PrinterName);
                    if (PrinterSettings.IsValid)
                    {
                        if (PrinterSettings.PrinterName != sLastPrinter || !bFound)
                        {
                            firePNameChanged();
                        }
                    }
                }
            }
        }
        /// <summary>
        /// After the handlers run, the stored tray name is applied to the new printer through
        /// PTray; this happens only when a handler is attached.
        /// </summary>
        private void firePNameChanged()
        {
            EventHandler handler = PNameChanged;
            if (handler != null)
            {
                handler(this, new EventArgs());
                PTray = m_inputTrayName;
            }
        }
        /// <summary>
        /// Gibt den Namen des Standard-Druckers zurück.
        /// </summary>
        [Category("galvolin.ui")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue("")]
        [Description("Gibt den Namen des Standard-Druckers zurück.")]
        public string PStandard
        {
            get
            {
                return DefaultPageSettings.PrinterSettings.PrinterName;
            }
        }
        /// <summary>
        /// Gibt den Namen des Standard-Schachtes zurück.
        /// </summary>
        [Category("galvolin.ui")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue("")]
        [Description("Gibt den Namen des Standard-Schachtes zurück.")]
        public string PStandardTray
        {
            // Always returns an empty string.
            get
            {
                try
                {
                    return "";
                }
                catch
                {
                    return "";
                }
            }
        }
        /// <summary>
        /// When true, PTray stores the name without matching it against the printer's paper sources
        /// and always raises PTrayChanged.
        /// </summary>
        public bool PTrayNoCheck { get; set; }
        /// <summary>
        /// Legt fest oder gibt zurück, den Index den ausgewählten Schacht. (bei Namen)
        /// </summary>
        [Category("galvolin.ui")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue("")]
        [Description("Legt fest oder gibt zurück, den Index den ausgewählten Schacht. (bei Namen)")]
        public string PTray
        {
            get
            {
                return m_inputTrayName;
            }
            set
            {
                // A null or empty name is stored as "", so later comparisons never meet null.
                if (m_inputTrayName != value || m_inputTrayName == null)
                {
                    if (string.IsNullOrEmpty(value))
                    {
                        m_inputTrayName = "";
                    }
                    else
                    {
                        m_inputTrayName = value;
                    }
                }
                if (!PTrayNoCheck)
                {
                    // Nothing happens, and no event fires, when the name already equals the
                    // current source exactly. Otherwise the sources are searched without regard to
                    // case or surrounding spaces. If none matches, the name falls back to the
                    // current source.
                    if (m_inputTrayName != PrinterSettings.DefaultPageSettings.PaperSource.SourceName.Trim())
                    {
                        bool bFound = false;
                        foreach (PaperSource aktSource in PrinterSettings.PaperSources)
                        {
                            if (aktSource.SourceName.ToUpper().Trim() == m_inputTrayName.ToUpper().Trim())
                            {
                                PrinterSettings.DefaultPageSettings.PaperSource = aktSource;
                                bFound = true;
                                break;
                            }
                        }
                        if (!bFound)
                        {
                            m_inputTrayName = PrinterSettings.DefaultPageSettings.PaperSource.SourceName.Trim();
                        }
                        // The event fires only for valid settings. If the chosen source differs
                        // from the stored name, ignoring case and spaces, the stored name is
                        // replaced by the source's own name.
                        if (PrinterSettings.IsValid)
                        {
                            if (PrinterSettings.DefaultPageSettings.PaperSource.SourceName.ToUpper().Trim() != m_inputTrayName.ToUpper().Trim())
                            {
                                m_inputTrayName = PrinterSettings.DefaultPageSettings.PaperSource.SourceName.Trim();
                            }
                            firePTrayChanged();
                        }
                    }
                }
                else
                {
                    firePTrayChanged();
                }
            }
        }
        /// <summary>
        /// Runs for each page. If the stored tray differs from the page's source, the matching
        /// source is set; without a match, the page keeps its source.
        /// </summary>
        protected override void OnQueryPageSettings(QueryPageSettingsEventArgs e)
        {
            if (m_inputTrayName != null)
            {
                if (m_inputTrayName.ToUpper().Trim() != e.PageSettings.PaperSource.SourceName.ToUpper().Trim())
                {
                    foreach (PaperSource aktSource in PrinterSettings.PaperSources)
                    {
                        if (aktSource.SourceName.ToUpper().Trim() == m_inputTrayName.ToUpper().Trim())
                        {
                            e.PageSettings.PaperSource = aktSource;
                            break;
                        }
                    }
                }
            }
        }
        private void firePTrayChanged()
        {
            EventHandler handler = PTrayChanged;
            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }
        /// <summary>
        /// Legt fest oder gibt zurück, den Index des ausgewählten Schachtes.
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(-1)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Description("Legt fest oder gibt zurück, den Index des ausgewählten Schachtes.")]
        public int PTrayNr
        {
            // Returns the tray's position in the list, or -1 when no tray is stored or the name is
            // not in the list; the lookup compares case-sensitively.
            get
            {
                // The tray list holds the paper sources of the current printer.
                if (m_tray_list != null)
                {
                    if (m_tray_list.Contains(m_inputTrayName))
                    {
                        return m_tray_list.IndexOf(m_inputTrayName);
                    }
                }
                return -1;
            }
            // An index outside the list is ignored; a valid one goes through PTray with all its
            // checks and its event.
            set
            {
                if (m_tray_list != null)
                {
                    if (value >= 0 && value < m_tray_list.Count)
                    {
                        PTray = m_tray_list[value];
                    }
                }
            }
        }
        /// <summary>
        /// Legt fest oder gibt zurück, bis zu welcher Seite gedruckt werden soll
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(0)]
        [Description("Legt fest oder gibt zurück, bis zu welcher Seite gedruckt werden soll")]
        public int PrintUntilPage
        {
            get
            {
                return m_print_until_page;
            }
            set
            {
                m_print_until_page = value;
            }
        }
        /// <param name="key_1">Taste 1</param>
        /// <param name="key_2">Taste 2</param>
        /// <param name="key_3">Taste 3</param>
        public void GSonderFunktion(Keys key_1, Keys key_2, Keys key_3, string code)
        {
            // Only the key sequence W, D, M has an effect: the code is taken as the page limit,
            // and a code that is not a number gives 0.
            if (key_1 == Keys.W)
            {
                if (key_2 == Keys.D)
                {
                    if (key_3 == Keys.M)
                    {
                        if (!int.TryParse(code, out m_print_until_page))
                        {
                            m_print_until_page = 0;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Starting a document only resets the page limit; the title is not used.
        /// </summary>
        public void PStartDoc(string Title)
        {
            m_print_until_page = 0;
        }
        public void PEndDoc()
        {
            //Dummy
        }
        /// <summary>
        /// components standard dispose function
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Frees the component container only when called from Dispose(), not from the
            // finalizer; the base class always runs its own cleanup.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }
    }
}
