/*
 * Finds synchronized box folders on this machine, maps them to drive letters and removes those
 * mappings again. Folder names are matched against three name patterns built in the static
 * constructor, two for cloud boxes and one for mobile boxes. The collect methods choose which
 * folders to scan, depending on whether boxes should be mapped, and pass the pattern set to folder
 * and BoxCryptor collectors, merging each partial list into a fresh result. The unmap methods walk
 * the system drives and disconnect network drives or remove substituted drives whose target lies
 * in a box folder, optionally deleting that folder.
 */
using System;
using System.IO;
using System.Linq;
using System.Security;
using System.Collections.Generic;
using System.Reflection;
using Microsoft.Win32;
using ra.business.cloudbox.Model;
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.provider;
using ra.business.cloudbox.Logic;
using ra.business.cloudbox.Logic.helper;
using ra.business.cloudbox.Logic.Provider;
using ra.business.cloudbox.Logic.Provider.helper;
using talrevik.central.Core.Winapi;

using galvolin.common.ramain;

namespace ra.business.cloudbox
{
    public static class CloudBoxProvider
    {
        /// <summary>
        /// Pattern sets handed to the collectors; they start as empty arrays and are replaced in
        /// the static constructor before any member of the class can be used.
        /// </summary>
        internal static CBoxPattern[] CloudBoxPatterns = new CBoxPattern[0];
        internal static CBoxPattern[] MobileBoxPatterns = new CBoxPattern[0];
        internal static CBoxPattern[] AllBoxPatterns = new CBoxPattern[0];

        private static readonly CBoxPattern PATTERN_CLOUDBOX = null;
        private static readonly CBoxPattern PATTERN_CLOUDBOX_LEGACY = null;
        private static readonly CBoxPattern PATTERN_MOBILEBOX = null;

        static CloudBoxProvider()
        {
            // The cloud pattern is the literal "C-Box_", then the NAME placeholder, then " R-M_"
            // and the LIZENZ placeholder; the legacy pattern differs only in its "CloudBox_"
            // prefix.
            PATTERN_CLOUDBOX = new CBoxPattern(
                "C-Box_" + CBoxPattern.Placeholder.NAME.ToString()
                + " R-M_" + CBoxPattern.Placeholder.LIZENZ.ToString()
            );
            PATTERN_CLOUDBOX_LEGACY = new CBoxPattern(
                "CloudBox_" + CBoxPattern.Placeholder.NAME.ToString()
                + " R-M_" + CBoxPattern.Placeholder.LIZENZ.ToString()
            );
            // The mobile pattern orders its parts as "M-Box", a space, LIZENZ, "!", RMO, a space
            // and NAME; GetBoxName builds user folder names in this same order so that they can be
            // compared with collected folders.
            PATTERN_MOBILEBOX = new CBoxPattern(
                "M-Box"
                + " " + CBoxPattern.Placeholder.LIZENZ.ToString()
                + "!" + CBoxPattern.Placeholder.RMO.ToString()
                + " " + CBoxPattern.Placeholder.NAME.ToString()
            );
            // The current cloud pattern comes before the legacy one, so collectors receive it
            // first.
            CloudBoxPatterns = new CBoxPattern[] { 
                PATTERN_CLOUDBOX,
                PATTERN_CLOUDBOX_LEGACY 
            };
            MobileBoxPatterns = new CBoxPattern[] { 
                PATTERN_MOBILEBOX 
            };
            // Holds the same instances as the two sets above, so a pattern compared by reference
            // is found in both.
            AllBoxPatterns = new CBoxPattern[] { 
                PATTERN_CLOUDBOX,
                PATTERN_CLOUDBOX_LEGACY,
                PATTERN_MOBILEBOX
            };
        }

