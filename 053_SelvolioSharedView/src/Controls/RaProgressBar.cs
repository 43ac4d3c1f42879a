/*
 * ProgressBar subclass whose only change is to resolve its default style by its own type.
 */
using System.Windows;
using System.Windows.Controls;

namespace Selvolio.Shared.View.Controls
{
    public class RaProgressBar : ProgressBar
    {
        static RaProgressBar()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaProgressBar), new FrameworkPropertyMetadata(typeof(RaProgressBar)));
        }
    }
}
