/*
 * Derives a WPF ScrollBar whose property-change override adds no behavior of its own.
 */
using System.Windows;

namespace Selvolio.MasterData.View.Controls
{
    public class MyTestScrollBar : System.Windows.Controls.Primitives.ScrollBar
    {
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            // Calling base keeps the ScrollBar's own property-change handling in effect.
            base.OnPropertyChanged(e);
        }
    }
}
