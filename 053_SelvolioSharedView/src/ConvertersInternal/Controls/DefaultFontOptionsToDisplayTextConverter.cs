/*
 * Turns a FontOptions value into a short label for its style and weight, and gives empty text for
 * any value that is not a FontOptions.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Shared.View.ConvertersInternal.Controls
{
    internal class DefaultFontOptionsToDisplayTextConverter : IValueConverter
    {
        #region Methods

        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var fontOptions = value as FontOptions;
            if (fontOptions == null)
                return string.Empty;

            return GetDisplayName(fontOptions.FontStyle, fontOptions.FontWeight);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Example: bold italic gives "Fett Kursiv", and normal style with normal weight gives
        /// "Normal". Any weight other than Normal, even a lighter one, adds "Fett". Only Italic
        /// adds "Kursiv", so Oblique at normal weight yields an empty string.
        /// </summary>
        private string GetDisplayName(FontStyle style, FontWeight weight)
        {
            if (style == FontStyles.Normal && weight == FontWeights.Normal)
                return "Normal";

            List<string> parts = new List<string>();
            if (weight != FontWeights.Normal)
                parts.Add("Fett");
            if (style == FontStyles.Italic)
                parts.Add("Kursiv");
            return string.Join(" ", parts);
        }
        #endregion
    }
}
