/*
 * Turns a DKS value string into a vector image for its direction. The string is parsed into a
 * CDKSVonAnValue, and its direction picks a resource key. Each image is loaded on first need and
 * kept in a field of this converter instance, so bindings sharing one converter reuse the same
 * images. Keine and unknown directions give no image, and ConvertBack always returns null.
 */
using galvolin.bu.dms;
using galvolin.bu.dms.Data;
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;

namespace Selvolio.EAkte.Shared.Views.Helper
{

    public class DksValueToVectorGraphicConverter : IValueConverter
    {
        private DrawingImage _theEingangImage;
        private DrawingImage _theAusgangImage;
        private DrawingImage _theInternImage;
        private DrawingImage _theKeineImage;
        private DrawingImage _theAutoImage;

        /// <summary>
        /// Builds a fresh ResourceDictionary from the LocalResources.xaml pack URI on every call,
        /// so each load parses the whole dictionary. The as cast yields null if the key is missing
        /// or holds something other than a DrawingImage.
        /// </summary>
        private DrawingImage LoadImage(String ressourceName)
        {
            ResourceDictionary dict = new ResourceDictionary();
            dict.Source = new Uri("/Selvolio.EAkte.Shared.Views;component/Themes/LocalResources.xaml", UriKind.RelativeOrAbsolute);
            return dict[ressourceName] as DrawingImage;
        }
        /// <summary>
        /// Konvertiert DKS Einträge in Vektorgrafiken
        /// </summary>
        /// <param name="value">CDksValue z.B: J410</param>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
           // Unlike the size converter, an empty string is not rejected here and is still handed
           // to the parser.
           if (value == null || value.GetType() != typeof(string))
            {
                return null;
            }

            CDKSVonAnValue dksValue = new CDKSVonAnValue();
            dksValue.setValueAsString(value.ToString());

            switch (dksValue.TheRichtung.TheValue)
            {
                case EingangAusgangModi.Eingang:
                    // If LoadImage returns null the field stays null, so the lookup is repeated on
                    // the next conversion.
                    if (_theEingangImage == null)
                    {
                        _theEingangImage = LoadImage("DirectionFromImage"); 
                    }
                    return _theEingangImage;
                case EingangAusgangModi.Ausgang:
                    if (_theAusgangImage == null)
                    {
                        _theAusgangImage = LoadImage("DirectionToImage");
                    }
                    return _theAusgangImage;

                case EingangAusgangModi.Intern:
                    if (_theInternImage == null)
                        _theInternImage = LoadImage("SelvoLioLogoQuadratic");
                    return _theInternImage;
                // Nicht von Interesse
                case EingangAusgangModi.Keine:
                    return null;
                case EingangAusgangModi.Auto:
                    return _theAutoImage;
                default:
                    return null;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return null;
        }
    }
}
