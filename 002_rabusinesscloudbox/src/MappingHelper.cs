/*
 * Answers drive questions for cloud-box handling on Windows. It checks whether a drive's volume
 * label matches a known box pattern and whether the data path sits on a Boxcryptor-backed drive.
 * It also finds which letter already maps a pool folder and which letter is free for a new
 * mapping. The letter lookups scan System.IO.DriveInfo.GetDrives and read subst mappings through
 * Subst, and MapDrive hands a letter and folder to Subst. A space character is the shared
 * not-found result of both letter lookups, and the DriveType checks at the end are small
 * predicates for filtering drives.
 */
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using talrevik.central.Core.Winapi;
using galvolin.common.ramain;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace ra.business.cloudbox
{
    internal static class MappingHelper
    {
        /// <summary>
        /// Returns true as soon as one pattern's anchored regex matches the whole volume label; a
        /// null drive or no matching pattern gives false.
        /// </summary>
        public static bool IsMappedViaBoxcryptor(DriveInfo driveInfo)
        {
            if (driveInfo != null)
            {
                LoggerC.LogInfo("IsMappedViaBoxcryptor", string.Format("[{0}].VolumeLabel='{1}'", driveInfo.Name, driveInfo.VolumeLabel));
                foreach (CBoxPattern boxPattern in CloudBoxProvider.AllBoxPatterns)
                {
                    if (boxPattern.toRegexFinalized().IsMatch(driveInfo.VolumeLabel))
                    {
                        LoggerC.LogInfo("IsMappedViaBoxcryptor", "True");
                        return true;
                    }
                }
            }
            return false;
        }

        public static bool IsDatPathMappedViaBoxcryptor(DriveInfo driveInfo)
        {
            if (driveInfo != null)
            {
                // Only the roots are compared below, so the data path counts as on this drive
                // whenever both share the same root, ignoring case, e.g. D:\ and d:\.
                var datenpoolDriveInfo = new DriveInfo(RARuntime.Instance.RAPlatz.sDatPath);
                var driveInfoBoxcryptor = RegistryHelper.GetBoxcryptorSourceDirectoryFromRegistry(driveInfo);
                LoggerC.LogInfo("IsDatPathMappedViaBoxcryptor", string.Format("{0}, '{1}'", driveInfo.Name, driveInfoBoxcryptor));
                // Both conditions must hold: the registry must return a non-empty Boxcryptor
                // source for this drive, and the roots must match.
                if (!string.IsNullOrEmpty(driveInfoBoxcryptor) && datenpoolDriveInfo.RootDirectory.FullName.ToLower().Equals(driveInfo.RootDirectory.FullName.ToLower()))
                {
                    LoggerC.LogInfo("IsDatPathMappedViaBoxcryptor", "True");
                    return true;
                }
            }
            return false;
        }

        public static void MapDrive(char driveLetter, string path)
        {
            Subst.MapDrive(driveLetter, path);
        }

        /// <summary>
        /// Returns the letter of the first drive whose subst target equals the pool path, ignoring
        /// case, or ' ' when none matches, so callers must test for the space.
        /// </summary>
        public static char IsPoolMapped(string pool)
        {
            foreach (System.IO.DriveInfo driveInfo in System.IO.DriveInfo.GetDrives())
            {
                string existingMapping = Subst.GetDriveMapping(driveInfo.Name[0]);
                LoggerC.LogInfo("IsPoolMapped", string.Format("{0}:\\ => {1}", driveInfo.Name[0], existingMapping));
                if (existingMapping.Equals(pool, System.StringComparison.OrdinalIgnoreCase))
                {
                    return driveInfo.Name[0];
                }
            }
            return ' ';
        }

        public static char GetNextFreeDriveLetter()
        {
            var occupiedDrives = new List<string>();
            System.IO.DriveInfo[] dInfos = System.IO.DriveInfo.GetDrives();
            foreach (System.IO.DriveInfo info in dInfos)
            {
                // Only the first character is kept and upper-cased, so c:\ and C:\ count as the
                // same occupied letter C.
                occupiedDrives.Add(info.Name.Substring(0, 1).ToUpper());
            }
            string pathToIgdriveFiles = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra");
            LoggerC.LogInfo("GetNextFreeDriveLetter", string.Format("search igDrive*.flg in {0}", pathToIgdriveFiles));
            // Flag files reserve letters even when no drive uses them: igdriveQ.flg reserves Q,
            // and a name whose remainder is not exactly one character is skipped. If the folder
            // does not exist, Directory.GetFiles throws.
            foreach (string flgFile in System.IO.Directory.GetFiles(pathToIgdriveFiles, "igdrive*.flg"))
            {
                string letter = System.IO.Path.GetFileNameWithoutExtension(flgFile).Replace("igdrive", string.Empty);
                LoggerC.LogInfo("GetNextFreeDriveLetter", string.Format("ignore {0}:\\ ({1})", letter, flgFile));
                if (letter.Length == 1)
                {
                    occupiedDrives.Add(letter.ToUpper());
                }
            }
            var freeDriveLetters = new char[] { 'A', 'B', 'C', 'D', 'E', 'F', 'G', 'H', 'I', 'J', 'K', 'L', 'M', 'N', 'O', 'P', 'Q', 'R', 'S', 'T', 'U', 'V', 'W', 'X', 'Y', 'Z' };
            // The first letter taken neither by a drive nor by a flag wins, starting at A; if all
            // 26 are taken the result is ' '.
            foreach (char letter in freeDriveLetters)
            {
                if (!occupiedDrives.Contains(letter.ToString()))
                {
                    return letter;
                }
            }
            return ' ';
        }

        public static bool IsRemovableMedia(DriveInfo drive)
        {
            return drive.DriveType == System.IO.DriveType.Removable;
        }

        public static bool IsDriveCDRomOrNetwork(DriveInfo drive)
        {
            return drive.DriveType == System.IO.DriveType.CDRom || drive.DriveType == System.IO.DriveType.Network;
        }

        public static bool IsRemovableMediaOrNetwork(DriveInfo drive)
        {
            return IsRemovableMedia(drive) || IsNetwork(drive);
        }

        public static bool IsNetwork(DriveInfo drive)
        {
            return drive.DriveType == System.IO.DriveType.Network;
        }

        /// <summary>
        /// A drive counts as usable only when it is not a CD-ROM and reports ready, so network and
        /// removable drives can pass.
        /// </summary>
        internal static bool IsDriveValid(DriveInfo drive)
        {
            return drive.DriveType != System.IO.DriveType.CDRom && drive.IsReady;
        }
    }
}
