/*
 * Fills a combo box with the names of the installed font families when it loads. The names are
 * read once per instance through System.Drawing's InstalledFontCollection, cached in
 * PrimitiveFontNames and handed to the inherited PrimitiveItemsSource on every Loaded event.
 */
using System.Collections.Generic;
using System.Drawing.Text;
using System.Windows;

namespace Selvolio.Shared.View.Controls
{
    public class RaFontComboBox : RaComboBox
    {
        private string[] _primitiveFontNames;

        static RaFontComboBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaFontComboBox),
                new FrameworkPropertyMetadata(typeof(RaFontComboBox)));
        }

        public RaFontComboBox()
        {
            this.Loaded += RaFontComboBox_Loaded;
        }

        public string[] PrimitiveFontNames
        {
            // The first read enumerates the installed fonts, and later reads return the same
            // cached array.
            get { return _primitiveFontNames ?? (_primitiveFontNames = GetPrimitiveFontNames()); }
        }

        private string[] GetPrimitiveFontNames()
        {
            var installedFontCollection = new InstalledFontCollection();
            var defaultFontNames = new List<string>();
            foreach (var font in installedFontCollection.Families)
            {
                defaultFontNames.Add(font.Name);
            }

            return defaultFontNames.ToArray();
        }

        private void RaFontComboBox_Loaded(object sender, RoutedEventArgs e)
        {
            PrimitiveItemsSource = PrimitiveFontNames;
        }
    }
}
