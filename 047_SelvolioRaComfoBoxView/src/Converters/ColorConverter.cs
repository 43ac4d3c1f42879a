/*
 * Uses the same nine-digit blue-green-red string format as the brush converter, but yields a Color
 * and falls back to DefaultColor instead of null for empty or wrongly sized input.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace Selvolio.RaComfoBox.View.Converters
{
    class ColorConverter : IValueConverter
    {
        /// <summary>
        /// Returned for empty input or input that is not nine characters long; it stays null unless
        /// set.
        /// </summary>
        public Color? DefaultColor { get; set; }

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var text = value as string;
            if (string.IsNullOrEmpty(text))
            {
                return this.DefaultColor;
            }

            if (text.Length != 9)
            {
                return this.DefaultColor;
            }

            var b = Byte.Parse(text.Substring(0, 3));
            var g = Byte.Parse(text.Substring(3, 3));
            var r = Byte.Parse(text.Substring(6, 3));

            return Color.FromRgb(r, g, b);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value == null)
            {
                return null;
            }

            // Any non-null value must be a Color, or the cast throws; the output is B, G and R,
            // each padded to three digits.
            var color = (Color) value;
            return string.Format("{0:000}{1:000}{2:000}", color.B, color.G, color.R);
        }
    }
}
