/*
 * Turns a nine-digit string, with blue, green and red as three decimal digits each, into a
 * SolidColorBrush for WPF bindings, and turns a brush back into that string.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;

namespace Selvolio.RaComfoBox.View.Converters
{
    class BrushColorConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var text = value as string;
            if (string.IsNullOrEmpty(text))
            {
                return null;
            }

            if (text.Length != 9)
            {
                return null;
            }

            // Digits are read blue first, so "000128255" gives B 0, G 128, R 255; a group with a
            // non-digit or a value above 255 makes Byte.Parse throw.
            var b = Byte.Parse(text.Substring(0, 3));
            var g = Byte.Parse(text.Substring(3, 3));
            var r = Byte.Parse(text.Substring(6, 3));

            return new SolidColorBrush(Color.FromRgb(r, g, b));
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var brush = value as SolidColorBrush;
            if (brush == null)
            {
                return null;
            }

            // Each channel is padded to three digits, so the string round-trips through Convert.
            return string.Format("{0:000}{1:000}{2:000}", brush.Color.B, brush.Color.G, brush.Color.R);
        }
    }
}
