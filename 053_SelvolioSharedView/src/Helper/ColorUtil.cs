/*
 * Converts WPF colors to and from hue, saturation and value and blends a color channel by channel
 * over a background at a given opacity. ColorToHSV yields hue in degrees and saturation and value
 * in the 0 to 1 range, which are the ranges ColorFromHSV expects; ColorFromHSV always returns an
 * opaque color.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace Selvolio.Shared.View.Helper
{
	public class ColorUtil
	{
		public static void ColorToHSV(
			Color color, out double hue, out double saturation, out double value)
		{
			int max = Math.Max(color.R, Math.Max(color.G, color.B));
			int min = Math.Min(color.R, Math.Min(color.G, color.B));

			var drawingColor = System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B);
			drawingColor.GetHue();

			hue = drawingColor.GetHue();
			saturation = max == 0 ? 0 : 1d - (1d * min / max);
			value = max / 255d;
		}
		public static Color ColorFromHSV(double hue, double saturation, double value)
		{
			// hi picks the 60-degree sector and f the position inside it. For example, hue 90
			// gives hi 1 and f 0.5, so the result is (q, v, p), which for saturation 1 and value 1
			// is (128, 255, 0).
			int hi = Convert.ToInt32(Math.Floor(hue / 60)) % 6;
			double f = hue / 60 - Math.Floor(hue / 60);

			// Convert.ToByte throws outside 0 to 255, so saturation and value must stay within 0
			// to 1.
			value = value * 255;
			byte v = Convert.ToByte(value);
			byte p = Convert.ToByte(value * (1 - saturation));
			byte q = Convert.ToByte(value * (1 - f * saturation));
			byte t = Convert.ToByte(value * (1 - (1 - f) * saturation));

			if (hi == 0)
				return Color.FromArgb(255, v, t, p);
			else if (hi == 1)
				return Color.FromArgb(255, q, v, p);
			else if (hi == 2)
				return Color.FromArgb(255, p, v, t);
			else if (hi == 3)
				return Color.FromArgb(255, p, q, v);
			else if (hi == 4)
				return Color.FromArgb(255, t, p, v);
			else
				return Color.FromArgb(255, v, p, q);
		}

		internal static Color ApplyOpacityToRGB(Color color, Color backgroundColor, double opacity)
		{
			byte topA = ApplyOpacityToColorValue(color.R, backgroundColor.R, opacity);
			byte topG = ApplyOpacityToColorValue(color.G, backgroundColor.G, opacity);
			byte topB = ApplyOpacityToColorValue(color.B, backgroundColor.B, opacity);

			return Color.FromRgb(topA, topG, topB);
		}
		internal static byte ApplyOpacityToColorValue(byte colorValue, byte backgroundColorValue, double opacity)
		{
			// Linear blend, e.g. channel 200 over background 100 at opacity 0.25 gives 50 + 75 =
			// 125.
			return (byte)Math.Round((opacity * colorValue) + ((1 - opacity) * backgroundColorValue));
		}
	}
}
