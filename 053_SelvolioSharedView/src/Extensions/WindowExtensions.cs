/*
 * Window helpers that expose the native handle and the window's on-screen rectangle for its
 * current state.
 */
using System;
using System.Windows;
using System.Windows.Interop;
using Selvolio.WindowsApi;

namespace Selvolio.Shared.View.Extensions
{
    public static class WindowExtensions
    {
        public static IntPtr GetHandle(this Window window)
        {
            return new WindowInteropHelper(window).Handle;
        }

        public static Rect GetActualWindowRect(this Window window)
        {
            // A normal window reports its own position and size. A minimized window reports the
            // bounds it will restore to. A maximized window asks User32.GetWindowRect with the
            // native handle, because Left and Top then do not reflect the maximized position.
            switch (window.WindowState)
            {
                case WindowState.Normal:
                    return new Rect(window.Left, window.Top, window.Width, window.Height);
                case WindowState.Minimized:
                    return window.RestoreBounds;
                case WindowState.Maximized:
                    return User32.GetWindowRect(window.GetHandle());
                default:
                    // Any state other than the three handled here throws.
                    throw new ArgumentException("unrecognized window state");
            }
        }
    }
}
