/*
 * Maps a DKS value string to a fixed height by parsing it and switching on its direction. Eingang
 * and Ausgang give 8, Intern gives 18, and Keine and Auto give 32; any other direction or unusable
 * input gives 0. The conversion is one-way, and ConvertBack always yields null.
 */
using System;
using System.Globalization;
using System.Windows.Data;
using galvolin.bu.dms;
using galvolin.bu.dms.Data;

namespace Selvolio.EAkte.Shared.Views.Helper
{

    public class DksValueToSizeConverter : IValueConverter
    {
        /// <summary>
        /// Konvertierung von DKS eingänge auf eine maximale Höhe
        /// </summary>
        /// <param name="value">CDksValue z.B: J410</param>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Only an actual string passes; an int or any other type, as well as an empty or
            // whitespace-only string, returns 0 without parsing.
            if (value == null || value.GetType() != typeof(string) || string.IsNullOrWhiteSpace(value.ToString()))
            {
                return 0;
            }
            CDKSVonAnValue dksValue = new CDKSVonAnValue();
            dksValue.setValueAsString(value.ToString());

            switch (dksValue.TheRichtung.TheValue)
            {
                case EingangAusgangModi.Eingang:
                    return 8;
                case EingangAusgangModi.Ausgang:
                    return 8;
                case EingangAusgangModi.Intern:
                    return 18;
                case EingangAusgangModi.Keine:
                    return 32;
                case EingangAusgangModi.Auto:
                    return 32;
                default:
                    return 0;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return null;
        }

    }
}
