// Stand-in for TheArtOfDev.HtmlRenderer (WinForms), not served here: a plain renderer that draws
// the text of the HTML (tags left out, <br> as line break) wrapped to the width. Own code.
using System.Drawing;
using System.Net;
using System.Text.RegularExpressions;

namespace TheArtOfDev.HtmlRenderer.WinForms
{
	public static class HtmlRender
	{
		public static SizeF RenderGdiPlus(Graphics g, string html, float left = 0, float top = 0, float maxWidth = 0)
		{
			string text = Regex.Replace(html ?? "", @"<br\s*/?>", "\n", RegexOptions.IgnoreCase);
			text = WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", ""));
			Match size = Regex.Match(html ?? "", @"font-size:\s*([\d.]+)px", RegexOptions.IgnoreCase);
			Match family = Regex.Match(html ?? "", @"font-family:\s*'?([^;']+)", RegexOptions.IgnoreCase);
			float px = size.Success ? float.Parse(size.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture) : 12f;
			using (Font font = new Font(family.Success ? family.Groups[1].Value.Trim() : "Arial", px, GraphicsUnit.Pixel))
			{
				SizeF measured = maxWidth > 0 ? g.MeasureString(text, font, (int)maxWidth) : g.MeasureString(text, font);
				g.DrawString(text, font, Brushes.Black, new RectangleF(left, top, maxWidth > 0 ? maxWidth : measured.Width, measured.Height));
				return measured;
			}
		}
	}
}
