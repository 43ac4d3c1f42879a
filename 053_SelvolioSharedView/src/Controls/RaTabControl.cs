using Infragistics.Windows.Controls;
using System.Windows;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// Standard Tab Control is not able to arrange itself like the TabControl from Infragistics.
    /// Therefor we have to inherit the original XamTabControl to get own arrangement.
    /// </summary>
    public class RaTabControl : XamTabControl
    {
        /// <summary>
        /// Points the default style key at this type, so the theme style for RaTabControl is used
        /// instead of XamTabControl's.
        /// </summary>
        static RaTabControl()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaTabControl), new FrameworkPropertyMetadata(typeof(RaTabControl)));
        }
    }
}
