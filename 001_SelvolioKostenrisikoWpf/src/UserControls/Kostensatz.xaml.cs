/*
 * Code-behind that only loads the XAML; MainWindow reads its DataContext as a KostensatzViewModel.
 */
namespace Selvolio.Kostenrisiko.Wpf.UserControls
{
    using System.Windows.Controls;

    public partial class Kostensatz : UserControl
    {
        public Kostensatz()
        {
            InitializeComponent();
        }
    }
}
