/*
 * Code-behind that only loads the control's XAML layout.
 */
namespace Selvolio.Kostenrisiko.Wpf.UserControls;
using System.Windows.Controls;

public partial class Aussergerichtlich : UserControl
{
    public Aussergerichtlich()
    {
        InitializeComponent();
    }
}
