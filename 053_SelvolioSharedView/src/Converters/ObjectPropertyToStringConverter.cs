/*
 * A binding converter that returns the value of the property named by PropertyName on the bound
 * object, or the object's ToString when PropertyName is null or empty. Deriving from
 * DependencyObject lets PropertyName itself be set through bindings. Only the forward direction is
 * implemented.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;

namespace Selvolio.Shared.View.Converters
{
    public class ObjectPropertyToStringConverter : DependencyObject, IValueConverter
    {
        #region Properties

        public string PropertyName
        {
            get { return (string)GetValue(PropertyNameProperty); }
            set { SetValue(PropertyNameProperty, value); }
        }

        public static readonly DependencyProperty PropertyNameProperty =
            DependencyProperty.Register("PropertyName", typeof(string), typeof(ObjectPropertyToStringConverter), new PropertyMetadata(string.Empty));

        #endregion
        #region Methods

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (string.IsNullOrEmpty(PropertyName))
                return value.ToString();

            // Returns the raw property value whatever its type; only the empty-name branch
            // produces a string.
            return value.GetType().GetProperty(PropertyName).GetValue(value, null);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion
    }
}
