/*
 * Turns a FontOptions value into lowercase sample text describing its style and weight, and gives
 * empty text for any value that is not a FontOptions.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Shared.View.ConvertersInternal.Controls
{
    public class SampleFontOptionsToDisplayTextConverter : IValueConverter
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
        /// Example: bold italic gives "fett kursiv", and normal style with normal weight gives
        /// "Custom Text". Any non-Normal weight adds "fett", and only Italic adds "kursiv", so
        /// Oblique at normal weight yields an empty string.
        /// </summary>
        private string GetDisplayName(FontStyle style, FontWeight weight)
        {
            if (style == FontStyles.Normal && weight == FontWeights.Normal)
                return "Custom Text";

            List<string> parts = new List<string>();
            if (weight != FontWeights.Normal)
                parts.Add("fett");
            if (style == FontStyles.Italic)
                parts.Add("kursiv");
            return string.Join(" ", parts);
        }
        #endregion
    }
}
