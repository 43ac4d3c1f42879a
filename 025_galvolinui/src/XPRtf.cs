using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Text;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace galvolin.ui
{
	/// <summary>
	/// RichTextBox of the library: a printable part of a PDoc (its text, line by line, wrapped to
	/// the page and continued on further pages), and HTML (headings, paragraphs, tables) turned
	/// into RTF, table cells separated by tabs.
	/// </summary>
	public class XPRtf : RichTextBox, IPObject
	{
		private Font _printFont;
		private bool _selectionOnly;
		private int _printPos;
		private int _bottom = 1;

		public void SetPrintDoc(PrintDocument printDocument) { }
		public void SetDefaultFont(Font font) { _printFont = font; }
		/// <summary>The font of the box's title, as the designer sets it.</summary>
		public Font TitleFont { get; set; }
		public void SetSelectionOnly(bool bSelectionOnly) { _selectionOnly = bSelectionOnly; }
		public SubArea GetSubArea() { return null; }
		public int GetBottom() { return _bottom; }

		public void BeginPrint(object sender, PrintEventArgs e)
		{
			_printPos = 0;
		}

		/// <summary>
		/// Prints the rest of the text from the current position (Graphics.RenderingOrigin, set by
		/// PDoc) down to the bottom margin.
		/// </summary>
		public void PrintPage(object sender, PrintPageEventArgs e)
		{
			string text = ToText(_selectionOnly).Replace("\r\n", "\n");
			Font font = _printFont ?? Font;
			float top = e.Graphics.RenderingOrigin.Y > 0 ? e.Graphics.RenderingOrigin.Y : e.MarginBounds.Top;
			float left = e.Graphics.RenderingOrigin.X > 0 ? e.Graphics.RenderingOrigin.X : e.MarginBounds.Left;
			RectangleF area = new RectangleF(left, top, e.MarginBounds.Right - left, e.MarginBounds.Bottom - top);
			string rest = _printPos < text.Length ? text.Substring(_printPos) : "";
			int chars, lines;
			StringFormat format = new StringFormat() { Trimming = StringTrimming.Word };
			SizeF used = e.Graphics.MeasureString(rest, font, area.Size, format, out chars, out lines);
			e.Graphics.DrawString(rest.Substring(0, chars), font, UIBrushes.Black, area, format);
			_printPos += chars;
			e.HasMorePages = _printPos < text.Length;
			_bottom = (int)(top + used.Height);
		}

		public void Print() { Print(false); }

		public void Print(bool bSelectionOnly)
		{
			_selectionOnly = bSelectionOnly;
			PrintDocument doc = new PrintDocument();
			doc.BeginPrint += BeginPrint;
			doc.PrintPage += PrintPage;
			doc.Print();
		}

		public string ToText() { return ToText(false); }

		public string ToText(bool bSelectionOnly)
		{
			return bSelectionOnly ? SelectedText : Text;
		}

		public string ToHTML() { return ToHTML(false); }

		/// <summary>As ToHTML(bSelectionOnly); the HTML holds the text only, so nothing is written to the image folder.</summary>
		public string ToHTML(bool bSelectionOnly, string imageDirectory) { return ToHTML(bSelectionOnly); }

		public string ToHTML(bool bSelectionOnly)
		{
			StringBuilder sb = new StringBuilder();
			foreach (string line in ToText(bSelectionOnly).Replace("\r", "").Split('\n'))
				sb.Append("<p>").Append(staticFuncs.StringToHTML(line)).Append("</p>\n");
			return sb.ToString();
		}

		public string ToRtf() { return ToRtf(false); }

		public string ToRtf(bool bSelectionOnly)
		{
			return bSelectionOnly ? SelectedRtf : Rtf;
		}

		public void ToClipboard() { ToClipboard(false); }

		public void ToClipboard(bool bSelectionOnly)
		{
			DataObject data = new DataObject();
			data.SetData(DataFormats.Text, ToText(bSelectionOnly));
			data.SetData(DataFormats.Html, staticFuncs.HTMLFragmentPrepareForClipboard("", ToHTML(bSelectionOnly)));
			data.SetData(DataFormats.Rtf, ToRtf(bSelectionOnly));
			Clipboard.SetDataObject(data, true);
		}

		private static readonly Regex _tokens = new Regex(@"<(/?)(\w+)[^>]*>|[^<]+", RegexOptions.Compiled);

		/// <summary>Appends the text of an HTML fragment; headings and table headers are bold.</summary>
		public void AddHTML(string html)
		{
			if (string.IsNullOrEmpty(html)) return;
			int bold = 0;
			bool firstCell = true;
			foreach (Match m in _tokens.Matches(html))
			{
				if (!m.Groups[2].Success)
				{
					string text = WebUtility.HtmlDecode(Regex.Replace(m.Value, @"[\r\n\t]+", ""));
					if (text.Length == 0) continue;
					SelectionStart = TextLength;
					SelectionFont = new Font(Font, bold > 0 ? FontStyle.Bold : FontStyle.Regular);
					AppendText(text);
					continue;
				}
				bool closing = m.Groups[1].Value == "/";
				switch (m.Groups[2].Value.ToLowerInvariant())
				{
					case "h1": case "h2": case "h3": case "h4": case "h5": case "h6": case "th": case "b": case "strong":
						bold += closing ? -1 : 1;
						if (closing && m.Groups[2].Value.ToLowerInvariant().StartsWith("h")) AppendText("\n");
						if (!closing && m.Groups[2].Value.ToLowerInvariant() == "th") { if (!firstCell) AppendText("\t"); firstCell = false; }
						break;
					case "td":
						if (!closing) { if (!firstCell) AppendText("\t"); firstCell = false; }
						break;
					case "tr":
						if (closing) AppendText("\n");
						firstCell = true;
						break;
					case "br":
						AppendText("\n");
						break;
					case "p":
						if (closing) AppendText("\n");
						break;
				}
			}
		}
	}
}
