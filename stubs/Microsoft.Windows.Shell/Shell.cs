// Stand-in for the WPF Shell Integration Library (Microsoft.Windows.Shell): the window-frame metrics and the
// system-menu call that the callers use, done through WPF's own System.Windows.SystemParameters/SystemCommands.
using System.Windows;

namespace Microsoft.Windows.Shell
{
    public class SystemParameters2
    {
        private static SystemParameters2 _current;

        public static SystemParameters2 Current
        {
            get { return _current ?? (_current = new SystemParameters2()); }
        }

        public Thickness WindowNonClientFrameThickness
        {
            get { return System.Windows.SystemParameters.WindowNonClientFrameThickness; }
        }
    }

    public static class SystemCommands
    {
        public static void ShowSystemMenu(Window window, Point screenLocation)
        {
            System.Windows.SystemCommands.ShowSystemMenu(window, screenLocation);
        }
    }
}
