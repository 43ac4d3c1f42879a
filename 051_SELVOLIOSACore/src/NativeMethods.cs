/*
 * Declares the Win32 functions this library calls for ini-file reading, short path names,
 * immersive theme colors, finding and activating windows, known-folder paths and mapped network
 * drives. It keeps no state: callers own the buffers and must pass their true sizes.
 * FindTopLevelWindow is the only member with managed code of its own.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Win32 declarations of this library (kernel32, user32, shell32, uxtheme, mpr). They work only where Windows is.
    /// </summary>
    internal static class NativeMethods
    {
        /// <summary>
        /// The ShowWindow command that restores a minimized window to its former size and position.
        /// </summary>
        internal const int SW_RESTORE = 9;

        /// <summary>
        /// key 0: all entry names of the section, "\0"-separated.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Ansi)]
        internal static extern int GetPrivateProfileString(string section, int key, string defaultValue, byte[] returnedString, int size, string fileName);

        /// <summary>
        /// section 0: all section names, "\0"-separated.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Ansi)]
        internal static extern int GetPrivateProfileString(int section, string key, string defaultValue, byte[] returnedString, int size, string fileName);

        /// <summary>
        /// Returns the length written, the buffer size needed if the StringBuilder is too small, or
        /// zero on failure.
        /// </summary>
        [DllImport("kernel32.dll", CharSet = CharSet.Auto)]
        internal static extern uint GetShortPathName(string longPath, StringBuilder shortPath, uint bufferSize);

        /// <summary>
        /// Imported by ordinal (the "#" form of EntryPoint), so the number alone picks the
        /// function; the C# names only label it.
        /// </summary>
        [DllImport("uxtheme.dll", EntryPoint = "#94")]
        internal static extern uint GetImmersiveColorSetCount();

        [DllImport("uxtheme.dll", EntryPoint = "#95")]
        internal static extern uint GetImmersiveColorFromColorSetEx(uint colorSet, uint colorType, bool ignoreHighContrast, uint highContrastCacheMode);

        [DllImport("uxtheme.dll", EntryPoint = "#96")]
        internal static extern uint GetImmersiveColorTypeFromName(IntPtr name);

        [DllImport("uxtheme.dll", EntryPoint = "#98")]
        internal static extern uint GetImmersiveUserColorSetPreference(bool forceCheckRegistry, bool skipCheckOnFail);

        [DllImport("uxtheme.dll", EntryPoint = "#100")]
        internal static extern IntPtr GetImmersiveColorNamedTypeByIndex(uint index);

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        internal static extern IntPtr FindWindowEx(IntPtr parent, IntPtr childAfter, string className, string windowTitle);

        [DllImport("user32.dll", CharSet = CharSet.Auto)]
        internal static extern IntPtr FindWindow(string className, string windowTitle);

        /// <summary>
        /// The top-level window with exactly this title.
        /// </summary>
        internal static IntPtr FindTopLevelWindow(string windowTitle)
        {
            // A null class name matches windows of any class; the result is IntPtr.Zero when no
            // top-level window has this title.
            return FindWindow(null, windowTitle);
        }

        [DllImport("user32.dll")]
        internal static extern IntPtr GetFocus();

        [DllImport("user32.dll")]
        internal static extern bool IsIconic(IntPtr hWnd);

        [DllImport("user32.dll")]
        internal static extern bool ShowWindow(IntPtr hWnd, int cmdShow);

        [DllImport("user32.dll")]
        internal static extern bool SetForegroundWindow(IntPtr hWnd);

        /// <summary>
        /// PreserveSig = false turns a failing HRESULT into an exception and turns the out path
        /// into the return value, which the marshaller copies and frees; LPStruct passes the Guid
        /// by reference.
        /// </summary>
        [DllImport("shell32.dll", CharSet = CharSet.Unicode, ExactSpelling = true, PreserveSig = false)]
        [return: MarshalAs(UnmanagedType.LPWStr)]
        internal static extern string SHGetKnownFolderPath([MarshalAs(UnmanagedType.LPStruct)] Guid folderId, uint flags, IntPtr token);

        /// <summary>
        /// Returns zero on success; length is the buffer size in characters on the way in and can
        /// come back larger when the buffer was too small.
        /// </summary>
        [DllImport("mpr.dll", CharSet = CharSet.Auto)]
        internal static extern int WNetGetConnection(string localName, StringBuilder remoteName, ref int length);
    }
}
