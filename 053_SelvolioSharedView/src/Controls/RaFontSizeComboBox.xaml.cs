/*
 * Offers a fixed list of font sizes in a combo box, assigned to the inherited PrimitiveItemsSource
 * on each Loaded event. The list is built lazily unless a caller sets DefaultFontSizes first.
 */
using System.Windows;

namespace Selvolio.Shared.View.Controls
{
    public class RaFontSizeComboBox : RaComboBox
    {
        private double[] _defaultFontSizes;

        /// <summary>
        /// ItemFontName and ShowFontName are only stored here; no code in this class reads them.
        /// </summary>
        public static readonly DependencyProperty ItemFontNameProperty = DependencyProperty.Register(
            nameof(ItemFontName),
            typeof(string),
            typeof(RaFontSizeComboBox),
            new PropertyMetadata("Segoe UI"));
        public static readonly DependencyProperty ShowFontNameProperty = DependencyProperty.Register(
            nameof(ShowFontName),
            typeof(bool),
            typeof(RaFontSizeComboBox),
            new PropertyMetadata(false));

        static RaFontSizeComboBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaFontSizeComboBox),
                new FrameworkPropertyMetadata(typeof(RaFontSizeComboBox)));
        }

        public RaFontSizeComboBox()
        {
            this.Loaded += RaFontSizeComboBox_Loaded;
        }

        public double[] DefaultFontSizes
        {
            // Setting null makes the next read rebuild the defaults, and a replacement array
            // reaches the items source only at the next Loaded event.
            get { return _defaultFontSizes ?? (_defaultFontSizes = GetDefaultFontNames()); }
            set { _defaultFontSizes = value; }
        }


        /// <summary>
        /// Steps by one half from 8 to 12: i runs from 8 to 12, and every value except 12 is
        /// followed by its half step, giving 8, 8.5 through 11.5, 12, which is nine sizes in all.
        /// </summary>
        private double[] GetDefaultFontNames()
        {
            var defaultFontSizes = new System.Collections.Generic.List<double>();
            for (int i = 8; i <= 12; i++)
            {
                defaultFontSizes.Add(i);
                if (i < 12)
                {
                    defaultFontSizes.Add(i + .5);
                }
            }

            return defaultFontSizes.ToArray();
        }

        private void RaFontSizeComboBox_Loaded(object sender, RoutedEventArgs e)
        {
            PrimitiveItemsSource = DefaultFontSizes;
        }

        public string ItemFontName
        {
            get { return (string)GetValue(ItemFontNameProperty); }
            set { SetValue(ItemFontNameProperty, value); }
        }

        public bool ShowFontName
        {
            get { return (bool)GetValue(ShowFontNameProperty); }
            set { SetValue(ShowFontNameProperty, value); }
        }
    }
}
