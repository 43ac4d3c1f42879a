/*
 * ScrollBar whose default style lookup uses its own type, so a theme style keyed on RaScrollBar
 * applies to it.
 */
using System.Windows;
using System.Windows.Controls.Primitives;

namespace Selvolio.Shared.View.ControlsInternal
{
    public class RaScrollBar : ScrollBar
    {
        static RaScrollBar()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof (RaScrollBar), new FrameworkPropertyMetadata(typeof (RaScrollBar)));
        }
    }
}
