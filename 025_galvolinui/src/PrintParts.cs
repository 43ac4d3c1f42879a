using System.Drawing;
using System.Drawing.Printing;

namespace galvolin.ui
{
	/// <summary>
	/// A forced page break in a PDoc: the page it stands on ends, and the next part starts on the
	/// following page.
	/// </summary>
	public class PONewPage : IPObject
	{
		private bool _broken;
		private int _bottom;

		public void SetPrintDoc(PrintDocument printDocument) { }
		public void BeginPrint(object sender, PrintEventArgs e) { _broken = false; }

		public void PrintPage(object sender, PrintPageEventArgs e)
		{
			// First call: the page ends here. Second call (on the new page): nothing more to print.
			e.HasMorePages = !_broken;
			_broken = true;
			_bottom = e.MarginBounds.Top;
		}

		public int GetBottom() { return _bottom; }
		public SubArea GetSubArea() { return null; }
		public void SetDefaultFont(Font font) { }
		public void SetSelectionOnly(bool bSelectionOnly) { }
		public void Print() { }
		public void Print(bool bSelectionOnly) { }
		public void ToClipboard() { }
		public void ToClipboard(bool bSelectionOnly) { }
		public string ToText() { return "\f"; }
		public string ToText(bool bSelectionOnly) { return ToText(); }
		public string ToHTML() { return "<div style=\"page-break-after:always\"></div>"; }
		public string ToHTML(bool bSelectionOnly) { return ToHTML(); }
		public string ToRtf() { return @"{\rtf1\page}"; }
		public string ToRtf(bool bSelectionOnly) { return ToRtf(); }
	}

	/// <summary>The printable area of the page being printed, in page units.</summary>
	public class PrinterBounds
	{
		public readonly RectangleF Bounds;

		public PrinterBounds(PrintPageEventArgs e)
		{
			Bounds = e.PageSettings.PrintableArea;
			if (e.PageSettings.Landscape)
				Bounds = new RectangleF(Bounds.Y, Bounds.X, Bounds.Height, Bounds.Width);
		}
	}
}
