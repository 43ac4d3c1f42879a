/*
 * Derives from XamGrid only to key its default style to RaGrid, so a theme style for this type
 * applies.
 */
using System.Windows;

namespace Selvolio.Shared.View.Controls
{
    public class RaGrid : Infragistics.Controls.Grids.XamGrid
    {
        static RaGrid()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaGrid), new FrameworkPropertyMetadata(typeof(RaGrid)));
        }
    }
}
