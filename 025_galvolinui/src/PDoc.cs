/*
 * Prints a list of printable objects one after another onto the pages of a PrintDocument, and also
 * exports the same list as text, HTML, RTF or clipboard data. Print attaches BeginPrint and
 * PrintPage to the PrintDocument. BeginPrint resets the page cursor. Each PrintPage call then
 * draws the header and as many objects as fit. When an object asks for another page, the next
 * PrintPage call resumes at that object. PDoc itself implements IPObject, so its GetBottom,
 * ToText, ToHTML and ToRtf follow the same contract as its children. The signet settings are read
 * from an ini file when a PDoc is constructed.
 */
using galvolin.ui.wdm;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;

namespace galvolin.ui {
	public class PDoc : List<IPObject>, IPObject, IComponent, IDisposable {
		/// <summary>
		/// Stored by BeginPrint and forwarded to each child's BeginPrint when that child is first
		/// reached.
		/// </summary>
		private PrintEventArgs _printEventArgs;
		/// <summary>
		/// True when the previous child reported HasMorePages, so the current page continues that
		/// child's output instead of starting fresh.
		/// </summary>
		private bool _hadMorePages;
		/// <summary>
		/// Index of the child to resume at on the next page; the child that broke the page is
		/// printed again, continuing from its own state.
		/// </summary>
		private int _startIndex;
		/// <summary>
		/// Cached from the first PrintPage call and not reset by BeginPrint, so every later page
		/// and print run starts at this top value.
		/// </summary>
		private int _eMarginBoundsTop;
		private int _pageNo;
		/// <summary>
		/// Bottom of the last non-RepData child printed; returned by GetBottom.
		/// </summary>
		private int _bottom;

		// Signeteinstellungen
		private string _SignetPIC;
		/// <summary>
		/// The signet size and spacing values are in millimetres; a value that fails to parse is
		/// left at 0 (or false for SignetDrucken).
		/// </summary>
		private double _SignetWidth_mm;
		private double _SignetHeight_mm;
		private double _SignetJ_oben;
		private double _SignetJ_rechts;
		private bool _SignetDrucken;
		private bool _alternative_merge;

		/// <summary>
		/// Added to a child's bottom to get the top of the next child on the same page.
		/// </summary>
		[DefaultValue(36)]
		[Category("galvolin.ui")]
		[Description("Gibt zurück und legt fest, den Abstand zwischen zwei Absätzen - ein Absatz ist ein IPObject in der Liste")]
		public int Absatzabstand { get; set; }

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		[Description("Gibt zurück und legt fest, ob die Kopfzeile (kann auch mehrere Zeilen hoch sein) gedruckt wird")]
		public bool PrintHeader { get; set; }

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		[Description("Gibt zurück und legt fest, ob die Fußzeile (kann auch mehrere Zeilen hoch sein) gedruckt wird")]
		public bool PrintFooter { get; set; }

		[Category("galvolin.ui")]
		[DefaultValue("")]
		[Description("Gibt zurück und legt fest, den Text der als Kopfzeile ausgegeben wird")]
		public string Title { get; set; }

		[Category("galvolin.ui")]
		[DefaultValue(null)]
		[Description("Gibt zurück und legt fest, welcher Font für den Text der als Titel benutzt wird.")]
		public Font TitleFont { get; set; }

		[Category("galvolin.ui")]
		[DefaultValue(null)]
		[Description("Gibt zurück und legt fest, den Text der als Fußzeile ausgegeben wird")]
		public Font FooterFont { get; set; }

