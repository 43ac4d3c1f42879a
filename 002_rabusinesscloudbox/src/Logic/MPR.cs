/*
 * Wraps the Windows networking functions in mpr.dll to turn drive-letter paths into UNC paths and
 * to map, unmap and detect drive letters. GetUNCPath is the shared building block: MapNetworkDrive
 * uses it to resolve the remote name, and IsPoolMapped compares each drive's resolved path against
 * the resolved pool path. MapNetworkDrive first frees an occupied letter through
 * DisconnectNetworkDrive and then connects. Failures of either native call are only logged, never
 * thrown. The private enums and NetworkResource mirror the native constants and record layout that
 * WNetAddConnection2 reads, so their field order and values must stay as they are.
 */
using System;
using System.Text;
using ra.business.cloudbox.Controller;

namespace ra.business.cloudbox.Logic
{
    using System.IO;
    using System.Runtime.InteropServices;

    public class MPR
    {
        /// <summary>
        /// Returns 0 on success or a Windows error code.
        /// </summary>
        [DllImport("mpr.dll")]
        private static extern int WNetAddConnection2(
          ref NetworkResource oNetworkResource,
          string sPassword,
          string sUserName,
          int iFlags);

        /// <summary>
        /// WNetCancelConnection2 is functionally similar to WNetCancelConnection,
        /// but also includes an option to force the connection to be broken
        /// even if there are open files.
        /// </summary>
        [DllImport("mpr.dll")]
        private static extern int WNetCancelConnection2(
          string sLocalName,
          uint iFlags,
          int iForce);

