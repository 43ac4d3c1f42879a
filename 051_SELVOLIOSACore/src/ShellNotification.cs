/*
 * Declares the shell change-notification event and flag values, and uses them to tell the Windows
 * shell that file associations have changed. NotifyOfChange sends SHCNE_ASSOCCHANGED with no item
 * data and asks SHChangeNotify to return without waiting for the shell to process it.
 */
using System;
using System.Runtime.InteropServices;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Bit flags that can be combined; the later named values such as SHCNE_DISKEVENTS and
    /// SHCNE_ALLEVENTS are masks covering several events.
    /// </summary>
    [Flags]
    internal enum ShellChangeNotificationEvents : uint
    {
        SHCNE_RENAMEITEM        = 0x00000001,
        SHCNE_CREATE            = 0x00000002,
        SHCNE_DELETE            = 0x00000004,
        SHCNE_MKDIR             = 0x00000008,
        SHCNE_RMDIR             = 0x00000010,
        SHCNE_MEDIAINSERTED     = 0x00000020,
        SHCNE_MEDIAREMOVED      = 0x00000040,
        SHCNE_DRIVEREMOVED      = 0x00000080,
        SHCNE_DRIVEADD          = 0x00000100,
        SHCNE_NETSHARE          = 0x00000200,
        SHCNE_NETUNSHARE        = 0x00000400,
        SHCNE_ATTRIBUTES        = 0x00000800,
        SHCNE_UPDATEDIR         = 0x00001000,
        SHCNE_UPDATEITEM        = 0x00002000,
        SHCNE_SERVERDISCONNECT  = 0x00004000,
        SHCNE_UPDATEIMAGE       = 0x00008000,
        SHCNE_DRIVEADDGUI       = 0x00010000,
        SHCNE_RENAMEFOLDER      = 0x00020000,
        SHCNE_FREESPACE         = 0x00040000,
        SHCNE_EXTENDED_EVENT    = 0x04000000,
        SHCNE_ASSOCCHANGED      = 0x08000000,
        SHCNE_DISKEVENTS        = 0x0002381F,
        SHCNE_GLOBALEVENTS      = 0x0C0581E0, // Events that are ALWAYS globally registered.
        SHCNE_ALLEVENTS         = 0x7FFFFFFF,
        SHCNE_INTERRUPT         = 0x80000000, // The presence of this event indicates that event-specific data
                                              // can be found in the dwItem1 and dwItem2 parameters.

    }

    /// <summary>
    /// The low byte says how dwItem1 and dwItem2 are read, and SHCNF_TYPE masks it out; the flush
    /// values sit above that byte, so they can be OR'd with an item type.
    /// </summary>
    internal enum ShellChangeNotificationFlags : uint
    {
        SHCNF_IDLIST = 0x0000,		// LPITEMIDLIST
        SHCNF_PATHA = 0x0001,		    // path name
        SHCNF_PRINTERA = 0x0002,		// printer friendly name
        SHCNF_DWORD = 0x0003,		    // DWORD
        SHCNF_PATHW = 0x0005,		    // path name
        SHCNF_PRINTERW = 0x0006,		// printer friendly name
        SHCNF_TYPE = 0x00FF,
        SHCNF_FLUSH = 0x1000,
        SHCNF_FLUSHNOWAIT = 0x2000
    }

    internal class ShellNotification
    {
        [DllImport("shell32.dll")]
        private static extern void SHChangeNotify(
        uint wEventId, uint uFlags, IntPtr dwItem1, IntPtr dwItem2);

        public static void NotifyOfChange()
        {
            // Both item pointers are zero because the association-change event carries no item,
            // and SHCNF_FLUSHNOWAIT lets the call return without waiting.
            SHChangeNotify((uint)ShellChangeNotificationEvents.SHCNE_ASSOCCHANGED, (uint)ShellChangeNotificationFlags.SHCNF_FLUSHNOWAIT, IntPtr.Zero, IntPtr.Zero);
        }
    }
}
