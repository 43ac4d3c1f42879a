/*
 * Derives a WPF Border whose property-change override only passes each change to the base class.
 */
using System.Windows;

namespace Selvolio.MasterData.View.Controls
{
    public class MyTestBorder : System.Windows.Controls.Border
    {
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
        }
    }
}
