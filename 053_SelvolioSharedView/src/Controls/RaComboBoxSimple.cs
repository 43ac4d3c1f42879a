/*
 * A ComboBox subtype whose only addition is a static constructor redirecting default style lookup
 * to a style keyed by this type.
 */
using System.Windows;
using System.Windows.Controls.Primitives;

namespace Selvolio.Shared.View.Controls
{
    public class RaComboBoxSimple : System.Windows.Controls.ComboBox
    {
        #region Members

        static RaComboBoxSimple()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaComboBoxSimple), new FrameworkPropertyMetadata(typeof(RaComboBoxSimple)));
        }

        #endregion
    }
}
