// Stand-in for Infragistics' WPF tab control, month calendar and editor resources
// (Infragistics.Windows.Controls, Infragistics.Windows.Editors): own code, written from what the
// callers use.
using System.Collections.Generic;
using System.Windows.Controls;

namespace Infragistics.Windows.Controls
{
    public class XamTabControl : TabControl { }

    public class TabItemEx : TabItem { }
}

namespace Infragistics.Windows.Editors
{
    public class XamMonthCalendar : Calendar { }
}

namespace Infragistics.Windows.Editors.Resources
{
    /// <summary>Replaces the editors' own texts (such as the calendar's today button caption) by name.</summary>
    public static class Customizer
    {
        private static readonly Dictionary<string, string> Strings = new Dictionary<string, string>();

        public static void SetCustomizedString(string name, string value)
        {
            Strings[name] = value;
        }

        public static string GetCustomizedString(string name)
        {
            string value;
            return Strings.TryGetValue(name, out value) ? value : null;
        }
    }
}

namespace Infragistics.Windows.Selection
{
    /// <summary>Something a grid can select: a record or a cell.</summary>
    public interface ISelectableItem
    {
        bool IsSelected { get; }
    }
}
