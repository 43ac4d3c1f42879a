/*
 * Reads a window's screen rectangle through Win32 GetWindowRect and returns it as a WPF Rect.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;

namespace Selvolio.WindowsApi
{
    public static class User32
    {
        /// <summary>
        /// The sequential layout matches the Win32 RECT of four ints, which the marshaller fills.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct RECT
        {
            public int Left;
            public int Top;
            public int Right;
            public int Bottom;
        }

        [DllImport("user32.dll", SetLastError = true)]
        private static extern bool GetWindowRect(IntPtr hWnd, out RECT lpRect);

        /// <summary>The window's rectangle in screen coordinates, as the OS has it.</summary>
        public static Rect GetWindowRect(IntPtr hWnd)
        {
            RECT rect;
            if (!GetWindowRect(hWnd, out rect))
            {
                throw new System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error());
            }

            // Win32 gives edges and Rect wants a size: left 10 and right 110 give width 100.
            return new Rect(rect.Left, rect.Top, rect.Right - rect.Left, rect.Bottom - rect.Top);
        }
    }
}
