/*
 * Adds nothing to ListBox except a default style key of its own type, so a RaListBox style
 * applies.
 */
using System.Windows;
using System.Windows.Controls;

namespace Selvolio.Shared.View.Controls
{
    public class RaListBox : ListBox
    {
        static RaListBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaListBox), new FrameworkPropertyMetadata(typeof(RaListBox)));
        }

        public RaListBox()
        {
        }
    }
}
