/*
 * A StyleSelector that only code in this assembly can construct, through its internal constructor.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

namespace Selvolio.Shared.View.Controls
{
    public class CalendarDayStyleSelector : StyleSelector
    {
        internal CalendarDayStyleSelector() { }

    }
}
