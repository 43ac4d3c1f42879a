using System;
using System.IO;
using galvolin.common.ramain;

namespace SELVOLIO.SA.Central
{
    /// <summary>
    /// Paths, pool and user of the running RA runtime (RARuntime.Instance), as RMHelper asks for them.
    /// </summary>
    public static class RMHelperCore
    {
        public static bool IsSELVOLIOInstalled()
        {
            try
            {
                return IsRMDatPathValid(RARuntime.Instance.RAPlatz.sDatPath);
            }
            catch
            {
                return false;
            }
        }

        public static string GetDatPath()
        {
            return AddBackslash(RARuntime.Instance.RAPlatz.sDatPath);
        }

        public static string GetPoolPath()
        {
            return AddBackslash(RARuntime.Instance.RAPlatz.sPoolPath);
        }

        public static string GetPoolPath(string poolShortcut)
        {
            return GetPoolPath(GetDatPath(), poolShortcut);
        }

        /// <summary>The main pool ("" or "0") is the dat folder itself; any other pool is its sub folder.</summary>
        public static string GetPoolPath(string rmDatPath, string poolShortcut)
        {
            string pool = NormalizePoolShortcut(poolShortcut);
            string datPath = AddBackslash(rmDatPath);
            return pool.Length == 0 ? datPath : AddBackslash(datPath + pool);
        }

        /// <summary>The current pool's folder name below the dat folder; "" for the main pool.</summary>
        public static string GetRMCurrentPoolShortcut()
        {
            string datPath = GetDatPath();
            string poolPath = GetPoolPath();
            if (poolPath.Length <= datPath.Length || !poolPath.StartsWith(datPath, StringComparison.OrdinalIgnoreCase))
                return "";
            return NormalizePoolShortcut(poolPath.Substring(datPath.Length));
        }

        public static int GetRMCurrentUserNumber()
        {
            return RARuntime.Instance.RABenutzer.lNummer;
        }

        /// <summary>A dat folder holds the users' folder "Benutzer".</summary>
        public static bool IsRMDatPathValid(string datPath)
        {
            return !String.IsNullOrEmpty(datPath) && Directory.Exists(Path.Combine(datPath.Replace('\\', Path.DirectorySeparatorChar), "Benutzer"));
        }

        /// <summary>The dat folder of a MobileBox: the runtime runs as one on that folder.</summary>
        public static bool IsRMBoxPath(string rmDatPath)
        {
            return RARuntime.Instance.RAPlatz.IsMobileBox && String.Equals(AddBackslash(rmDatPath), GetDatPath(), StringComparison.OrdinalIgnoreCase);
        }

        public static string NormalizePoolShortcut(string poolShortcut)
        {
            string pool = (poolShortcut ?? "").Trim().Trim('\\', '/').ToLowerInvariant();
            return pool == "0" ? "" : pool;
        }

        /// <summary>The runtime's dat folder, else the first "ra\dat" folder on a drive.</summary>
        public static string SearchFirstDatPath()
        {
            if (IsSELVOLIOInstalled())
                return GetDatPath();
            foreach (DriveInfo drive in DriveInfo.GetDrives())
            {
                string path = Path.Combine(drive.Name, "ra", "dat");
                if (IsRMDatPathValid(path))
                    return AddBackslash(path);
            }
            return "";
        }

        private static string AddBackslash(string path)
        {
            path = path ?? "";
            return path.Length == 0 || path.EndsWith("\\") || path.EndsWith("/") ? path : path + "\\";
        }
    }
}
