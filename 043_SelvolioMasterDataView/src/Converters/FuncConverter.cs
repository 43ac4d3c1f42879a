/*
 * Adapts any delegate into a WPF value converter for one-way bindings: Convert passes only the
 * value to the delegate, ignoring target type, parameter and culture. ConvertBack throws
 * NotSupportedException.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace Selvolio.MasterData.View.Converters
{
    internal class FuncConverter : IValueConverter
    {
        private Func<object, object> converter { get; set; }
        public FuncConverter(Func<object, object> convert)
        {
            this.converter = convert;
        }
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return this.converter(value);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