		[Category("galvolin.ui")]
		[Description("Gibt zurück und legt fest, das benutze PrintDocument (vorzugsweise ein RAPrinter)")]
		public PrintDocument PrintDocument { get; set; }

		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Description("Soll nur der ausgewählte Bereich (TRUE) oder Alles (FALSE (default)) verarbeitet werden")]
		public bool SelectionOnly { get; set; }

		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Description("Gibt zurück und legt fest, ob Ausdruck als Entwurf erfolgen soll")]
		public bool Draft { get; set; }

		[DefaultValue("Entwurf")]
		public string Wasserzeichen { get; set; } = "Entwurf";

		[DefaultValue(true)]
		[Category("galvolin.ui")]
		[Description("Soll die Ausgabe an die Seitengröße angepasst werden (TRUE (default)) oder soll die original-Größe benutzt werden (FALSE)")]
		public bool FitToPageWidth { get; set; }

		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Description("Vor der Ausgabe eine Vorschau anzeigen (TRUE) oder nicht (FALSE (default))")]
		public bool ShowPreview { get; set; }

		[DefaultValue(true)]
		[Category("galvolin.ui")]
		[Description("Male Zell-Trennlinien in der Ausgabe (TRUE (default)) oder nicht (FALSE)")]
		public bool DrawCellBorders { get; set; }

		[DefaultValue(true)]
		[Category("galvolin.ui")]
		[Description("Male horizentalle Zell-Trennlinien in der Ausgabe (TRUE (default)) oder nicht (FALSE)")]
		public bool DrawCellDividerH { get; set; }

		[DefaultValue(true)]
		[Category("galvolin.ui")]
		[Description("Male vertikale Zell-Trennlinien in der Ausgabe (TRUE (default)) oder nicht (FALSE)")]
		public bool DrawCellDividerV { get; set; }

		public float OffsetX { get; set; }
		public float OffsetY { get; set; }

		// Wegen Design
		public PDoc () {
			Title = "";
			PrintHeader = true;
			PrintFooter = true;
			ShowPreview = false;
			Absatzabstand = 36;
			SelectionOnly = false;
			Draft = false;
			FitToPageWidth = true;
			DrawCellBorders = true;
			DrawCellDividerH = false;
			DrawCellDividerV = false;
			OffsetX = 0;
			OffsetY = 0;
			// Signet
			string sectionName = "Allgemein";
			// The ini file is read on every construction; missing keys fall back to the defaults
			// passed to Read.
			IniFile p = new IniFile(Path.Combine(RA.DatPath, "Benutzer", "32Druck.ini"));
			_SignetPIC = p.Read(sectionName, "SignetPIC", "");
			double.TryParse(p.Read(sectionName, "SignetWidth_mm", "0"), out _SignetWidth_mm);
			double.TryParse(p.Read(sectionName, "SignetHeight_mm", "0"), out _SignetHeight_mm);
			double.TryParse(p.Read(sectionName, "SignetJ_oben", "0"), out _SignetJ_oben);
			double.TryParse(p.Read(sectionName, "SignetJ_rechts", "0"), out _SignetJ_rechts);
			bool.TryParse(p.Read(sectionName, "SignetDrucken", "false"), out _SignetDrucken);
		}

		public void SetPrintDoc (PrintDocument printDocument) {
			this.PrintDocument = printDocument;
		}

		public void SetSelectionOnly (bool bSelectionOnly) {
			this.SelectionOnly = bSelectionOnly;
		}

		/// <summary>
		/// These overloads all end in the four-argument Print, passing the current Draft value
		/// where none is given.
		/// </summary>
		public void Print () {
			// Alt, setzt den Wert der Properties, statt sie wünschenswert nur auszulesen.
			this.Print(this.SelectionOnly, this.Draft);
		}

		public void Print (bool bSelectionOnly) {
			// Alt, setzt den Wert der Properties, statt sie wünschenswert nur auszulesen.
			this.Print(bSelectionOnly, this.Draft);
		}

		public void Print (bool bSelectionOnly, bool bDraft) {
			// Alt, setzt den Wert der Properties, statt sie wünschenswert nur auszulesen.
			this.Print(bSelectionOnly, bDraft, false);
		}

		// Neu
		public void Print (bool bSelectionOnly, bool bDraft, bool keepconnected = false) {
			// Alt, setzt den Wert der Properties, statt sie wünschenswert nur auszulesen.
			this.SelectionOnly = bSelectionOnly;
			// The selection flag is pushed to every child before printing, so each child filters
			// its own content.
			this.Draft = bDraft;

			foreach (IPObject obj in this) {
				obj.SetSelectionOnly(bSelectionOnly);
			}
			try {
				// A plain PrintDocument is created only when none was set, and it is then kept for
				// later calls.
				if (this.PrintDocument == null) {
					PrintDocument printDocument = new PrintDocument();
					this.PrintDocument = printDocument;
				}
				// Handlers are added on every call; removing them with new delegate instances
				// works because delegates compare equal by target and method.
				this.PrintDocument.BeginPrint += new PrintEventHandler(this.BeginPrint);
				this.PrintDocument.PrintPage += new PrintPageEventHandler(this.PrintPage);
				if (this.ShowPreview) {
					Form form = new PrintPreviewDialog() {
						Document = this.PrintDocument
					};
					// Any result other than OK detaches the handlers and returns without printing.
					if (form.ShowDialog() != System.Windows.Forms.DialogResult.OK) {
						this.PrintDocument.BeginPrint -= new System.Drawing.Printing.PrintEventHandler(this.BeginPrint);
						this.PrintDocument.PrintPage -= new System.Drawing.Printing.PrintPageEventHandler(this.PrintPage);
						return;
					}
				}
				// With keepconnected the handlers stay attached and nothing is printed here, so
				// the caller must start printing and detach the handlers itself.
				if (!keepconnected) {
					this.PrintDocument.Print();
					this.PrintDocument.BeginPrint -= new System.Drawing.Printing.PrintEventHandler(this.BeginPrint);
					this.PrintDocument.PrintPage -= new System.Drawing.Printing.PrintPageEventHandler(this.PrintPage);
				}
			} catch (Exception exception) {
				// Errors are shown to the user and logged, not rethrown.
				MessageBox.Show(exception.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				Logger.AppendEx(exception);
			}
		}

		/// <summary>
		/// Runs at the start of each print run (also for the preview) and rewinds to the first
		/// child and page 1.
		/// </summary>
		public void BeginPrint (object sender, PrintEventArgs e) {
			try {
				this._startIndex = 0;
				this._printEventArgs = e;
				this._hadMorePages = false;
				this._pageNo = 1;
			} catch (Exception exception) {
				MessageBox.Show(exception.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				Logger.AppendEx("beginPrint", exception);
			}
		}

		public void PrintPage (object sender, PrintPageEventArgs e) {
			// Left and defaultFont start empty on every page, so a RepData sub-area only affects
			// the children that follow it on the same page.
			int Left = 0;
			Font defaultFont = null;

			if (_eMarginBoundsTop == 0) {
				_eMarginBoundsTop = e.MarginBounds.Top;
			}

			int dy = _eMarginBoundsTop;
			try {
				if (PrintHeader) {
					drawHeader(e);
				}

				// Example: with Bounds.Right 850 the right margin becomes 850*2.56*1.44-400 =
				// 2733.
				e.PageSettings.Margins.Right = (int)(e.PageSettings.Bounds.Right * 2.56 * 1.44 - 400);
				e.PageSettings.Margins.Bottom = 100;
				e.PageSettings.Margins.Left = e.MarginBounds.Left;

				// Nur Anfangstranslation!
				if (!_hadMorePages) {
					// Only on the first page, the origin is the hard margin plus (Offset-6)*10, so
					// an offset of 6 adds nothing and 8 shifts by 20.
					e.Graphics.RenderingOrigin = new Point((int)(e.PageSettings.HardMarginX + (this.OffsetX - 6) * 10), (int)(e.PageSettings.HardMarginY + (this.OffsetY - 6) * 10));
				}

				for (int i = _startIndex; i < this.Count; i++) {
					// Saved before printing, so a break below resumes at this same child.
					this._startIndex = i;
					IPObject obj = this[i];

					if (!_hadMorePages) {
						// Setup is skipped only for the child resumed from the previous page,
						// whose setup already ran.
						obj.SetPrintDoc(PrintDocument);
						obj.BeginPrint(sender, this._printEventArgs);
					}

					// oberer Rand
					if (dy <= 0) {
						dy = 50; // sinnvoller Default-Wert wenn was schief gegangen ist
					}

					// The child's vertical start is passed to it through the top margin of the
					// page settings.
					e.PageSettings.Margins.Top = dy;

					if (Left > 0) {
						e.PageSettings.Margins.Left = Left;
					}

					// Resetting first keeps a transform left by the previous child from adding up.
					e.Graphics.ResetTransform();
					e.Graphics.TranslateTransform(e.Graphics.RenderingOrigin.X, (float)e.Graphics.RenderingOrigin.Y);

					if (defaultFont != null) {
						obj.SetDefaultFont(defaultFont);
					}

					// Objekt Drucken
					obj.PrintPage(sender, e);

					// Ende erreicht, und weiter mit der nächsten Seite
					this._hadMorePages = e.HasMorePages;
					// The child needs another page: the next page starts at the cached top, with
					// Left = MarginBounds.Left/2.54 (100 gives 39) as the origin, and the
					// remaining children wait.
					if (e.HasMorePages) {
						dy = _eMarginBoundsTop;
						Left = (int)(e.MarginBounds.Left / 2.54);
						e.Graphics.RenderingOrigin = new Point(Left, dy);
						e.PageSettings.Margins.Left = 60;
						e.PageSettings.Margins.Top = 50;
						break;
					}

					// Only objects of exactly type RepData place the next child inside their
					// sub-area; for example, sa.Left 254 gives Left 105.
					if (obj.GetType() == typeof(RepData)) {
						var sa = obj.GetSubArea();
						Left = (int)(sa.Left / 2.54f + 5);
						if (Left < 0) {
							Left = 0;
						}

						dy = (int)(sa.Top / 2.54f);
						if (!String.IsNullOrEmpty(sa.Font) && sa.FontSize > 0) {
							defaultFont = staticFuncs.NewFont(sa.Font, sa.FontSize, GraphicsUnit.Pixel);
						}

						e.PageSettings.Margins.Right = (int)(sa.Width * 1.44 + sa.Left);
						// Example: paper height 1169, sa.Top 500, sa.Height 1000 and OffsetY 6
						// give 1169-1500/2.54 = 578; results below 1 are clamped to 1.
						var bottom = (int)(e.PageSettings.PaperSize.Height - (sa.Top + sa.Height + (10 * (this.OffsetY - 6))) / 2.54);
						if (bottom < 1) {
							bottom = 1;
						}

						e.PageSettings.Margins.Bottom = bottom;
					} else {
						// Other children stack downwards: the next top is this child's bottom plus
						// Absatzabstand.
						dy = obj.GetBottom() + Absatzabstand;
						this._bottom = obj.GetBottom();
						if (obj.GetType() == typeof(XPGrid)) {
							((XPGrid)obj).endPrint(sender, new PrintEventArgs());
						}
					}
				}
				// Signet, watermark and footer are drawn on every page, including pages that a
				// child broke off.
				if (Signet) {
					drawSignet(e);
				}
				if (Draft) {
					drawDraft(e);
				}

				if (PrintFooter) {
					drawFooter(e, this._pageNo);
				}

				e.Graphics.Flush();

				// Skipped when an exception occurs; the exception is only logged, so the page
				// still ends with whatever HasMorePages holds.
				this._pageNo++;
			} catch (Exception exception) {
				Logger.AppendEx("printPage", exception);
			}
		}

		/// <summary>
		/// Draws the title at the left margin, 20 units from the top, using the default title font
		/// when TitleFont is null.
		/// </summary>
		private void drawHeader (PrintPageEventArgs e) {
			try {
				if (TitleFont != null) {
					e.Graphics.DrawString(Title, TitleFont, UIBrushes.Black, e.MarginBounds.Left, 20f);
				} else {
					e.Graphics.DrawString(Title, UIGlobalVars.DefaultTitleFont, UIBrushes.Black, e.MarginBounds.Left, 20f);
				}
			} catch (Exception exception) {
				Logger.AppendEx("drawHeader",exception);
			}
		}

		/// <summary>
		/// Centres "Seite : n" within the margin width, 31 units below the bottom of the margin
		/// bounds.
		/// </summary>
		private void drawFooter (PrintPageEventArgs e, int PageNo) {
			try {
				string pageLine = string.Format("Seite : {0}", PageNo);
				if (FooterFont != null) {
					e.Graphics.DrawString(pageLine, FooterFont, UIBrushes.Black, (float)(e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(pageLine, FooterFont, e.MarginBounds.Width).Width) / 2), e.MarginBounds.Top + e.MarginBounds.Height + 31);
				} else {
					e.Graphics.DrawString(pageLine, UIGlobalVars.DefaultFooterFont, UIBrushes.Black, (float)(e.MarginBounds.Left + (e.MarginBounds.Width - e.Graphics.MeasureString(pageLine, UIGlobalVars.DefaultFooterFont, e.MarginBounds.Width).Width) / 2), e.MarginBounds.Top + e.MarginBounds.Height + 31);
				}
			} catch (Exception exception) {
				Logger.AppendEx("drawFooter", exception);
			}
		}

		/// <summary>
		/// The transform is reset so the signet is placed in page coordinates, not relative to the
		/// last child's translation.
		/// </summary>
		private void drawSignet (PrintPageEventArgs e) {
			try {
				e.Graphics.ResetTransform();
				// Drawing needs the ini flag, a path and an existing file, in addition to the
				// Signet property checked by PrintPage.
				if (this._SignetDrucken && !string.IsNullOrEmpty(this._SignetPIC) && File.Exists(this._SignetPIC)) {
					Graphics graphics = e.Graphics;
					float f1 = this.mm_to_hinch((float)this._SignetWidth_mm, (float)e.PageSettings.PrinterResolution.X);
					float f2 = this.mm_to_hinch((float)this._SignetHeight_mm, (float)e.PageSettings.PrinterResolution.Y);
					// The image's right edge sits SignetJ_rechts millimetres left of the printable
					// area's right edge, corrected by the hard margin.
					float num1 = (float)(e.PageSettings.PrintableArea.Right - this.mm_to_hinch((float)this._SignetJ_rechts, (float)e.PageSettings.PrinterResolution.X) - f1 - e.PageSettings.HardMarginX);
					float num2 = (float)this.mm_to_hinch((float)this._SignetJ_oben, (float)e.PageSettings.PrinterResolution.Y);
					System.Drawing.Image image;
					{
						string Extension = Path.GetExtension(this._SignetPIC).ToUpper();
						if (Extension == "MWF") {
							image = Image.FromFile(this._SignetPIC);
						} else {
							image = Image.FromFile(this._SignetPIC);
						}
						graphics.DrawImage(image, new RectangleF(num1, num2, f1, f2));
					}
				}
			} catch (Exception exception) {
				Logger.AppendEx("drawSignet", exception);
			}
		}

		/// <summary>
		/// Millimetres to hundredths of an inch: 25.4 mm gives 100.
		/// </summary>
		private float mm_to_hinch (float value, float res) {
			return value * 3.93701f;
		}

		/// <summary>
		/// Checked by PrintPage; the ini setting SignetDrucken must also be true.
		/// </summary>
		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Description("Gibt an oder legt fest, ob ein Segnet gedruckt werden soll - zusätzlich müssen die Einstellungen entsprechend gesetzt sein")]
		public bool Signet { get; set; }

		private void drawDraft (PrintPageEventArgs e) {
			try {
				// Grey with alpha 20 keeps the watermark faint over the page content.
				Color semiTransBrush = Color.FromArgb(20, 128, 128, 128);
				float Width = 1000;
				float size1 = e.Graphics.MeasureString(Wasserzeichen, new Font("Arial", Width, FontStyle.Bold)).Width;
				// Scales the font so the text is about 1.2 page widths wide: a measured width of
				// 5000 on an 850-wide page gives 1000*1020/5000 = 204.
				float emSize = Width * ((float)e.PageBounds.Width * 1.2f / size1);
				Font font = new Font("Arial", emSize, FontStyle.Bold);
				StringFormat format = new StringFormat() {
					Alignment = StringAlignment.Far,
					LineAlignment = StringAlignment.Near
				};
				e.Graphics.CompositingQuality = CompositingQuality.HighQuality;
				// Rotates by -45 degrees so the text runs diagonally up across the page.
				e.Graphics.RotateTransform(-45);
				e.Graphics.DrawString(Wasserzeichen, font, new SolidBrush(semiTransBrush), new PointF((e.PageBounds.Width - e.MarginBounds.Left) / 2, e.PageBounds.Height / 2), format);
			} catch (Exception exception) {
				Logger.AppendEx("drawDraft", exception);
			}
		}

		// IPObject
		public int GetBottom () {
			return this._bottom;
		}

		public SubArea GetSubArea () {
			return null;
		}

		public void SetDefaultFont (Font font) {}

		/// <summary>
		/// Null objects are ignored, so callers can pass results that may be null without checking.
		/// </summary>
		public void AddSave (IPObject obj) {
			if (obj != null) {
				this.Add(obj);
			}
		}

		public string ToHTML () {
			return this.ToHTML(false);
		}

		/// <summary>
		/// Dispose only calls each registered handler; it does not clear the list or touch the
		/// children.
		/// </summary>
		private List<EventHandler> disposed_handler = new List<EventHandler>();
		public event EventHandler Disposed {
			add { disposed_handler.Add(value); }
			remove { disposed_handler.Remove(value); }
		}

		public void Dispose () {
			foreach (var item in disposed_handler) {
				if (item != null)
					item.Invoke(this, new EventArgs());
			}
		}

		public ISite Site { get; set; }

		/// <summary>
		/// Wraps all children in one div. After each child whose base type is RepData, its
		/// follow-block start is added and its stop text is kept, and only the last kept stop is
		/// written before the closing div.
		/// </summary>
		public string ToHTML (bool bSelectionOnly) {
			string str1 = "";
			System.Text.StringBuilder builder = new System.Text.StringBuilder("<div>");
			foreach (IPObject obj in (List<IPObject>)this) {
				builder.Append(obj.ToHTML(bSelectionOnly));
				if (obj.GetType().BaseType == typeof(RepData)) {
					builder.Append(((RepData)obj).HtmlFollowBlockStart);
					str1 = ((RepData)obj).HtmlFollowBlockStop;
				}
			}
			builder.Append(str1);
			builder.Append("</div>");
			return builder.ToString();
		}

		public string ToText () {
			return this.ToText(false);
		}

		/// <summary>
		/// Each child's text is followed by CRLF, including the last one.
		/// </summary>
		public string ToText (bool bSelectionOnly) {
			System.Text.StringBuilder builder = new System.Text.StringBuilder("");
			foreach (IPObject obj in (List<IPObject>)this) {
				builder.Append(obj.ToText(bSelectionOnly));
				builder.Append("\r\n");
			}
			return builder.ToString();
		}

		public string ToRtf () {
			return this.ToRtf(false);
		}

		/// <summary>
		/// Chooses which of the two merge strategies ToRtf uses.
		/// </summary>
		public bool AlternativeMerge {
			get {
				return _alternative_merge;
			}
			set {
				_alternative_merge = value;
			}
		}

		public string ToRtf (bool bSelectionOnly) {
			string str = "";
			// The first non-empty RTF seeds the result, and each later child is merged in with
			// "\b0 " as the separator.
			if (_alternative_merge) {
				foreach (IPObject obj in this) {
					if (String.IsNullOrEmpty(str)) {
						str = obj.ToRtf();
					} else {
						str = RTFUtiles.MergeRTFs(str, obj.ToRtf(bSelectionOnly), @"\b0 ");
					}
				}
			} else {
				// data1 holds one child's RTF at a time; data2 collects the pasted result.
				XPRtf data1 = new XPRtf();
				XPRtf data2 = new XPRtf();
				bool RTFBK = false;
				// RTFBK comes only from the first child and is cleared after the first pass, so at
				// most the first child becomes the collector page.
				if ((Count > 0) && (this[0] as RepData) != null) {
					RTFBK = ((this[0]) as RepData).RTFBK;
				}
				bool found = false;
				string CollectorPage = "";
				foreach (IPObject obj in (List<IPObject>)this) {
					if (RTFBK && ((obj as RepData) != null)) {
						CollectorPage = obj.ToRtf();
						found = true;
					} else {
						data1.Rtf = obj.ToRtf(bSelectionOnly);
						// Children with only whitespace text are skipped; the others are pasted at
						// the end of data2, each followed by a line break.
						if (!String.IsNullOrEmpty(data1.Text.Trim())) {
							data1.SelectAll();
							data1.Copy();
							if (data2.Rtf != null) {
								data2.Select(data2.Rtf.Length, 0);
							}
							data2.Paste();
							data2.AppendText("\r\n");
						}
					}
					RTFBK = false;
				}
				str = data2.Rtf;
				// The collector page goes in front of the collected content, joined with "\par ".
				if (found) {
					str = RTFUtiles.MergeRTFs(CollectorPage, data2.Rtf, @"\par ");
				}
			}
			return str;
		}

		public void ToClipboard () {
			this.ToClipboard(false);
		}

		/// <summary>
		/// Clears the clipboard, then adds text, HTML and RTF, each in its own try, so one failing
		/// format does not stop the others.
		/// </summary>
		public void ToClipboard (bool bSelectionOnly) {
			try {
				Clipboard.Clear();
				DataObject dataObject = new DataObject();
				try {
					dataObject.SetData(DataFormats.Text, ToText(bSelectionOnly));
				} catch (Exception exText) {
					Logger.AppendEx("toClipboard-text", exText);
				}
				try {
					dataObject.SetData("HTML Format", staticFuncs.HTMLFragmentPrepareForClipboard(Title, ToHTML(bSelectionOnly)));
				} catch (Exception exHTML) {
					Logger.AppendEx("toClipboard-html", exHTML);
				}
				try {
					dataObject.SetData(DataFormats.Rtf, ToRtf(bSelectionOnly));
				} catch (Exception exRTF) {
					Logger.AppendEx("toClipboard-rtf", exRTF);
				}
				try {
					// Passing true asks for the data to stay on the clipboard after the
					// application exits.
					Clipboard.SetDataObject(dataObject, true);
				} catch (Exception exData) {
					Logger.AppendEx("toClipboard-data", exData);
				}
			} catch (Exception exMain) {
				Logger.AppendEx("toClipboard-main", exMain);
			}

		}

	}
}