        /// <summary>
        /// Always runs the mapping path of GetCloudBoxes, so calling this clears registry volume
        /// names and scans every valid drive, the Dropbox root and BoxCryptor.
        /// </summary>
        public static List<CloudBox> collectAllBoxes()
        {
            #region Logging
            // Operating system and assembly versions are logged on every call so that each
            // collection run in the log records the environment it ran in.
            LoggerC.LogInfo("collectAllBoxes", new String[] { string.Format("OS: {0}", System.Environment.OSVersion.Version) });
            LoggerC.LogInfo("collectAllBoxes", new String[] { "En=" + SystemInfos.TryGetVersionInfo(Assembly.GetEntryAssembly()) });
            LoggerC.LogInfo("collectAllBoxes", new String[] { "Ca=" + SystemInfos.TryGetVersionInfo(Assembly.GetCallingAssembly()) });
            LoggerC.LogInfo("collectAllBoxes", new String[] { "Ex=" + SystemInfos.TryGetVersionInfo(Assembly.GetExecutingAssembly()) });
            #endregion
            List<CloudBox> result = new List<CloudBox>();
            // Merging into an empty list rather than returning the collector's list means the
            // caller always owns a new list.
            CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.GetCloudBoxes(true));
            PrintBoxes(result);
            LoggerC.LogInfo("collectAllBoxes", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;
        }

        public static List<CloudBox> CollectAllMobileBoxes()
        {
            // Without an argument no mapping happens: only the de-sync folder under the dat path
            // is scanned.
            return CollectAllMobileBoxes(false);
        }
        public static List<CloudBox> CollectAllMobileBoxes(bool mapBoxes)
        {
            #region Logging
            LoggerC.LogInfo("CollectAllMobileBoxes", new String[] { "IN (map=" + mapBoxes + ")", string.Format("OS: {0}", System.Environment.OSVersion.Version) });
            LoggerC.LogInfo("CollectAllMobileBoxes", new String[] { "En=" + SystemInfos.TryGetVersionInfo(Assembly.GetEntryAssembly()) });
            LoggerC.LogInfo("CollectAllMobileBoxes", new String[] { "Ca=" + SystemInfos.TryGetVersionInfo(Assembly.GetCallingAssembly()) });
            LoggerC.LogInfo("CollectAllMobileBoxes", new String[] { "Ex=" + SystemInfos.TryGetVersionInfo(Assembly.GetExecutingAssembly()) });
            #endregion
            List<CloudBox> result = new List<CloudBox>();
            CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.GetMobileBoxes(mapBoxes));
            PrintBoxes(result);
            LoggerC.LogInfo("CollectAllMobileBoxes", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;
        }

        /// <summary>
        /// Uses only the mobile pattern and asks the BoxCryptor collector alone; no folders on disk
        /// are scanned here.
        /// </summary>
        public static List<CloudBox> CollectAllMobileBoxCryptorBoxes()
        {
            LoggerC.LogInfo("CollectAllMobileBoxCryptorBoxes", new String[] { "IN", string.Format("OS: {0}", System.Environment.OSVersion.Version), string.Format("DLL Version: {0}", SystemInfos.GetAssemblyVersion()) });
            List<CloudBox> result = new List<CloudBox>();
            CloudBoxArrayHelper.MergeBoxes(result, BoxCryptorMobileBoxCollector.GetMobileBoxes(MobileBoxPatterns));
            PrintBoxes(result);
            LoggerC.LogInfo("CollectAllMobileBoxCryptorBoxes", new String[] { "OUT(" + result.Count + " boxes)" });
            return result;
        }

        /// <summary>
        /// Writes three log lines per box: its name, its readiness, mapping and licence, then its
        /// type flags; an empty list writes nothing.
        /// </summary>
        private static void PrintBoxes(List<CloudBox> boxes)
        {
            foreach (CloudBox box in boxes)
            {
                LoggerC.LogInfo("PrintBoxes", new String[] { "Name=" + box.Name });
                LoggerC.LogInfo("PrintBoxes", new String[] { "IsReady=" + box.IsReady + ", Mapping=" + box.Mapping + ", Lizenz=" + box.Lizenz });
                LoggerC.LogInfo("PrintBoxes", new String[] { "CB=" + box.IsCloudBox + ", MB=" + box.IsMobileBox + ", UBC=" + box.UsesBoxCryptor });
            }
        }

