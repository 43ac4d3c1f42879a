/*
 * Button variant that carries an image for its template to show, through an ImageSource dependency
 * property that defaults to null.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Selvolio.Shared.View.Controls
{
    public class RaButtonHeader : Button
    {
        // ImageSource
        public static readonly DependencyProperty ImageSourceProperty;

        static RaButtonHeader()
        {
            ImageSourceProperty = DependencyProperty.Register("ImageSource", typeof(ImageSource), typeof(RaButtonHeader), new PropertyMetadata(null));
            // Without this override the control would pick up Button's default style instead of a
            // theme style keyed to RaButtonHeader.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaButtonHeader), new FrameworkPropertyMetadata(typeof(RaButtonHeader)));
        }

        public ImageSource ImageSource
        {
            get => (ImageSource)GetValue(ImageSourceProperty);
            set => SetValue(ImageSourceProperty, value);
        }
    }
}
