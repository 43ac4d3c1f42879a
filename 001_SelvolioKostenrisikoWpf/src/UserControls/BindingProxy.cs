/*
 * Carries one bindable Data value. Placed as a Freezable in resources, it can receive the
 * inherited DataContext, so elements outside the visual tree can bind through it.
 */
namespace Selvolio.Kostenrisiko.Wpf.UserControls;

using System.Windows;

public class BindingProxy : Freezable
{
    protected override Freezable CreateInstanceCore()
    {
        return new BindingProxy();
    }

    public object Data
    {
        get => this.GetValue(DataProperty);
        set => this.SetValue(DataProperty, value);
    }

    public static readonly DependencyProperty DataProperty =
        DependencyProperty.Register("Data", typeof(object), typeof(BindingProxy));
}
