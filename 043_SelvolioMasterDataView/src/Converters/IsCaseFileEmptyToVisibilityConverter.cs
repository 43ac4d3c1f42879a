using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using Selvolio.MasterData.DataProvider.Model;

namespace Selvolio.MasterData.View.Converters
{
    /// <summary>
    /// A case file without a number (or none) gives Collapsed, any other gives Visible; one-way only.
    /// </summary>
    internal class IsCaseFileEmptyToVisibilityConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return string.IsNullOrEmpty((value as CaseFileM)?.Number) ? Visibility.Collapsed : Visibility.Visible;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
