/*
 * Uses WMI to tell whether Windows reports a keyboard, starts TabTip.exe from the Common Program
 * Files folder, and closes the touch keyboard. Closing finds the window by its class name and
 * posts a WM_SYSCOMMAND/SC_CLOSE message to it. The three methods are independent of each other.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Management;
using System.Runtime.InteropServices;

namespace Selvolio.Shared.Input
{
    /// <summary>
    /// Windows' on-screen touch keyboard (TabTip.exe): whether a hardware keyboard is attached,
    /// and opening and closing the touch keyboard.
    /// </summary>
    public class KeyboardHelper
    {
        /// <summary>
        /// Win32 values: WM_SYSCOMMAND with SC_CLOSE asks a window to close, as its system-menu
        /// Close does.
        /// </summary>
        private const int WM_SYSCOMMAND = 0x0112;
        private const int SC_CLOSE = 0xF060;

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr FindWindow(string lpClassName, string lpWindowName);

        [DllImport("user32.dll")]
        private static extern bool PostMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        /// <summary>True when Windows reports at least one keyboard device.</summary>
        public bool IsKeyboardPresent()
        {
            // The using block disposes the searcher once the count is read; Get runs the query.
            using (var searcher = new ManagementObjectSearcher("SELECT DeviceID FROM Win32_Keyboard"))
            {
                return searcher.Get().Count > 0;
            }
        }

        public void OpenTouchKeyboard()
        {
            var tabTip = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), @"microsoft shared\ink\TabTip.exe");
            Process.Start(tabTip);
        }

        public void CloseTouchKeyboard()
        {
            var window = FindWindow("IPTip_Main_Window", null);
            // FindWindow returns IntPtr.Zero when no touch-keyboard window exists, and then
            // nothing is posted.
            if (window != IntPtr.Zero)
            {
                // PostMessage queues the message and returns without waiting for the window to
                // close.
                PostMessage(window, WM_SYSCOMMAND, (IntPtr)SC_CLOSE, IntPtr.Zero);
            }
        }
    }
}
