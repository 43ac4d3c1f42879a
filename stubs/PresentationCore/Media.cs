// Stand-in for WPF's PresentationCore under Mono (which has none): System.Windows.Media.Color, Colors and
// SolidColorBrush as values that code outside a window computes (042's dunning colour of a case file), own code.
using System.Globalization;

namespace System.Windows.Media
{
    /// <summary>A colour as alpha, red, green and blue bytes.</summary>
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }

        public static Color FromArgb(byte a, byte r, byte g, byte b)
        {
            return new Color { A = a, R = r, G = g, B = b };
        }

        /// <summary>The colour as #AARRGGBB.</summary>
        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "#{0:X2}{1:X2}{2:X2}{3:X2}", A, R, G, B);
        }
    }

    /// <summary>Named colours (those the suite names).</summary>
    public static class Colors
    {
        public static Color Gold { get { return Color.FromArgb(255, 255, 215, 0); } }
        public static Color Orange { get { return Color.FromArgb(255, 255, 165, 0); } }
        public static Color Red { get { return Color.FromArgb(255, 255, 0, 0); } }
    }

    /// <summary>A brush of one colour.</summary>
    public sealed class SolidColorBrush
    {
        public SolidColorBrush(Color color)
        {
            Color = color;
        }

        public Color Color { get; set; }
    }
}
