/*
 * Font, text-measuring, base64, HTML, clipboard and painting helpers for the WinForms controls,
 * plus a second staticFuncs in another namespace that only forwards some of them. The style and
 * size setters give back the very Font they were passed when nothing would change, and a new Font
 * otherwise. HTMLFragmentPrepareForClipboard wraps HTML (such as what XPRtf.ToHTML builds) in the
 * clipboard header, and renderRadioCheckButton paints a flat check or radio box and its caption.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace galvolin.ui
{
	/// <summary>Size of a text in the control's font.</summary>
	public static class MyExtensions
	{
		public static Size MeasureString(this Control ctrl, string text)
		{
			// A null text is measured as the empty string, so it gives a zero-width size instead
			// of failing.
			return TextRenderer.MeasureText(text ?? "", ctrl.Font);
		}
	}

	/// <summary>
	/// Helpers shared by the controls: fonts, text measuring, borders, HTML and design mode.
	/// </summary>
	public static class staticFuncs
	{
		public static readonly char[] chrTab = { '\t' };

		public static Font NewFont(string name, float size)
		{
			return NewFont(name, size, FontStyle.Regular, GraphicsUnit.Point);
		}

		public static Font NewFont(string name, float size, GraphicsUnit unit)
		{
			return NewFont(name, size, FontStyle.Regular, unit);
		}

		/// <summary>
		/// Example: NewFont("Arial", 0) and NewFont("Arial", -2) both give a 1-point font.
		/// </summary>
		public static Font NewFont(string name, float size, FontStyle style, GraphicsUnit unit)
		{
			// Font throws for sizes below or at 0.
			return new Font(name, size > 0 ? size : 1f, style, unit);
		}

		public static Font SetBold(this Font font, bool on)
		{
			return SetStyle(font, FontStyle.Bold, on);
		}

		public static Font SetItalic(this Font font, bool on)
		{
			return SetStyle(font, FontStyle.Italic, on);
		}

		public static Font SetUnderline(this Font font, bool on)
		{
			return SetStyle(font, FontStyle.Underline, on);
		}

		private static Font SetStyle(Font font, FontStyle flag, bool on)
		{
			// Example: a Bold|Italic font with SetBold(false) gives Italic, a new Font.
			// SetBold(true) on a bold font leaves the style equal, so the same instance comes
			// back, and disposing the result also disposes the argument.
			FontStyle style = on ? font.Style | flag : font.Style & ~flag;
			return style == font.Style ? font : new Font(font, style);
		}

		public static Font FontChangeBold(Font font, bool on) { return SetBold(font, on); }

		public static Font FontChangeSize(Font font, float size) { return SetSize(font, size); }

		public static Font SetSize(this Font font, float size)
		{
			// The comparison uses the requested size, so only a positive size different from the
			// current one makes a new Font; a size of 0 or less becomes 1 in the font's own unit.
			return size == font.Size ? font : new Font(font.FontFamily, size > 0 ? size : 1f, font.Style, font.Unit);
		}

		/// <summary>An image as base64 PNG, for data: URLs.</summary>
		public static string GetBase64StringFromImage(Image image)
		{
			using (System.IO.MemoryStream ms = new System.IO.MemoryStream())
			{
				// Always PNG, whatever format the image was loaded from.
				image.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
				return Convert.ToBase64String(ms.ToArray());
			}
		}

		/// <summary>A text (e.g. SVG) as base64 of its UTF-8 bytes.</summary>
		public static string GetBase64StringFromString(string text)
		{
			return Convert.ToBase64String(Encoding.UTF8.GetBytes(text ?? ""));
		}

		/// <summary>Same family, size, unit and style.</summary>
		public static bool ValueEquals(this Font font, Font other)
		{
			// Compares by family name, not by FontFamily object, so two separately created fonts
			// of the same settings are equal; a null other gives false.
			return other != null && font.Name == other.Name && font.Size == other.Size && font.Unit == other.Unit && font.Style == other.Style;
		}

		public static float TextWidth(Control ctrl, string text)
		{
			return TextRenderer.MeasureText(text ?? "", ctrl.Font).Width;
		}

		/// <summary>Width of the drawn characters, without the padding MeasureString adds.</summary>
		public static float MeasureDisplayStringWidth(Graphics graphics, string text, Font font)
		{
			if (string.IsNullOrEmpty(text)) return 0f;
			// GenericTypographic drops the padding MeasureString adds, and MeasureTrailingSpaces
			// makes "ab " measure wider than "ab". Measuring from a point sets no layout width, so
			// the text is never wrapped.
			StringFormat format = new StringFormat(StringFormat.GenericTypographic) { FormatFlags = StringFormatFlags.MeasureTrailingSpaces };
			return graphics.MeasureString(text, font, new PointF(0, 0), format).Width;
		}

		public static bool IsDesignMode()
		{
			// Design mode is either what the license manager reports or the code running inside
			// Visual Studio's devenv process.
			return LicenseManager.UsageMode == LicenseUsageMode.Designtime || Process.GetCurrentProcess().ProcessName == "devenv";
		}

		public static string StringToHTML(string text)
		{
			if (text == null) return "";
			return System.Net.WebUtility.HtmlEncode(text);
		}

		/// <summary>
		/// Wraps an HTML fragment in the clipboard's "HTML Format" header with its byte offsets.
		/// </summary>
		public static string HTMLFragmentPrepareForClipboard(string title, string fragment)
		{
			const string header = "Version:0.9\r\nStartHTML:{0:0000000000}\r\nEndHTML:{1:0000000000}\r\nStartFragment:{2:0000000000}\r\nEndFragment:{3:0000000000}\r\n";
			string pre = "<html><head><meta http-equiv=\"Content-Type\" content=\"text/html; charset=utf-8\"><title>" + StringToHTML(title) + "</title></head><body><!--StartFragment-->";
			string post = "<!--EndFragment--></body></html>";
			// Every offset is padded to ten digits, so formatting with zeros gives the final
			// header length: 13+22+20+26+24 = 105, which is StartHTML. The header is ASCII, so its
			// characters count as bytes.
			int headerLength = string.Format(header, 0, 0, 0, 0).Length;
			int startHtml = headerLength;
			int startFragment = startHtml + Encoding.UTF8.GetByteCount(pre);
			// Offsets count UTF-8 bytes, not characters: a fragment "ä" moves EndFragment two
			// bytes past StartFragment.
			int endFragment = startFragment + Encoding.UTF8.GetByteCount(fragment ?? "");
			int endHtml = endFragment + Encoding.UTF8.GetByteCount(post);
			return string.Format(header, startHtml, endHtml, startFragment, endFragment) + pre + fragment + post;
		}

		/// <summary>Draws a one-pixel border in the given colour around the control.</summary>
		public static void DrawBorderFixedSingle(Control ctrl, Color color)
		{
			using (Graphics g = ctrl.CreateGraphics())
			using (Pen pen = new Pen(color))
			{
				// Drawing to Width-1 and Height-1 keeps the right and bottom edges inside the
				// control, since DrawRectangle covers one pixel more than its size.
				g.DrawRectangle(pen, 0, 0, ctrl.Width - 1, ctrl.Height - 1);
			}
		}

		/// <summary>
		/// After WM_PAINT/WM_NCPAINT of a control with a single border, draws that border in the
		/// given colour; returns the message's result.
		/// </summary>
		public static IntPtr DrawBorderFixedSingle(Message m, Control ctrl, BorderStyle style, Color color)
		{
			const int WM_PAINT = 0x000F, WM_NCPAINT = 0x0085;
			// For other messages or other border styles nothing is drawn; the message's result is
			// passed back unchanged in every case.
			if ((m.Msg == WM_PAINT || m.Msg == WM_NCPAINT) && style == BorderStyle.FixedSingle)
				DrawBorderFixedSingle(ctrl, color);
			return m.Result;
		}

		/// <summary>
		/// Paints the box (round or square) and the text of a flat radio/check button.
		/// </summary>
		public static void renderRadioCheckButton(ButtonBase ctrl, PaintEventArgs e, Appearance appearance, Padding borderWidths,
			bool hover, bool isChecked, BoxStyle style, ContentAlignment checkAlign, int boxTextSpacing)
		{
			Graphics g = e.Graphics;
			// In Button appearance only the caption is drawn, centred, and no box.
			if (appearance == Appearance.Button)
			{
				TextRenderer.DrawText(g, ctrl.Text, ctrl.Font, ctrl.ClientRectangle, ctrl.ForeColor,
					TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
				return;
			}
			// The box is at most 13 pixels, smaller in controls under 15 pixels tall: height 10
			// gives 8, placed at y = (10-8)/2 = 1.
			int box = Math.Min(13, ctrl.Height - 2);
			// Only the three right-hand alignments put the box at the right edge; any other value
			// puts it at x = 1.
			bool right = checkAlign == ContentAlignment.MiddleRight || checkAlign == ContentAlignment.TopRight || checkAlign == ContentAlignment.BottomRight;
			Rectangle boxRect = new Rectangle(right ? ctrl.Width - box - 1 : 1, (ctrl.Height - box) / 2, box, box);
			// Hover shows the highlight colour; a disabled control draws the border in GrayText
			// either way.
			Color border = hover ? SystemColors.Highlight : UIGlobalVars.DefaultBorderColorDark;
			using (Pen pen = new Pen(ctrl.Enabled ? border : SystemColors.GrayText))
			using (Brush fill = new SolidBrush(ctrl.Enabled ? SystemColors.Window : SystemColors.Control))
			using (Brush mark = new SolidBrush(ctrl.Enabled ? ctrl.ForeColor : SystemColors.GrayText))
			{
				if (style == BoxStyle.Round)
				{
					g.FillEllipse(fill, boxRect);
					g.DrawEllipse(pen, boxRect);
					if (isChecked)
					{
						Rectangle dot = boxRect;
						// A 13-pixel box gives a 7-pixel dot.
						dot.Inflate(-3, -3);
						g.FillEllipse(mark, dot);
					}
				}
				else
				{
					g.FillRectangle(fill, boxRect);
					g.DrawRectangle(pen, boxRect);
					if (isChecked)
					{
						using (Pen check = new Pen(ctrl.Enabled ? ctrl.ForeColor : SystemColors.GrayText, 2f))
						{
							// For a 13-pixel box at x = 1 and top t, the mark runs through (4,
							// t+6), (6, t+10) and (11, t+3).
							g.DrawLines(check, new[] {
								new Point(boxRect.Left + 3, boxRect.Top + box / 2),
								new Point(boxRect.Left + box / 2 - 1, boxRect.Bottom - 3),
								new Point(boxRect.Right - 3, boxRect.Top + 3) });
						}
					}
				}
			}
			// The caption takes the space on the other side of the box, less boxTextSpacing.
			Rectangle textRect = right
				? new Rectangle(0, 0, boxRect.Left - boxTextSpacing, ctrl.Height)
				: new Rectangle(boxRect.Right + boxTextSpacing, 0, ctrl.Width - boxRect.Right - boxTextSpacing, ctrl.Height);
			TextRenderer.DrawText(g, ctrl.Text, ctrl.Font, textRect, ctrl.Enabled ? ctrl.ForeColor : SystemColors.GrayText,
				TextFormatFlags.VerticalCenter | (right ? TextFormatFlags.Right : TextFormatFlags.Left));
			// The focus rectangle surrounds the caption area, not the box.
			if (ctrl.Focused)
				ControlPaint.DrawFocusRectangle(g, textRect);
		}
	}
}

namespace talrevik.central.global.definitions
{
	/// <summary>The helpers under the name the form elements call them by.</summary>
	public static class staticFuncs
	{
		/// <summary>
		/// Each method here calls the galvolin.ui helper of the same name with the same arguments.
		/// </summary>
		public static string StringToHTML(string text)
		{
			return galvolin.ui.staticFuncs.StringToHTML(text);
		}

		public static System.Drawing.Font NewFont(string name, float size)
		{
			return galvolin.ui.staticFuncs.NewFont(name, size);
		}

		public static System.Drawing.Font NewFont(string name, float size, System.Drawing.GraphicsUnit unit)
		{
			return galvolin.ui.staticFuncs.NewFont(name, size, unit);
		}

		public static System.Drawing.Font NewFont(string name, float size, System.Drawing.FontStyle style, System.Drawing.GraphicsUnit unit)
		{
			return galvolin.ui.staticFuncs.NewFont(name, size, style, unit);
		}

		public static float MeasureDisplayStringWidth(System.Drawing.Graphics graphics, string text, System.Drawing.Font font)
		{
			return galvolin.ui.staticFuncs.MeasureDisplayStringWidth(graphics, text, font);
		}
	}
}
