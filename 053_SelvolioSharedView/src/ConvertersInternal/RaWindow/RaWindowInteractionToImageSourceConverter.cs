/*
 * Maps an InteractionType to its icon from a vector-graphics resource dictionary, using the key
 * "Mouse" for Mouse and "Hand_Touch" for Touch. The dictionary is loaded on the first Convert call
 * and cached in a static field, shared by every instance of the converter. Reverse conversion is
 * not supported.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using System.Windows.Media;
using Selvolio.Shared.View.Types;
using Selvolio.Shared.ViewModel.Resources;

namespace Selvolio.Shared.View.ConvertersInternal.RaWindow
{
    public class RaWindowInteractionToImageSourceConverter : IValueConverter
    {
        #region Fields

        private static SharedResourceDictionary _sharedResourceDictionary;

        #endregion Fields
        #region Properties

        private static SharedResourceDictionary SharedResourceDictionary
        {
            // The ?? keeps the first dictionary created; later calls reuse it without reloading
            // the resource file.
            get { return _sharedResourceDictionary = _sharedResourceDictionary ?? new SharedResourceDictionary {Source = new Uri("Selvolio.Shared.View;component/Resources/VectorGraphics/MCollectionGraphics.xaml", UriKind.RelativeOrAbsolute)}; }
        }
        #endregion Properties
        #region Methods

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The value is unboxed directly, so a null or non-InteractionType value throws, as
            // does any enum member other than Mouse and Touch.
            switch ((InteractionType)value)
            {
                case InteractionType.Mouse:
                    // The as cast yields null if the entry is not an ImageSource.
                    return SharedResourceDictionary["Mouse"] as ImageSource;
                case InteractionType.Touch:
                    return SharedResourceDictionary["Hand_Touch"] as ImageSource;
                default:
                    throw new NotImplementedException();
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        #endregion Methods
    }
}
