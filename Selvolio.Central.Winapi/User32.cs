/*
 * Imports Win32 SendMessage, which sends a window message and returns the window's reply.
 */
using System;
using System.Runtime.InteropServices;

namespace Selvolio.Central.Winapi
{
    public static class User32
    {
        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);
    }
}
