/*
 * A numeric range slider with its own default style key. It exposes ButtonWidth and ButtonHeight
 * as dependency properties, so they can be set or bound in XAML.
 */
using System.Windows;
using Infragistics.Controls.Editors;

namespace Selvolio.Shared.View.Controls {
    public class RaNumericRangeSlider : XamNumericRangeSlider {
        /// <summary>
        /// Both sizes default to 20 and have no change callback, so nothing in this class reacts
        /// when they change.
        /// </summary>
        public static readonly DependencyProperty ButtonWidthProperty =
            DependencyProperty.Register("ButtonWidth", typeof(double), typeof(RaNumericRangeSlider),
                                        new PropertyMetadata(20.0));

        public static readonly DependencyProperty ButtonHeightProperty =
            DependencyProperty.Register("ButtonHeight", typeof(double), typeof(RaNumericRangeSlider),
                                        new PropertyMetadata(20.0));

        static RaNumericRangeSlider()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaNumericRangeSlider), new FrameworkPropertyMetadata(typeof(RaNumericRangeSlider)));
        }

        public double ButtonWidth {
            get { return (double) GetValue(ButtonWidthProperty); }
            set { SetValue(ButtonWidthProperty, value); }
        }

        public double ButtonHeight {
            get { return (double) GetValue(ButtonHeightProperty); }
            set { SetValue(ButtonHeightProperty, value); }
        }
    }
}
