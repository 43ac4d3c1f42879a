/*
 * ScrollViewer subclass adding a ScrollBarWidth dependency property, 20 by default, and keying its
 * default style to its own type.
 */
using System.Windows;
using System.Windows.Controls;

namespace Selvolio.Shared.View.Controls
{
    public class RaScrollViewer : ScrollViewer
    {
        // ScrollBarWidth
        public static readonly DependencyProperty ScrollBarWidthProperty;

        static RaScrollViewer()
        {
            // The default must be 20.0, a double; an int would fail the property's type check at
            // registration.
            ScrollBarWidthProperty = DependencyProperty.Register("ScrollBarWidth", typeof(double), typeof(RaScrollViewer), new PropertyMetadata(20.0));
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaScrollViewer), new FrameworkPropertyMetadata(typeof(RaScrollViewer)));
        }

        public double ScrollBarWidth
        {
            get => (double)GetValue(ScrollBarWidthProperty);
            set => SetValue(ScrollBarWidthProperty, value);
        }
    }
}