        /// <summary>
        /// Fills remoteName with the remote name behind a local device such as "X:". length holds
        /// the buffer size in characters, and the call returns 0 on success.
        /// </summary>
        [DllImport("mpr.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        [return: MarshalAs(UnmanagedType.U4)]
        public static extern int WNetGetConnection([MarshalAs(UnmanagedType.LPTStr)] string localName, [MarshalAs(UnmanagedType.LPTStr)] StringBuilder remoteName, ref int length);

        /// <summary>
        /// Converts a "normal" path to a UNC path.
        /// </summary>
        /// <param name="originalPath">The local, original, path that should be converted to its UNC path name.</param>
        public static string GetUNCPath(string originalPath)
        {
            // A remote name longer than this 512-character buffer makes the lookup return nonzero,
            // and the input path is then returned unchanged.
            StringBuilder sb = new StringBuilder(512);
            int size = sb.Capacity;

            // look for the {LETTER}: combination ...
            if (originalPath.Length > 2 && originalPath[1] == ':')
            {
                // test if drive is mapped
                char c = originalPath[0];
                // Only paths made of a letter, a colon and at least one more character are
                // resolved. Anything else, including UNC input and non-letter drives, is returned
                // as given.
                if ((c >= 'a' && c <= 'z') || (c >= 'A' && c <= 'Z'))
                {
                    if (WNetGetConnection(originalPath.Substring(0, 2), sb, ref size) == 0)
                    {
                        var dirInfo = new DirectoryInfo(originalPath);
                        // Strips the root from the full path and appends the remainder to the
                        // share. Example: X:\data\ra with X: mapped to \\srv\share gives rest
                        // data\ra and the result \\srv\share\data\ra. X:\ alone gives an empty
                        // rest and just \\srv\share.
                        string rest = Path.GetFullPath(originalPath).Substring(Path.GetPathRoot(originalPath).Length);
                        return Path.Combine(sb.ToString().TrimEnd(), rest);
                    }
                }
            }
            return originalPath;
        }

        public static string MapNetworkDrive(string driveLetter, string networkPath)
        {
            // Drops one trailing backslash. An empty networkPath makes this Substring throw
            // ArgumentOutOfRangeException.
            if (networkPath.Substring(networkPath.Length - 1, 1) == @"\")
                networkPath = networkPath.Substring(0, networkPath.Length - 1);

            NetworkResource oNetResource = new NetworkResource();
            oNetResource.oResourceType = ResourceType.RESOURCETYPE_DISK;
            // The local name must be the letter plus a colon, e.g. "Z:".
            oNetResource.sLocalName = driveLetter + ":"; ;
            // A networkPath on a mapped drive letter is resolved to its UNC form. A path that is
            // already UNC passes through unchanged.
            oNetResource.sRemoteName = GetUNCPath(networkPath);
            int iResult;
            // An existing letter of any kind is force-disconnected first. A failed disconnect is
            // only logged, and the connect is still attempted.
            if (IsDriveMapped(driveLetter))
            {
                int resultDisconnect = DisconnectNetworkDrive(driveLetter, true);

                if (resultDisconnect != 0)
                    LoggerC.LogInfo("MapNetworkDrive", "resultDisconnect=" + resultDisconnect.ToString());
            }

            // Flags 0 does not record the mapping in the user profile. A nonzero result is logged
            // but not thrown.
            iResult = WNetAddConnection2(ref oNetResource, null, null, 0);

            if (iResult != 0)
                LoggerC.LogInfo("MapNetworkDrive", "resultConnect=" + iResult.ToString());

            // The requested UNC name is returned even when the connect failed, so the result alone
            // does not prove that the mapping exists.
            return oNetResource.sRemoteName;
        }

        public static int DisconnectNetworkDrive(string driveLetter, bool forceDisconnect)
        {
            // Flags 0 leaves the profile unchanged, and a force value of 1 breaks the connection
            // even when files are open. Returns 0 on success or a Windows error code.
            return WNetCancelConnection2(driveLetter + @":", 0, (forceDisconnect) ? 1 : 0);
        }

        public static bool IsDriveMapped(string driveLetter)
        {
            var allLogicalDrives = Environment.GetLogicalDrives();
            for (var i = 0; i < allLogicalDrives.Length; i++)
            {
                // True for any existing drive, local or network, not only for mapped ones. The
                // comparison against entries such as "C:\" is case-sensitive.
                if (driveLetter + @":\" == allLogicalDrives[i].ToString())
                    return true;

            }
            return false;
        }

        /// <summary>
        /// Returns the letter of the first drive whose resolved path equals the resolved pool path,
        /// ignoring case, or a space when none matches. Example: pool \\srv\share with Z: mapped to
        /// \\srv\share gives 'Z'.
        /// </summary>
        public static char IsPoolMapped(string pool)
        {
            var allLogicalDrives = DriveInfo.GetDrives();
            var uncPool = GetUNCPath(pool);
            foreach (var drive in allLogicalDrives)
                if (GetUNCPath(drive.Name).Equals(uncPool, StringComparison.OrdinalIgnoreCase))
                    return drive.Name[0];

            return ' ';
        }

        /// <summary>
        /// Sequential record of three string fields, each marshaled as an ANSI string pointer.
        /// </summary>
        [Serializable]
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        private class MyUNC
        {
            [MarshalAs(UnmanagedType.LPStr)]
            public string UniversalName;
            [MarshalAs(UnmanagedType.LPStr)]
            public string ConnectionName;
            [MarshalAs(UnmanagedType.LPStr)]
            public string RemainingPath;
        }

        private enum ResourceDisplayType
        {
            RESOURCEDISPLAYTYPE_GENERIC = 0x00000000,
            RESOURCEDISPLAYTYPE_DOMAIN = 0x00000001,
            RESOURCEDISPLAYTYPE_SERVER = 0x00000002,
            RESOURCEDISPLAYTYPE_SHARE = 0x00000003,
            RESOURCEDISPLAYTYPE_FILE = 0x00000004,
            RESOURCEDISPLAYTYPE_GROUP = 0x00000005,
            RESOURCEDISPLAYTYPE_NETWORK = 0x00000006,
            RESOURCEDISPLAYTYPE_ROOT = 0x00000007,
            RESOURCEDISPLAYTYPE_SHAREADMIN = 0x00000008,
            RESOURCEDISPLAYTYPE_DIRECTORY = 0x00000009,
            RESOURCEDISPLAYTYPE_TREE = 0x0000000a,
            RESOURCEDISPLAYTYPE_NDSCONTAINER = 0x0000000b
        }

        private enum ResourceScope
        {
            RESOURCE_CONNECTED = 0x00000001,
            RESOURCE_GLOBALNET = 0x00000002,
            RESOURCE_REMEMBERED = 0x00000003,
            RESOURCE_RECENT = 0x00000004,
            RESOURCE_CONTEXT = 0x00000005
        }

        /// <summary>
        /// Only RESOURCETYPE_DISK is used, for drive-letter mappings.
        /// </summary>
        private enum ResourceType
        {
            RESOURCETYPE_ANY = 0x00000000,
            RESOURCETYPE_DISK = 0x00000001,
            RESOURCETYPE_PRINT = 0x00000002,
            RESOURCETYPE_RESERVED = 0x00000003
        }

        private enum ResourceUsage
        {
            RESOURCEUSAGE_CONNECTABLE = 0x00000001,
            RESOURCEUSAGE_CONTAINER = 0x00000002,
            RESOURCEUSAGE_NOLOCALDEVICE = 0x00000004,
            RESOURCEUSAGE_SIBLING = 0x00000008,
            RESOURCEUSAGE_ATTACHED = 0x00000010,
        }

        /// <summary>
        /// Only the type, local name and remote name are set before the connect call; the other
        /// fields keep their zero or null defaults.
        /// </summary>
        private struct NetworkResource
        {
            public ResourceScope oResourceScope;
            public ResourceType oResourceType;
            public ResourceDisplayType oDisplayType;
            public ResourceUsage oResourceUsage;
            public string sLocalName;
            public string sRemoteName;
            public string sComments;
            public string sProvider;
        }
    }
}
