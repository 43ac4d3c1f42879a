/*
 * Derives from XamDataGrid only to key its default style to RaDataGrid, so a theme style for this
 * type applies.
 */
using System.Windows;

namespace Selvolio.Shared.View.Controls
{
    public class RaDataGrid : Infragistics.Windows.DataPresenter.XamDataGrid
    {
        static RaDataGrid()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaDataGrid), new FrameworkPropertyMetadata(typeof(RaDataGrid)));            
        }
    }
}
