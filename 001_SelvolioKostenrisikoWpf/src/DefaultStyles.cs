/*
 * Provides a check-button KeyDown handler whose body does nothing.
 */
namespace Selvolio.Kostenrisiko.Wpf;

using System.Windows.Input;
using Selvolio.Shared.View.Controls;

#pragma warning disable CA1822 // kann static gemacht werden (Handler!)
internal class DefaultStyles
{
    public void CheckButton_KeyDown(object sender, KeyEventArgs e)
    {
    }

}
