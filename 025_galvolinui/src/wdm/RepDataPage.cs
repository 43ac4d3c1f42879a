/*
 * Loads one form page from a line-based text file and keeps it as a list of report elements that
 * can be filled, disabled, painted or exported. LoadWdmFrm first reads a header block up to "end
 * kopf" for the text area, orientation and guide line lists. It then reads "feld" … "end feld"
 * blocks of key=value lines into RepElemenetBaseData records, maps special field types onto plain
 * variables and records each variable name in a page dictionary. The records are wrapped into
 * concrete element classes in RepElemList, which the lookup, paint and XML/HTML export methods all
 * work on, so LoadWdmFrm must succeed before they have anything to act on.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Drawing;
using System.Timers;
using Control = System.Windows.Forms.Control;
using Timer = System.Timers.Timer;

namespace galvolin.ui.wdm
{
	public class RepDataPage
	{

		/// <summary>
		/// Payload of VarChanged: the variable name of the element that changed and its current
		/// text.
		/// </summary>
		public class VarChangedEventArgs : EventArgs
		{
			public string VarName;
			public string Text;
		}
		public delegate void VarChangedEvent(object sender, VarChangedEventArgs e);

        public class SeiteDurchExEventArgs : EventArgs
        {
            public int Richtung;
            public bool FocusBeibehalten;
        }


		#region public properties
		[System.ComponentModel.Category("galvolin.ui")]
		public event VarChangedEvent VarChanged;

		[System.ComponentModel.Category("galvolin.ui")]
		[System.ComponentModel.DefaultValue("")]
		[System.ComponentModel.Description("Gibt zurück oder setzt, den Dateinamen der Formularseite")]
		public string FileName
		{
			// Holds the lowercased and possibly page-rewritten name set by LoadWdmFrm, or whatever
			// was assigned directly.
			get { return m_file_name; }
			set
			{
				if (m_file_name != value)
				{
					m_file_name = value;
				}
			}
		}
		#endregion public properties
		#region Variables
        public bool Landscape;
        /// <summary>
        /// Header-defined text area; LoadWdmFrm stores its position and size as file values times
        /// 10, and its font size times 1.2.
        /// </summary>
        public SubArea TextArea = new SubArea();
        /// <summary>
        /// Concrete elements built from the last successful load; every lookup, paint and export
        /// method iterates this list in order.
        /// </summary>
        internal List<RepElemenetBaseClass> RepElemList= new List<RepElemenetBaseClass>();
        private string m_file_name;
		/// <summary>
		/// Variable name to initial text, only ever added to in LoadWdmFrm, so a name keeps the
		/// text of the first field that declared it.
		/// </summary>
		private Dictionary<string, string> m_page_vars = new Dictionary<string, string>();
        /// <summary>
        /// Guide positions from "hilfsliniehorizontal"; FindClosest compares them against Left and
        /// Right values.
        /// </summary>
        private List<int> m_helplines_horiz = new List<int>();
        /// <summary>
        /// Guide positions from "hilfslinievertikal"; FindClosest compares them against Top and
        /// Bottom values.
        /// </summary>
        private List<int> m_helplines_vert = new List<int>();
        private string m_pool_path;
		private const bool m_print_helplines = false;

        /// <summary>
        /// Set by ToHTML from the ANREDE element; they keep their previous values when a page has
        /// no such element.
        /// </summary>
        public string HtmlFollowBlockStart = "";
        public string HtmlFollowBlockStop = "";
		#endregion Variables
		#region Methods
	
		// Anzahl Variablen auf der Seite holen:
		public int VarCount()
		{
			// Counts distinct variable names collected by LoadWdmFrm, including the BKVar names
			// mapped from special field types.
			return m_page_vars.Count;
		}
		public string VarList(int VarIndex)
		{
			// Returns the name at the given enumeration position of the dictionary; an index
			// outside 0..VarCount()-1 makes ElementAt throw.
			return m_page_vars.ElementAt(VarIndex).Key;

		}
		private void elemTextChanged(object sender, EventArgs e)
		{
			// The sender must be a RepElemenetBaseClass, otherwise the cast throws; its variable
			// name and text are forwarded to VarChanged subscribers.
			RepElemenetBaseClass elem = (RepElemenetBaseClass)sender;
			VarChangedEventArgs ae = new VarChangedEventArgs();
			ae.VarName = elem.VarName;
			ae.Text = elem.Text;
			if (VarChanged != null)
			{
				VarChanged(elem, ae);
			}

		}
		
		/// <summary>
		/// Returns false for an empty FileName or a file that does not exist, leaving RepElemList
		/// untouched; otherwise rebuilds RepElemList from the file and returns true.
		/// </summary>
		public bool LoadWdmFrm(string PoolPath, string FileName, int formularTyp, int currentPage)
		{
			char[] spl = { '=' };
			m_pool_path = PoolPath;
			if (FileName.Length > 0)
			{
				m_file_name = FileName.ToLower();
                // For a page above 0 the name is rewritten: for .eue/.al1/.rka the leading
                // characters are replaced by the page number ("1abc.eue", page 12 gives
                // "12bc.eue"); otherwise everything after '#' becomes the page in two hex digits
                // ("form#01", page 10 gives "form#0A").
                if (currentPage > 0)
                {
					if (m_file_name.EndsWith(".eue") || m_file_name.EndsWith(".al1") || m_file_name.EndsWith(".rka"))
					{
						m_file_name = currentPage.ToString() + m_file_name.Substring(currentPage.ToString().Length);
					}
					else
					{
						// Without a '#', IndexOf gives -1, so only the hex page number remains as
						// the name.
						m_file_name = m_file_name.Substring(0, m_file_name.IndexOf('#') + 1) + currentPage.ToString("X2");
					}
                }
                string file_path_name = PoolPath;
				// Type 1 reads from "standard", 2 from "formular", 3 appends the file name
				// straight to PoolPath without a separator, and any other value reads from
				// "ims\frm".
				if (formularTyp == 1)
					file_path_name += "\\standard\\";
				else if (formularTyp == 2)
					file_path_name += "\\formular\\";
				else if (formularTyp != 3)
					file_path_name += "\\ims\\frm\\";
				file_path_name += m_file_name;
				if (System.IO.File.Exists(file_path_name))
				{
					bool is_text_block = false;
					bool fontDefined = false;
					string sFontContent="";
					string sFontName="";
					Single lfHeight=9;
					bool lfBold = false;
					bool lfItalic = false;
					bool lfUnderline = false;
					bool lfCaps = false;
					bool m_helplines = false;
					// Numeric values of fontbold/fontitalic/fontunderline; -1 means unset. They
					// are not reset on "feld", so they carry over to later fields.
					int dummyBold = -1;
					int dummyItalic = -1;
					int dummyUnderline = -1;
					bool lastInBlockIsRect = false;
                    Landscape = false;

                    List<RepElemenetBaseData> RepElemDataList = new List<RepElemenetBaseData>();

                    RepElemList.Clear();


					string[] wdmData;

					// Read with the system's default ANSI code page.
					string[] pgContent = File.ReadAllLines(file_path_name, System.Text.Encoding.Default);
					int LineNr = 0;
					m_helplines_horiz.Clear();
					m_helplines_vert.Clear();
                    while (pgContent[LineNr].ToLower() != "end kopf" && LineNr < pgContent.Count() - 1)
					{
						LineNr++;
						// Each header line is split on '=', so "text.top=1.5" gives key "text.top"
						// and value "1.5".
						wdmData = pgContent[LineNr].Split(spl);
						string wdmDataName = wdmData[0].ToLower();
                        switch (wdmDataName)
                        {

								case "text.top":
									// Dots become commas before parsing with the current culture,
									// then the value is scaled by 10: "1.5" gives 15.
									TextArea.Top = (Single)(double.Parse(wdmData[1].Replace('.', ',')) * 10);
									break;
								case "text.left":
									TextArea.Left = (Single)(double.Parse(wdmData[1].Replace('.', ',')) * 10);
									break;
								case "text.width":
									TextArea.Width = (Single)(double.Parse(wdmData[1].Replace('.', ',')) * 10);
									break;
								case "text.height":
									TextArea.Height = (Single)(double.Parse(wdmData[1].Replace('.', ',')) * 10);
									break;
								case "text.font":
									TextArea.Font = wdmData[1].Trim();
									break;
								case "text.fontsize":
									// Scaled by 1.2, not by the 3.55 used for field font sizes.
									TextArea.FontSize = float.Parse(wdmData[1].Replace('.', ',')) * 1.2f;
									break;

                                case "quer":
                                    Landscape = wdmData[1].ToLower() == "j";
                                    break;
                                case "hilfsliniehorizontal":
									// Comma-separated integers; empty entries are skipped, so
									// "100,250," gives [100, 250].
									m_helplines_horiz = wdmData[1].Split(',').Where(s => !string.IsNullOrEmpty(s)).Select(s => int.Parse(s)).ToList();
									break;
								case "hilfslinievertikal":
									m_helplines_vert = wdmData[1].Split(',').Where(s => !string.IsNullOrEmpty(s)).Select(s => int.Parse(s)).ToList();
									break;

						}
					}
					RepElemenetBaseData wdmElem = new RepElemenetBaseData();
					// Body loop: control lines ("feld", "text", "end text", "end feld") are
					// matched case-insensitively as whole lines; anything else is either text
					// content or a key=value property of the current field.
					while (LineNr < pgContent.Count() - 1)
					{
						LineNr++;
						switch (pgContent[LineNr].ToLower())
						{
                            case "feld":
								// Starts a fresh field record and resets the per-field font state;
								// the dummy width values are left as they are.
								wdmElem = new RepElemenetBaseData();
								fontDefined = false;					
								lfBold = false;
								lfItalic = false;
								lfUnderline = false;
								lfCaps = false;
								m_helplines = false;
								wdmElem.Angle = 0;
								lfHeight = 9;
								break;

                            case "text":
                                // Until "end text", every line is collected verbatim into
                                // sFontContent instead of being parsed as a property.
                                is_text_block = true;
                                sFontContent = "";
                                break;
                            case "end text":
                                wdmElem.Text = sFontContent;
                                is_text_block = false;
                                break;
                            case "end feld":
								// Finalizes the field: special types are turned into Variable
								// fields bound to a fixed BKVar name and disabled, and each
								// variable name is registered once in m_page_vars.
								switch (wdmElem.Type)
								{
									case enumType.Variable :
										wdmElem.Enabled = true;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(wdmElem.VarName, wdmElem.Text);
										}
										break;
									case enumType.Aktenkurzbezeichnung:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.AKTENKURZBEZEICHNUNG;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.AKTENKURZBEZEICHNUNG, wdmElem.Text);
										}
										break;
									case enumType.Aktennummer:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.AKTENNUMMER;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.AKTENNUMMER, wdmElem.Text);
										}
										break;
									case enumType.Anrede:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.ANREDE;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.ANREDE, wdmElem.Text);
										}
										break;
									case enumType.Betreff:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.BETREFF;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.BETREFF, wdmElem.Text);
										}
										break;
									case enumType.Sachbearbeiter:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.SACHBEARBEITER;
										// This field type always starts with empty text, whatever
										// the text block contained.
										wdmElem.Text = "";
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.SACHBEARBEITER, wdmElem.Text);
										}
										break;
									case enumType.Datum:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.DATUM;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.DATUM, wdmElem.Text);
										}
										break;
									case enumType.Adresse1:
									case enumType.Adresse2:
										// Both address types bind to ADRESSE; iDummy = 1 marks the
										// first of them.
										if (wdmElem.Type == enumType.Adresse1)
										{
											wdmElem.iDummy = 1;
										}
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.ADRESSE;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.ADRESSE, wdmElem.Text);
										}
										break;
									case enumType.UStNr:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.USTNR;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.USTNR, wdmElem.Text);
										}
										break;
									case enumType.Rechnungsnummer:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.RECHNUNGSNUMMER;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.RECHNUNGSNUMMER, wdmElem.Text);
										}
										break;
									case enumType.Durchwahl:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.DURCHWAHL;
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.DURCHWAHL, wdmElem.Text);
										}
										break;
									case enumType.BarCodeAktennummer:
										wdmElem.Type = enumType.Variable;
										wdmElem.Enabled = false;
										wdmElem.VarName = BKVar.AKTENNUMMER;
										// Same variable as Aktennummer, marked with the BARCODE
										// format.
										wdmElem.Format = "BARCODE";
										if (!m_page_vars.Keys.Contains(wdmElem.VarName))
										{
											m_page_vars.Add(BKVar.AKTENNUMMER, wdmElem.Text);
										}
										break;
									case enumType.BT_81:
									case enumType.BT_82:
									case enumType.BT_83:
									case enumType.BT_84:
									case enumType.BT_85:
									case enumType.BT_86:
									case enumType.BT_87:
									case enumType.BT_88:
									case enumType.BT_89:
									case enumType.BT_90:
									case enumType.BT_91:
									case enumType.BT_92:
									case enumType.BT_93:
									case enumType.BT_94:
									case enumType.BT_95:
									case enumType.BT_96:
									case enumType.BT_97:
									case enumType.BT_98:
									case enumType.BT_99:
										// The index is the number after "BT_" minus 80: BT_85
										// gives "85", so entry 5 for the current user number; the
										// field becomes static text.
										wdmElem.Text = get_user_entry(RA.UserNumber, int.Parse(wdmElem.Type.ToString().Substring(3)) - 80);
										wdmElem.Type = enumType.Text;
										break;
									case enumType.Text:
										// An angle of 90 (file value 900) swaps width and height
										// so the box matches the rotated text.
										if (wdmElem.Angle == 90)
										{
											Single width = wdmElem.Height;
											wdmElem.Height = wdmElem.Width;
											wdmElem.Width = width;
										}
										break;
                            
									case enumType.LineVert:
										// The text block holds the line thickness; anything that
										// is not all digits (including empty) becomes "1", so "3"
										// gives a width of 3.
										if (!IsNumeric(wdmElem.Text))
										{
											wdmElem.Text = "1";
										}
										try
										{
											wdmElem.Width = int.Parse(wdmElem.Text);
										}
										catch
										{

										}
										break;
									case enumType.LineHoriz:
										if (!IsNumeric(wdmElem.Text))
										{
											wdmElem.Text = "1";
										}
										try
										{
											wdmElem.Height = int.Parse(wdmElem.Text);
										}
										catch
										{

										}
										break;
									case enumType.Picture:
										// Line breaks are removed from the text block and the name
										// is looked up under PoolPath\Formular; if it is not
										// there, the path under Formular\Grafik is used without
										// checking that it exists.
										string sPathFileName=Path.Combine (RA.PoolPath + "\\Formular",wdmElem.Text.Replace("\r","").Replace("\n","").Trim());
										if (File.Exists(sPathFileName))
											wdmElem.Text= sPathFileName;
										else
										{
										sPathFileName=Path.Combine (RA.PoolPath + "\\Formular\\Grafik",wdmElem.Text.Replace("\r","").Replace("\n","").Trim());
										wdmElem.Text = sPathFileName;
									    }
                                        break;
									case enumType.CheckBox:

                                        // Checkboxes are stored as editable variables with VarType
                                        // CheckBox; empty text defaults to "0".
                                        wdmElem.Type = enumType.Variable;
										wdmElem.VarType = enumVarType.CheckBox;
										if (string.IsNullOrEmpty(wdmElem.Text))
									{
											wdmElem.Text = "0";
										}

                                        wdmElem.Enabled = true;
                                        if (!m_page_vars.Keys.Contains(wdmElem.VarName))
                                        {
                                            m_page_vars.Add(wdmElem.VarName, wdmElem.Text);
                                        }

										break;
								}
								// Font fallback chain: requested name with style, then the name
								// without style, then Arial; each step runs only if the previous
								// one left Font null, and failures are swallowed.
								if (fontDefined)
								{
									if (lfHeight == 0) lfHeight = 9;
									try
									{
										FontStyle fs = FontStyle.Regular;
										if (lfBold) fs |= FontStyle.Bold;
										if (lfItalic) fs |= FontStyle.Italic;
										if (lfUnderline) fs |= FontStyle.Underline;
										wdmElem.Caps = lfCaps;
										wdmElem.Font = staticFuncs.NewFont(sFontName, lfHeight,fs, GraphicsUnit.Pixel);
									}
									catch
									{
									}
									if (wdmElem.Font == null)
									{
										try
										{
											wdmElem.Font =  staticFuncs.NewFont(sFontName, lfHeight, GraphicsUnit.Pixel);
										}
										catch { }
									}
									if (wdmElem.Font == null)
									{
										try
										{
											wdmElem.Font = staticFuncs.NewFont("Arial", lfHeight, GraphicsUnit.Pixel);
										}
										catch { }
									}

								}
								// With "rahmen=1" a rectangle copy of the field is added in front
								// of it, so the frame is listed before the field itself.
								if (m_helplines)
								{
									RepElementRectangle hilfRect = new RepElementRectangle(wdmElem);
                                    hilfRect.Type = enumType.Rectangle;
                                    hilfRect.Text = "1";
									RepElemDataList.Add(hilfRect);
								}
                                RepElemDataList.Add(wdmElem);
                                // A rectangle gets an extra horizontal line when all three dummy
                                // values are set: it starts dummyBold below the rectangle's top,
                                // with Height parsed from the rectangle's text.
                                if (wdmElem.Type == enumType.Rectangle && dummyBold >= 0 && dummyItalic >= 0 && dummyUnderline >= 0)
                                {
                                    RepElemenetBaseData linie = new RepElemenetBaseData() { 
										Type = enumType.LineHoriz ,
										Text = wdmElem.Text ,
										Top = wdmElem.Top + dummyBold,
										Left = wdmElem.Left,
										Width = wdmElem.Width,
										Height = float.Parse(wdmElem.Text)
                                    };
                                    RepElemDataList.Add(linie);
                                }
                                break;
							default:
								if (is_text_block)
								{
									// Text lines are joined with CRLF, so two lines "A" and "B"
									// give "A\r\nB".
									if (sFontContent.Length > 0) sFontContent += "\r\n";
									sFontContent += pgContent[LineNr];
								}
								else
								{
									wdmData = pgContent[LineNr].Split(spl);
									string wdmPropertyName = wdmData[0].ToLower();
                                    switch (wdmPropertyName)
									{
										case "typ":
											// The numeric value is cast directly to enumType.
											wdmElem.Type = (enumType)int.Parse(wdmData[1]);
											break;
										case "wdmt1":
											int wdmt1;
											wdmt1 = (int)double.Parse(wdmData[1]);
											// A wdmt1 value of 100 marks a checkbox; any other
											// value is used as the bottom line width. The value is
											// parsed as double and truncated, so "2.7" gives 2.
											if (wdmt1 == 100)
											{
												wdmElem.Type = enumType.CheckBox;
											}
											else
											{
												wdmElem.BottomLineWidth = wdmt1;
											}
											break;
										case "left":
											// Coordinates go through get_coord_num, so "12.5"
											// gives 125.
											wdmElem.Left = get_coord_num(wdmData[1]);
											break;
										case "top":
											wdmElem.Top = get_coord_num(wdmData[1]);
											break;
										case "width":
											wdmElem.Width = get_coord_num(wdmData[1]);
											break;
										case "height":
											wdmElem.Height = get_coord_num(wdmData[1]);
											break;
										case "varname":
											// Uppercased, which matches the uppercasing done by
											// Set_FeldVarValue, getElemByVarName and
											// Set_DisableFeld.
											wdmElem.VarName = wdmData[1].Trim().ToUpper();
											break;
										case "format":
											// Every "m" becomes "M", so "dd.mm.yyyy" becomes
											// "dd.MM.yyyy".
											wdmElem.Format = wdmData[1].Trim().Replace("m" ,"M");
											break;
                                        case "lineh":
											wdmElem.LineH = int.Parse(wdmData[1]);
											break;
                                        case "zlna":
											wdmElem.ZLNA = int.Parse(wdmData[1]);
											break;
                                        case "zlnh":
											wdmElem.ZLNH = int.Parse(wdmData[1]);
											break;
                                        case "lwch":
											wdmElem.LwCh = int.Parse(wdmData[1]);
											break;
                                        case "dfflg":
											wdmElem.DfFlg = int.Parse(wdmData[1]);
											break;
                                        case "alignment":
											wdmElem.Alignment = int.Parse(wdmData[1]);
											break;
                                        case "fontname":
											sFontName = wdmData[1].Trim();
											fontDefined = true;
											break;
                                        case "fontsize":
                                            // Field font sizes are scaled by 3.55 into a pixel
                                            // height: "10" gives 35.5. A result of 0 falls back to
                                            // 9.
                                            lfHeight = (Single)float.Parse(wdmData[1].Replace('.', ',')) * 3.55f;
											if (lfHeight==0) lfHeight=9;
											fontDefined = true;
											break;
                                        case "fontbold":
											// "j" or "1" sets bold; a different integer is kept as
											// dummyBold; any other value clears it to -1.
											if (isTrue(wdmData[1]))
                                            {
												lfBold = true;
                                            }
                                            else
                                            {
                                                int width;
                                                if (int.TryParse(wdmData[1], out width))
                                                {
                                                    dummyBold = width;
                                                }
                                                else
                                                {
                                                    dummyBold = -1;
                                                }
                                            }
											break;
                                        case "fontitalic":
											if (isTrue(wdmData[1]))
                                            {
												lfItalic = true;
                                            }
                                            else
                                            {
                                                int width;
                                                if (int.TryParse(wdmData[1], out width))
                                                {
                                                    dummyItalic = width;
                                                }
                                                else
                                                {
                                                    dummyItalic = -1;
                                                }
                                            }
											break;
                                        case "fontunderline":
											if (isTrue(wdmData[1]))
											{
												lfUnderline = true;
											}
											else
                                            {
                                                int width;
                                                if (int.TryParse(wdmData[1], out width))
                                                {
                                                    dummyUnderline = width;
                                                }
                                                else
                                                {
                                                    dummyUnderline = -1;
                                                }
                                            }
											break;
                                        case "fka":
											if (wdmData[1].Trim().ToUpper() == "1")
											{
												lfCaps = true;
											}
											break;
                                        case "frot":
											// Stored in tenths of a degree: "900" gives 90.
											wdmElem.Angle = (Single)(double.Parse(wdmData[1]) / 10);
											break;
                                        case "rahmen":
											if (wdmData[1].Trim().ToUpper() == "1")
											{
												m_helplines = true;
											}
											break;
                                        case "specials":
											wdmElem.Specials = wdmData[1].Trim();
											if (wdmElem.Type == enumType.Rectangle)
                                            {
												if (wdmElem.Specials == "k" || wdmElem.Specials == "Rechteck")
                                                {
													lastInBlockIsRect = false;
                                                }
                                            }
											break;
									}

								}
								break;

						}
					}
					// Snapping to the guide lines runs only while lastInBlockIsRect is true; the
					// concrete elements are built from the records in either case.
					if (lastInBlockIsRect)
						anHilfslinienAusrichten(RepElemDataList);
				    elementeInListeEintragen(RepElemDataList);
					return true;
				}
				else
					return false;
			}
			else return (false);
		}
        /// <summary>
        /// Scans userentr.bin under PoolPath\benutzer in 128-byte records: a little-endian int
        /// index, a little-endian int user number and 120 bytes of text with trailing NULs trimmed.
        /// Returns "" when the file or record is missing; if several records match, the last one
        /// wins.
        /// </summary>
        private static string get_user_entry(int user, int index)
        {
            string entry = "";
            string ueFile = Path.Combine(RA.PoolPath, "benutzer", "userentr.bin");
            if (File.Exists(ueFile))
            {
                byte[] bloc = File.ReadAllBytes(ueFile);
                int rec1, rec2;
                // The loop steps 4 inside the body and 123 + 1 in the header, 128 bytes in total
                // per record.
                for (int i = 0; i < bloc.Length; i += 123, i++)
                {
                    rec1 = bloc[i] + (bloc[i + 1] << 8) + (bloc[i + 2] << 16) + (bloc[i + 3] << 24);
                    i += 4;
                    if (rec1 == index)
                    {
                        rec2 = bloc[i] + (bloc[i + 1] << 8) + (bloc[i + 2] << 16) + (bloc[i + 3] << 24);
                        if (rec2 == user)
                        {
                            entry = Encoding.Default.GetString(bloc, i + 4, 120).Trim('\0');
                        }
                    }
                }
                if (bloc[2] == 0)
                    bloc[3] = 0;
            }
            return entry;
        }

        #region Helper Methods

        /// <summary>
        /// Converts a dot decimal to a comma, parses with the current culture and scales by 10:
        /// "2.5" gives 25.
        /// </summary>
        private static Single get_coord_num(string value)
        {
			return (Single)double.Parse(value.Replace('.', ',')) * 10f;
		}
        private static bool isTrue(string value)
        {
			string v = value.Trim().ToLower();
            // Only "j" and "1" count as true, ignoring case and surrounding spaces.
            return v=="j" || v=="1";
        }
        private static bool IsNumeric(string sValue)
        {
            // An empty string gives false; a sign or decimal point also gives false, so "-1" and
            // "1.5" are not numeric.
            bool result = false;
            for (int i = 0; i < sValue.Length; i++)
            {
                result = true;
                if (!Char.IsDigit(sValue, i)) return false;
            }
            return result;
        }

        private void elementeInListeEintragen(List<RepElemenetBaseData> dataList)
        {
            // Builds one concrete element per record; types without a case here are logged and
            // left out of RepElemList.
            foreach (RepElemenetBaseData elemData in dataList)
            {
                switch (elemData.Type)
                {
                    case enumType.Variable:
                        RepElementVariable variable = new RepElementVariable(elemData);
                        RepElemList.Add(variable);
                        break;
                    case enumType.Rectangle:
                        RepElementRectangle rectangle = new RepElementRectangle(elemData);
                        RepElemList.Add(rectangle);
                        break;
                    case enumType.Text:
                        RepElementText text = new RepElementText(elemData);
                        RepElemList.Add(text);
                        break;
                    case enumType.LineHoriz:
                        RepElementLineHoriz lineH = new RepElementLineHoriz(elemData);
                        RepElemList.Add(lineH);
                        break;
                    case enumType.LineVert:
                        RepElementLineVert lineV = new RepElementLineVert(elemData);
                        RepElemList.Add(lineV);
                        break;
                    case enumType.Picture:
                        RepElementPicture picture = new RepElementPicture(elemData);
                        RepElemList.Add(picture);
                        break;
                    case enumType.Circle:
                        RepElementCircle circle = new RepElementCircle(elemData);
                        RepElemList.Add(circle);
                        break;
                    default:
                        Logger.Append(" - RepData - unbekannter Typ : " + elemData.Type.ToString());
                        break;
                    
                }
            }
        }

		#endregion Helper Methods

		public string ToXml()
		{
			StringBuilder result = new StringBuilder("<page>\n");
			result.Append("<frmWdm>\n");
			result.Append("\t<elements>\n");
			foreach (RepElemenetBaseClass elem in RepElemList)
			{
				// Each element's XML is indented by putting two tabs after every newline inside
				// it.
				result.Append("\t\t" + elem.ToXml().Replace("\n", "\n\t\t"));
			}
			result.Append("\t</elements>\n");
			result.Append("</page>\n");
			return result.ToString();
		}

		private string hmmTomm(Single value)
		{
			// Truncates a tenth-of-millimetre value to whole millimetres: 486 gives "48mm".
			return ((int)(value / 10d)).ToString().Replace(",", ".") + "mm";
		}
        public string ToHTML()
        {
			// Wraps all elements in a grey absolutely positioned A4-sized box, with the given
			// offset and size in millimetres.
			StringBuilder result = new StringBuilder("\t<div style=\"position: absolute; left: 10mm; top: 10mm; width: 210mm; height: 297mm; background-color: #ddd;\"> <!-- page start -->\n");

			result.Append("<style>\n");
			result.Append("input {border: none; background-color: white;}\n");
			result.Append("input:focus {background-color: #ffa; border: none; border-bottom: solid 2px red;}\n");
			result.Append("</style>\n");
			foreach (RepElemenetBaseClass elem in RepElemList)
			{
				result.Append(elem.ToHTML());
				// As a side effect, the ANREDE element sets HtmlFollowBlockStart to a 170mm block
				// 36 units (3.6 mm) below its bottom, e.g. Left 250, Top 400, Height 50 gives left
				// 25mm, top 48mm. When several ANREDE elements exist, the last one wins.
				if (elem.VarName == BKVar.ANREDE)
				{
					HtmlFollowBlockStart = "<div style=\"position:absolute; left:" + hmmTomm(elem.Left) + "; top:" + hmmTomm(elem.Top + elem.Height + 36) + "; width:170mm;\">";
					HtmlFollowBlockStop = "</div>";
				}
			}
			result.Append("\t</div> <!-- page stop -->\n");            
            return result.ToString();
        }
		#region Toleranzprüfung
		/// <summary>
		/// Returns the guide nearest to value when it is less than tolerance away, otherwise value
		/// unchanged. With guides {100, 250} and tolerance 20, 112 becomes 100 while 130 stays 130.
		/// An empty list always returns value.
		/// </summary>
		private Single FindClosest (List<int> list, Single value, int tolerance)
		{
			int result = 0;
			if (list.Count>0)
			{
				
				result = (from i 
							in list
							select new {Wert = i, Differenz = Math.Abs(i - value) } into r
							orderby r.Differenz
							select r.Wert).First();
				if (Math.Abs(result - value) < tolerance) 
					return result;
			}
			return value;
		}
		private void anHilfslinienAusrichten (List<RepElemenetBaseData> RepElemDataList)
		{
			foreach (RepElemenetBaseData elem in RepElemDataList)
			{
				anHilfslinienAusrichten(elem);
			}
		}

		/// <summary>
		/// Snaps one unrotated element: Left and Right go to the horizontal guide list, Top and
		/// Bottom to the vertical one, with small pixel offsets for Variable and Text fields.
		/// Rotated elements are left alone.
		/// </summary>
		private void anHilfslinienAusrichten (RepElemenetBaseData elem)
		{
			if (elem.Angle==0)
			{
				Single height = elem.Height;
				// A vertical line wider than it is tall is turned into a horizontal line before
				// snapping.
				if (elem.Type == enumType.LineVert && elem.Width > elem.Height)
					elem.Type = enumType.LineHoriz;
				if (elem.Type == enumType.Variable && height > elem.Height * 2)
					elem.Height = height;
				elem.Left = FindClosest(m_helplines_horiz, elem.Left, 20);
				// Variable and Text fields keep their Top; only their Bottom may snap.
				if (elem.Type != enumType.Variable && elem.Type != enumType.Text)
					elem.Top = FindClosest(m_helplines_vert, elem.Top, 20);
				if (elem.Type == enumType.Variable) { elem.Left += 1; elem.Width -= 2; }

				// nu_Right is computed after the Left snap and the variable's 1-unit inset, so the
				// snap is relative to the already shifted edge.
				Single nu_Right = FindClosest(m_helplines_horiz, elem.Right, 20);

				if (elem.Type == enumType.Text) elem.Top -= 3;

				Single nu_Bottom = FindClosest(m_helplines_vert, elem.Bottom, 20);
				if (elem.Type == enumType.Variable) elem.Left += 1;

				// Bottom is not snapped for horizontal lines or for fields whose variable name
				// contains '_'.
				if (!elem.VarName.Contains('_') && elem.Type != enumType.LineHoriz)
					elem.Bottom = nu_Bottom;
				if (elem.Type != enumType.Text && elem.Type != enumType.Variable)
				{
					// Vertical lines keep their right edge, since their Width is the line
					// thickness.
					if (elem.Type != enumType.LineVert)
						elem.Right = nu_Right;
				}
				else
				{
					if (elem.Type == enumType.Text)
					{
						elem.Left += 3;
						// Text and Variable fields are moved down by ZLNH - ZLNA + 10.
						elem.Top += elem.ZLNH-elem.ZLNA+10;
					}
					if (elem.Type == enumType.Variable)
					{
						elem.Left += 2;
						// The width grows by the gap between the snapped right edge and the
						// current right edge, minus 3.
						elem.Width += nu_Right - elem.Right - 3;
						elem.Top += elem.ZLNH - elem.ZLNA + 10;
					}
				}
			}
		}
		
		#endregion Toleranzprüfung
		#region FeldVarMethods
		/// <summary>
		/// Sets the text of every element whose variable name equals the uppercased name; a null or
		/// empty name does nothing, and a null value is stored as "".
		/// </summary>
		public void Set_FeldVarValue(string VarName, string Value)
        {
			if (! string.IsNullOrEmpty(VarName))
			{
				string sVarName = VarName.ToUpper();
				string val;
				if (string.IsNullOrEmpty(Value))
				{
					val = string.Empty;
				}
				else
				{
					val = Value;
				}
				foreach (RepElemenetBaseClass elem in RepElemList)
				{
					if (elem.VarName == sVarName)
					{
						elem.Text = val;
					}
				}
				// ADRESSNUMMER auch in aktennummer schreiben:
				if (VarName==BKVar.ADRESSNUMMER && !string.IsNullOrEmpty(val))
                {
					foreach (RepElemenetBaseClass elem in RepElemList)
					{
						if (elem.VarName == BKVar.AKTENNUMMER)
						{
							try
							{
								elem.iDummy = int.Parse(val);
							}
							catch { }
						}
					}
				}
			}
		}

		/// <summary>
		/// Returns the edit control of the first element with that uppercased variable name, or
		/// null when there is no such element or control.
		/// </summary>
		public Control GetEditControl(string VarName)
        {
			RepElemenetBaseClass element = getElemByVarName(VarName);
			if (element != null && element.edCtrl != null)
			{
				return element.edCtrl;
			}
			return null;
        }
		private RepElemenetBaseClass getElemByVarName(string VarName)
        {
			string sVarName = VarName.ToUpper();

			foreach (RepElemenetBaseClass elem in RepElemList)
			{
				if (elem.VarName == sVarName)
				{
					return elem;
				}
			}
			return null;
		}

		public bool FeldVarExists(string VarName)
		{
			foreach (RepElemenetBaseClass elem in RepElemList)
            {
				// Exact comparison without uppercasing, unlike the other lookups, so a lowercase
				// name does not match the uppercased names from the file.
				if (elem.VarName == VarName)
					return true;
            }
			return (false);
		}
		public void Set_DisableFeld(string VarName, bool Value)
		{
			string sVarName = VarName.ToUpper();
			foreach (RepElemenetBaseClass elem in RepElemList)
			{
				if (elem.VarName == sVarName)
				{
					// Passing true disables every matching element and false enables them,
					// including the disabled special fields.
					elem.Enabled = !Value;
				}
			}
		}
		#endregion FeldVarMethods
		public void PaintOn(Graphics g, bool screen)
		{
			// Paints the elements in list order, so frame rectangles added by "rahmen" are painted
			// before their fields.
			foreach (RepElemenetBaseClass eleme in RepElemList)
			{
				eleme.PaintOn(g, screen);
			}
		}
		#endregion Methods
	}
	
}