        /// <summary>
        /// With mapBoxes set, stale volume names are cleared from the registry before any source is
        /// scanned, then BoxCryptor boxes and five known sync folders are merged in that order;
        /// otherwise only the de-sync folder under the dat path is read, without mapping.
        /// </summary>
        private static List<CloudBox> GetMobileBoxes(bool mapBoxes)
        {
            LoggerC.LogInfo("GetMobileBoxes", new String[] { "IN (map=" + mapBoxes + ", CB=" + RARuntime.Instance.get_RADat(137).Contains("S") + ")" });
            List<CloudBox> result = new List<CloudBox>();
            if (mapBoxes)
            {
                // Runs first so that volume names left by an earlier mapping run do not survive
                // into this one.
                RegistryHelper.ClearVolumeNamesFromRegistry();
                //Über BoxCryptor Api
                CloudBoxArrayHelper.MergeBoxes(result, CollectAllMobileBoxCryptorBoxes());
                //Normale Synchronisationsordner
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.CollectAllMobileBoxesFromPath(SystemPaths.GetUserDocumentsFolderPath(), true));
                // Each folder below goes through CollectAllMobileBoxesFromPath, so a folder that
                // is unset or does not exist adds no boxes.
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.CollectAllMobileBoxesFromPath(SystemPaths.GetUserGoFolderPath(), true));
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.CollectAllMobileBoxesFromPath(SystemPaths.GetUserBittorrentSyncFolderPath(), true));
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.CollectAllMobileBoxesFromPath(SystemPaths.GetDropboxRootPath(), true));
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.CollectAllMobileBoxesFromPath(SystemPaths.GetInstallDriveGoFolderPath(), true));
            }
            else
            {
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxProvider.CollectAllMobileBoxesFromDatPath(false));
            }
            LoggerC.LogInfo("GetMobileBoxes", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;

        }

        /// <summary>
        /// Delegates with an empty exclusion list.
        /// </summary>
        public static List<CloudBox> CollectAllMobileBoxesFromPath(String path, bool mapBoxes)
        {
            return CollectAllMobileBoxesFromPath(path, mapBoxes, new List<CloudBox>());
        }
        /// <summary>
        /// Returns an empty list, without calling the collector, when the path is null, empty or
        /// not an existing directory; otherwise the folder collector scans it with the mobile
        /// pattern and skips the excluded boxes.
        /// </summary>
        public static List<CloudBox> CollectAllMobileBoxesFromPath(String path, bool mapBoxes, List<CloudBox> excludedBoxes)
        {
            LoggerC.LogInfo("CollectAllMobileBoxesFromPath", new String[] { "IN (map=" + mapBoxes + ", exclude=" + excludedBoxes.Count + ")", "'" + path + "'" });
            var result = new List<CloudBox>();
            if (!string.IsNullOrEmpty(path) && Directory.Exists(path))
            {
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxInFolderCollector.GetCloudBoxes(MobileBoxPatterns, path, mapBoxes, excludedBoxes));
            }
            LoggerC.LogInfo("CollectAllMobileBoxesFromPath", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;
        }


        /// <summary>
        /// Delegates with an empty exclusion list.
        /// </summary>
        public static List<CloudBox> CollectAllMobileBoxesFromDatPath(bool mapBoxes)
        {
            return CollectAllMobileBoxesFromDatPath(mapBoxes, new List<CloudBox>());
        }
        private static List<CloudBox> CollectAllMobileBoxesFromDatPath(bool mapBoxes, List<CloudBox> excludedBoxes)
        {
            LoggerC.LogInfo("CollectAllMobileBoxesFromDatPath", new String[] { "IN (map=" + mapBoxes + ", exclude=" + excludedBoxes.Count + ")" });
            // The folder scanned is the de-sync folder derived from the runtime's dat path, so the
            // result depends on the current workstation settings.
            List<CloudBox> result = CollectAllMobileBoxesFromPath(SystemPaths.GetDeSyncFolderPath(RARuntime.Instance.RAPlatz.sDatPath), mapBoxes, excludedBoxes);
            LoggerC.LogInfo("CollectAllMobileBoxesFromDatPath", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;
        }

        /// <summary>
        /// Delegates with an empty exclusion list.
        /// </summary>
        public static List<CloudBox> CollectAllMobileBoxesFromDatPathForCurrentUser(bool mapBoxes)
        {
            return CollectAllMobileBoxesFromDatPathForCurrentUser(mapBoxes, new List<CloudBox>());
        }
        private static List<CloudBox> CollectAllMobileBoxesFromDatPathForCurrentUser(bool mapBoxes, List<CloudBox> excludedBoxes)
        {
            LoggerC.LogInfo("CollectAllMobileBoxesFromDatPathForCurrentUser", new String[] { "IN (map=" + mapBoxes + ", exclude=" + excludedBoxes.Count + ")" });
            List<CloudBox> result = CollectAllMobileBoxesFromPathForCurrentUser(SystemPaths.GetDeSyncFolderPath(RARuntime.Instance.RAPlatz.sDatPath), mapBoxes, excludedBoxes);
            LoggerC.LogInfo("CollectAllMobileBoxesFromDatPathForCurrentUser", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;
        }

        public static List<CloudBox> CollectAllMobileBoxesFromPathForCurrentUser(String path, bool mapBoxes)
        {
            return CollectAllMobileBoxesFromPathForCurrentUser(path, mapBoxes, new List<CloudBox>());
        }
        /// <summary>
        /// A new user list is built on each call to read the current user, and the search is then
        /// narrowed to that user's box.
        /// </summary>
        public static List<CloudBox> CollectAllMobileBoxesFromPathForCurrentUser(String path, bool mapBoxes, List<CloudBox> excludedBoxes)
        {
            LoggerC.LogInfo("CollectAllMobileBoxesFromPathForCurrentUser", new String[] { "IN (map=" + mapBoxes + ", exclude=" + excludedBoxes.Count + ")", "path=" + path });
            RABenutzerListe rab = new RABenutzerListe(false, false);
            return CollectAllMobileBoxesFromPathForUser(path, mapBoxes, excludedBoxes, rab.CurrentRAUser);
        }

        /// <summary>
        /// Returns an empty list when the user is null or has no OKennung; otherwise all mobile
        /// boxes under the path are collected and only those whose folder name equals
        /// GetBoxName(user), ignoring case, are kept.
        /// </summary>
        public static List<CloudBox> CollectAllMobileBoxesFromPathForUser(String path, bool mapBoxes, List<CloudBox> excludedBoxes, IRABenutzer user)
        {
            LoggerC.LogInfo("CollectAllMobileBoxesFromPathForUser", new String[] { "IN (map=" + mapBoxes + ", exclude=" + excludedBoxes.Count + ")", "path=" + path });
            List<CloudBox> result = new List<CloudBox>();
            if (user == null)
            {
                return result;
            }
            if (String.IsNullOrEmpty(user.OKennung))
            {
                LoggerC.LogInfo("CollectAllMobileBoxesFromPathForUser", new String[] { "OUT (missing OKennung)" });
                return result;
            }
            String boxName = GetBoxName(user);
            LoggerC.LogInfo("CollectAllMobileBoxesFromPathForUser", new String[] { "Check " + boxName });
            List<CloudBox> boxes = CollectAllMobileBoxesFromPath(path, mapBoxes, excludedBoxes);
            foreach (CloudBox box in boxes)
            {
                // Null entries are skipped; case is ignored because folder names on disk may
                // differ only in case from the computed name.
                if (box != null && box.FolderName.Equals(boxName, StringComparison.OrdinalIgnoreCase))
                {
                    result.Add(box);
                }
            }
            LoggerC.LogInfo("CollectAllMobileBoxesFromPathForUser", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;
        }

        /// <summary>
        /// Builds "M-Box " + RAOKdNr with every '/' turned into '-' + "!" + OKennung + " " + SName
        /// and cuts it to 32 characters. Example: RAOKdNr "12/34", OKennung "AB", SName "Smith"
        /// gives "M-Box 12-34!AB Smith", 20 characters, which is kept whole.
        /// </summary>
        private static String GetBoxName(IRABenutzer user)
        {
            if (user == null)
            {
                return String.Empty;
            }
            String result = "M-Box " + user.RAOKdNr.Replace('/', '-') + "!" + user.OKennung + " " + user.SName;
            // A longer result keeps only its first 32 characters, so a long SName is cut at the
            // end and only that shortened form can match a folder name.
            if (result.Length > 32)
            {
                result = result.Substring(0, 32);
            }
            return result;
        }

        /// <summary>
        /// With mapBoxes set, registry volume names are cleared, the de-sync folder under the "ra"
        /// directory at the root of each valid drive is scanned, then the Dropbox root and
        /// BoxCryptor; otherwise only the de-sync folder under the dat path is scanned, without
        /// mapping.
        /// </summary>
        private static List<CloudBox> GetCloudBoxes(bool mapBoxes)
        {
            LoggerC.LogInfo("GetCloudBoxes", new String[] { "IN (map=" + mapBoxes + ", CB=" + RARuntime.Instance.get_RADat(137).Contains("S") + ")" });
            List<CloudBox> result = new List<CloudBox>();
            if (mapBoxes)
            {
                RegistryHelper.ClearVolumeNamesFromRegistry();
                foreach (DriveInfo drive in DriveInfo.GetDrives())
                {
                    //BOXEN
                    string raPath = SystemPaths.GetDeSyncFolderPath(Path.Combine(drive.RootDirectory.FullName, "ra"));
                    // A drive is scanned only if MappingHelper accepts it and its de-sync folder
                    // exists, so drives without that folder add nothing.
                    if (MappingHelper.IsDriveValid(drive) && Directory.Exists(raPath))
                    {
                        CloudBoxArrayHelper.MergeBoxes(result, CloudBoxInFolderCollector.GetCloudBoxes(CloudBoxPatterns, raPath, true));
                    }
                }
                CloudBoxArrayHelper.MergeBoxes(result, CloudBoxInFolderCollector.GetCloudBoxes(CloudBoxPatterns, SystemPaths.GetDropboxRootPath(), true));
                //Über BoxCryptor Api
                CloudBoxArrayHelper.MergeBoxes(result, BoxCryptorCloudBoxCollector.GetCloudBoxes(CloudBoxPatterns));
            }
            else
            {
                string raPath = SystemPaths.GetDeSyncFolderPath(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath);
                if (Directory.Exists(raPath))
                {
                    CloudBoxArrayHelper.MergeBoxes(result, CloudBoxInFolderCollector.GetCloudBoxes(CloudBoxPatterns, raPath, false));
                }
            }
            LoggerC.LogInfo("GetCloudBoxes", new String[] { "OUT (" + result.Count + " boxes)" });
            return result;
        }

        /// <summary>
        /// Throws ArgumentNullException for a null box. BoxCryptor boxes are never mapped here and
        /// yield false; any other box is passed to the folder collector to check its volume label
        /// and map it, and counts as mapped only if it is then ready and has a non-empty mapping.
        /// </summary>
        public static bool MapBox(CloudBox box)
        {
            if (box == null)
            {
                throw new ArgumentNullException("box");
            }
            #region Logging
            LoggerC.LogInfo("MapBox", new String[] { "IN" });
            #endregion
            if (box.UsesBoxCryptor)
            {
                LoggerC.LogInfo("MapBox", new String[] { "OUT (BoxCryptor box)" });
                return false;
            }
            bool result = false;
            CloudBoxInFolderCollector.CheckVolumeLabelAndMapCloudBox(box);
            result = box.IsReady && !String.IsNullOrEmpty(box.Mapping);
            LoggerC.LogInfo("MapBox", new String[] { "OUT (" + result + ")" });
            return result;
        }

        public static void unmapDrives()
        {
        }

        /// <summary>
        /// Handles each drive in two independent steps: network drives are disconnected when their
        /// UNC path lies in a box folder, and ready local drives are unmapped through subst when
        /// their real path lies under the dat path, the Dropbox root, a box folder or one of the
        /// user sync folders.
        /// </summary>
        public static void UnmapAllDrives() {
            DriveInfo[] drives = DriveInfo.GetDrives();
            string dropboxRootPath = SystemPaths.GetDropboxRootPath();

            foreach (DriveInfo drive in drives) {
                #region Check Boxen
                    if(MappingHelper.IsNetwork(drive)) {
                    // The UNC path is lowercased so that the lowercase folder segments below match
                    // regardless of the path's case; on Windows Path.Combine joins them as
                    // "ra\de-sync\c-box" and so on.
                    string path = MPR.GetUNCPath(drive.Name).ToLower();
                    if (path.Contains(System.IO.Path.Combine("ra",System.IO.Path.Combine("de-sync","c-box"))) ||
                        path.Contains(System.IO.Path.Combine("ra", System.IO.Path.Combine("de-sync", "cloudbox"))) ||
                        path.Contains(System.IO.Path.Combine("ra", System.IO.Path.Combine("de-sync", "m-box"))))
                    {
                        // Only the drive letter is passed, taken from the first character of a
                        // name such as "X:\", with the second argument set to true.
                        MPR.DisconnectNetworkDrive(drive.Name[0].ToString(), true);
                    }
                }
                if (!MappingHelper.IsNetwork(drive) && drive.IsReady) {
                    if (Subst.GetRealPath(drive.Name).StartsWith(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath)) {
                        unmapViaSubst(drive);
                    }
                    // Skipped when no Dropbox root is known, so that a string with no text does
                    // not count as a matching path.
                    if(!string.IsNullOrEmpty(dropboxRootPath) && Subst.GetRealPath(drive.Name).StartsWith(dropboxRootPath)) {
                        unmapViaSubst(drive);
                    }
                    // For mobile boxes only a folder on the local install drive counts, while
                    // cloud box segments match on any drive; the user folder checks compare path
                    // prefixes, ignoring case.
                    if (Subst.GetRealPath(drive.Name).ToLower().Contains(System.IO.Path.Combine("ra", System.IO.Path.Combine("de-sync", "c-box"))) ||
                        Subst.GetRealPath(drive.Name).ToLower().Contains(System.IO.Path.Combine("ra", System.IO.Path.Combine("de-sync", "cloudbox"))) ||
                        
                        Subst.GetRealPath(drive.Name).ToLower().Contains(System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sLocalInstallDrive, System.IO.Path.Combine("ra", System.IO.Path.Combine("de-sync", "m-box"))).ToLower()) ||
                        Subst.GetRealPath(drive.Name).ToLower().StartsWith(SystemPaths.GetUserDocumentsFolderPath().ToLower()) ||
                        Subst.GetRealPath(drive.Name).ToLower().StartsWith(SystemPaths.GetUserGoFolderPath().ToLower()) ||
                        Subst.GetRealPath(drive.Name).ToLower().StartsWith(SystemPaths.GetUserBittorrentSyncFolderPath().ToLower()) ) {
                        unmapViaSubst(drive);
                    }
                }
                #endregion
            }
        }

        /// <summary>
        /// Public entry to the same subst unmap used internally.
        /// </summary>
        public static void UnmapViaSubst(System.IO.DriveInfo drive) {
            unmapViaSubst(drive);
        }

        /// <summary>
        /// Ignores a null drive; otherwise unmaps by the first character of the drive name, so
        /// "X:\" unmaps 'X'.
        /// </summary>
        private static void unmapViaSubst(System.IO.DriveInfo drive) {
            if (drive == null) {
                return;
            }
            Subst.UnmapDrive(drive.Name[0]);
        }

        //Unmaped das Laufwerk und löscht dann den Eintrag im Dateisystem
        public static bool UnmapAndDeletePath(string raPath) {
            // Finds the drive a box folder is mapped to by its last path segment, then unmaps it
            // and deletes the folder through UnmapAndDelete. The box list comes from
            // collectAllBoxes, which runs a full mapping scan; if several boxes share the folder
            // name, the mapping of the last one wins, and if none matches the empty name makes
            // UnmapAndDelete return false.
            LoggerC.LogInfo("UnmapAndDeletePath", new String[] { "IN", string.Format("Pfad: {0}",raPath) });

            string driveName = "";
            string folderName = System.IO.Path.GetFileName(raPath);
            foreach (CloudBox box in collectAllBoxes()) {
                if(box.FolderName == folderName) {
                    driveName = box.Mapping;
                }
            }
            LoggerC.LogInfo("UnmapAndDeletePath", new String[] { "OUT", string.Format("Laufwerk {0}", driveName) });
            return UnmapAndDelete(driveName);
        }

        //Unmaped das Netzlaufwerk + Unterstützt SUBST-Drives mit dem selben Pfad wie die Box aus Synchronisation der Box, dann wird der Eintrag ebenfalls aus dem Dateisystem gelöscht
        public static bool UnmapAndDelete(string driveName) {
            // Returns false at once for a null or empty name; otherwise only its first character
            // is used as the drive letter, so "X:" and "x:\" both select drive x.
            LoggerC.LogInfo("UnmapAndDelete", new String[] { "IN", string.Format("Laufwerk übergeben: {0}",driveName) });
            if (string.IsNullOrEmpty(driveName)) {
                LoggerC.LogInfo("UnmapAndDelete", new String[] { "OUT", "DriveLetter LEER", driveName });
                return false;
            }
            string driveLetterOnly = driveName.Remove(1).ToLower();

            DriveInfo[] drives = DriveInfo.GetDrives();
            string driveRealPath = String.Empty;
            bool unmapResult = false;
            bool driveExists = false;
            // Every drive with that letter is handled, and the result of the last one handled is
            // returned; false is returned when no drive matches or nothing was unmapped.
            foreach (DriveInfo drive in drives) {
                if(driveLetterOnly.Equals(drive.Name.Substring(0, 1).ToLower())) {
                    driveExists = true;
                    if (MappingHelper.IsNetwork(drive)) {
                        string path = MPR.GetUNCPath(drive.Name).ToLower();
                        // Only cloud box segments are checked here, so a network drive pointing
                        // into an m-box folder is neither disconnected nor deleted.
                        if (path.Contains(System.IO.Path.Combine("ra", System.IO.Path.Combine("de-sync", "c-box"))) ||
                            path.Contains(System.IO.Path.Combine("ra", System.IO.Path.Combine("de-sync", "cloudbox"))))
                        {
                            MPR.DisconnectNetworkDrive(driveLetterOnly,true);
                            // The folder is deleted through its lowercased UNC path after the
                            // network drive has been disconnected.
                            unmapResult = FileSystemHelper.TryDirectoryDelete(path, "UnmapAndDelete");
                        }
                    }
                    else if(drive.DriveType != System.IO.DriveType.Fixed || drive.DriveType != System.IO.DriveType.CDRom) {
                        // The real path is read before unmapping, since it is the folder to be
                        // deleted afterwards.
                        driveRealPath = Subst.GetRealPath(drive.Name);
                        // Because of the short-circuiting and, the folder is deleted only when the
                        // subst unmap succeeded; a failed unmap leaves the folder in place and
                        // returns false.
                        unmapResult = FileSystemHelper.TryUnmapViaSubst(drive, "UnmapAndDelete") && FileSystemHelper.TryDirectoryDelete(driveRealPath, "UnmapAndDelete");
                    }
                }
            }
            if (!driveExists) {
                LoggerC.LogInfo("UnmapAndDelete", new String[] { "ERR", string.Format("Laufwerk {0} ist nicht vorhanden", driveName) });
            }
            LoggerC.LogInfo("UnmapAndDelete", new String[] { "OUT" });
            return unmapResult;
        }

        /// <summary>
        /// The methods below forward to CloudBoxNameProvider unchanged, so the static class offers
        /// one entry point for box paths, folder names and display names.
        /// </summary>
        public static string getBoxPath(string devicePath) {
            return CloudBoxNameProvider.getBoxPath(devicePath);
        }
        public static string getBoxFolderName(string devicePath) {
            return CloudBoxNameProvider.getBoxFolderName(devicePath);
        }
        public static string getBoxDisplayName(string devicePath) {
            return CloudBoxNameProvider.getBoxDisplayName(devicePath);
        }
        public static string getCurrentBoxPath () {
            return CloudBoxNameProvider.getCurrentBoxPath();
        }
        public static string getCurrentBoxFolderName () {
            return CloudBoxNameProvider.getCurrentBoxFolderName();
        }
        public static string getCurrentBoxDisplayName () {
            return CloudBoxNameProvider.getCurrentBoxDisplayName();
        }

    }
}
