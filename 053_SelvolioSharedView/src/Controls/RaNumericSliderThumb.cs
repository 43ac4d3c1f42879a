/*
 * A numeric slider thumb whose only change is a default style key of its own type.
 */
using System.Windows;
using Infragistics.Controls.Editors;

namespace Selvolio.Shared.View.Controls {
    public class RaNumericSliderThumb : XamSliderNumericThumb {
        static RaNumericSliderThumb()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaNumericSliderThumb), new FrameworkPropertyMetadata(typeof(RaNumericSliderThumb)));
        }
    }
}
