/*
 * A repeat button whose only change is a default style key of its own type.
 */
using System.Windows;
using System.Windows.Controls.Primitives;

namespace Selvolio.Shared.View.Controls {
    public class RaRepeatButton : RepeatButton {
        static RaRepeatButton() {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaRepeatButton), new FrameworkPropertyMetadata(typeof(RaRepeatButton)));
        }
    }
}
