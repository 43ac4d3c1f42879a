/*
 * Wraps the Windows networking API in mpr.dll to map, unmap and inspect network drive letters.
 * GetUNCPath turns a path on a mapped drive into its UNC form. MapNetworkDrive and IsPoolMapped
 * build on it to connect a letter to a share or to find the letter a share is already on.
 * MapNetworkDrive, DisconnectNetworkDrive and IsDriveMapped take a bare letter such as "Z" and
 * append the colon themselves.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;

namespace ra.business.cloudbox.Logic
{
    [Obsolete("moved to Selvolio.Central.dll")]
    public class MPR
    {
        [DllImport("mpr.dll")]
        private static extern int WNetAddConnection2(ref NetworkResource oNetworkResource, string sPassword, string sUserName, int iFlags);

        [DllImport("mpr.dll")]
        private static extern int WNetCancelConnection2(string sLocalName, uint iFlags, int iForce);

        [DllImport("mpr.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        public static extern int WNetGetConnection(
          [MarshalAs(UnmanagedType.LPTStr)] string localName,
          [MarshalAs(UnmanagedType.LPTStr)] StringBuilder remoteName, ref int length);

        /// <summary>
        /// Only a path longer than two characters that starts with an ASCII letter and a colon is
        /// tried. Anything else, a local drive, or an unmapped letter comes back unchanged. For
        /// example, with Z mapped to \\srv\share, "Z:\docs\a.txt" joins the connection name with
        /// the remainder "docs\a.txt", giving \\srv\share\docs\a.txt.
        /// </summary>
        public static string GetUNCPath(string originalPath)
        {
            var sb = new StringBuilder(512);
            // WNetGetConnection takes the buffer size in characters through this ref variable.
            int capacity = sb.Capacity;
            if (originalPath.Length > 2 && originalPath[1] == ':')
            {
                char ch = originalPath[0];
                if (((int) ch >= 97 && (int) ch <= 122 || (int) ch >= 65 && (int) ch <= 90) &&
                    WNetGetConnection(originalPath.Substring(0, 2), sb, ref capacity) == 0)
                {
                    var directoryInfo = new DirectoryInfo(originalPath);
                    var str = Path.GetFullPath(originalPath).Substring(Path.GetPathRoot(originalPath).Length);
                    return Path.Combine(sb.ToString().TrimEnd(), str);
                }
            }

            return originalPath;
        }

        public static string MapNetworkDrive(string driveLetter, string networkPath)
        {
            // Drops one trailing backslash, e.g. \\srv\share\ becomes \\srv\share; an empty
            // networkPath makes Substring throw.
            if (networkPath.Substring(networkPath.Length - 1, 1) == "\\")
                networkPath = networkPath.Substring(0, networkPath.Length - 1);
            NetworkResource oNetworkResource = new NetworkResource();
            oNetworkResource.oResourceType = ResourceType.RESOURCETYPE_DISK;
            oNetworkResource.sLocalName = driveLetter + ":";
            oNetworkResource.sRemoteName = GetUNCPath(networkPath);
            // An existing drive on the letter is force-disconnected first so the new connection
            // can take it.
            if (IsDriveMapped(driveLetter))
                DisconnectNetworkDrive(driveLetter, true);

            // Passes null password and user name and no flags.
            WNetAddConnection2(ref oNetworkResource, null, null, 0);
            return oNetworkResource.sRemoteName;
        }

        public static int DisconnectNetworkDrive(string driveLetter, bool forceDisconnect)
        {
            // Returns the API's status code, 0 on success; a nonzero force argument disconnects
            // even when files are open.
            return WNetCancelConnection2(driveLetter + ":", 0U, forceDisconnect ? 1 : 0);
        }

        /// <summary>
        /// True for any logical drive with this letter, local or network. The comparison is
        /// case-sensitive against roots like "C:\", so a lowercase letter never matches.
        /// </summary>
        public static bool IsDriveMapped(string driveLetter)
        {
            var logicalDrives = Environment.GetLogicalDrives();
            for (var index = 0; index < logicalDrives.Length; ++index)
            {
                if (driveLetter + ":\\" == logicalDrives[index])
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Compares the pool's UNC form with the UNC form of each drive root, ignoring case, and
        /// returns the first matching letter, or a space when none matches. For example, with Y
        /// mapped to \\srv\pool, GetUNCPath("Y:\") joins \\srv\pool with an empty remainder and
        /// yields \\srv\pool.
        /// </summary>
        public static char IsPoolMapped(string pool)
        {
            var drives = DriveInfo.GetDrives();
            var unCpath = GetUNCPath(pool);
            foreach (var driveInfo in drives)
            {
                if (GetUNCPath(driveInfo.Name).Equals(unCpath, StringComparison.OrdinalIgnoreCase))
                    return driveInfo.Name[0];
            }

            return ' ';
        }

        [Serializable]
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        private class MyUNC
        {
            [MarshalAs(UnmanagedType.LPStr)] public string UniversalName;

            [MarshalAs(UnmanagedType.LPStr)] public string ConnectionName;

            [MarshalAs(UnmanagedType.LPStr)] public string RemainingPath;
        }

        /// <summary>
        /// Field order follows the native NETRESOURCE structure that WNetAddConnection2 reads, so
        /// it must not be rearranged.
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

        /// <summary>
        /// These values mirror the Windows API constants used in NETRESOURCE; only
        /// RESOURCETYPE_DISK is set by this class.
        /// </summary>
        private enum ResourceScope
        {
            RESOURCE_CONNECTED = 1,
            RESOURCE_GLOBALNET = 2,
            RESOURCE_REMEMBERED = 3,
            RESOURCE_RECENT = 4,
            RESOURCE_CONTEXT = 5
        }

        private enum ResourceType
        {
            RESOURCETYPE_ANY = 0,
            RESOURCETYPE_DISK = 1,
            RESOURCETYPE_PRINT = 2,
            RESOURCETYPE_RESERVED = 3
        }

        private enum ResourceUsage
        {
            RESOURCEUSAGE_CONNECTABLE = 1,
            RESOURCEUSAGE_CONTAINER = 2,
            RESOURCEUSAGE_NOLOCALDEVICE = 4,
            RESOURCEUSAGE_SIBLING = 8,
            RESOURCEUSAGE_ATTACHED = 16
        }

        private enum ResourceDisplayType
        {
            RESOURCEDISPLAYTYPE_GENERIC = 0,
            RESOURCEDISPLAYTYPE_DOMAIN = 1,
            RESOURCEDISPLAYTYPE_SERVER = 2,
            RESOURCEDISPLAYTYPE_SHARE = 3,
            RESOURCEDISPLAYTYPE_FILE = 4,
            RESOURCEDISPLAYTYPE_GROUP = 5,
            RESOURCEDISPLAYTYPE_NETWORK = 6,
            RESOURCEDISPLAYTYPE_ROOT = 7,
            RESOURCEDISPLAYTYPE_SHAREADMIN = 8,
            RESOURCEDISPLAYTYPE_DIRECTORY = 9,
            RESOURCEDISPLAYTYPE_TREE = 10,
            RESOURCEDISPLAYTYPE_NDSCONTAINER = 11
        }
    }
}
