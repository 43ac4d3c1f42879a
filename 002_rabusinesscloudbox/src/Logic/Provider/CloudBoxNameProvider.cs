/*
 * Works out where a box lives and what it is called from the path of a data directory. getBoxPath
 * resolves network drives to their UNC form and other drives through GetRealPath on the drive
 * root. getBoxFolderName starts from that path and falls back to the volume label or to the folder
 * above a final RA segment on a share. cBoxFolder2DisplayName turns the folder name into a
 * readable label. The getCurrent methods run the same chain on
 * RARuntime.Instance.RAPlatz.sDatPath.
 */
using System;
using System.IO;
using System.Text.RegularExpressions;
using ra.business.cloudbox.Controller;
using talrevik.central.Core.Winapi;
using talrevik.common.dropbox;
using galvolin.common.ramain;
using static talrevik.central.Core.Winapi.Subst;

namespace ra.business.cloudbox.Logic.Provider
{
    public class CloudBoxNameProvider
    {
        /// <summary>
        ///     Liefert den Pfad für eine Mobile-/CloudBox, auf die der RA-Pfad zeigt.
        ///     Unterscheidet SUBST-Laufwerke von Netzwerklaufwerken.
        /// </summary>
        public static string getBoxPath(string devicePath)
        {
            // Network drives give the UNC form of the whole path. Other drives pass only their
            // root to GetRealPath, so subfolders in devicePath do not reach the result.
            if (MappingHelper.IsNetwork(new DriveInfo(devicePath)))
                return MPR.GetUNCPath(devicePath);
            else
                return GetRealPath(Path.GetPathRoot(devicePath));
        }

        /// <summary>
        /// Holt den Namen des RA-Ordnes (M-BOX_XXXX / CloudBox_XXX /...)
        /// </summary>
        public static string getBoxFolderName(string devicePath)
        {
            var boxPath = getBoxPath(devicePath);
            // If the resolved path is still a prefix of the input, as with a drive whose root
            // resolves to itself, the path gives no folder name and the volume label is used
            // instead.
            if (devicePath.StartsWith(boxPath))  // von Mapping aus ermitteln ==> eher ungenau (SUBST-Mapping!)
                return new DriveInfo(devicePath).VolumeLabel;
            else if (MappingHelper.IsNetwork(new DriveInfo(devicePath)))
            {
                var items = MPR.GetUNCPath(devicePath).Split(Path.DirectorySeparatorChar);
                // Example: \\srv\pool\CloudBox_7\RA splits into segments ending in CloudBox_7 and
                // RA, so CloudBox_7 is returned. The RA check ignores case.
                if (items.Length > 1 && items[items.Length - 1].ToUpper() == "RA")
                    return items[items.Length - 2];
            }
            // Otherwise the last segment of the box path is used. A path ending in a separator,
            // such as D:\, gives an empty name.
            return Path.GetFileName(boxPath);
        }

        public static string getBoxDisplayName(string devicePath)
        {
            return cBoxFolder2DisplayName(getBoxFolderName(devicePath));
        }

        public static string getCurrentBoxPath()
        {
            return getBoxPath(RARuntime.Instance.RAPlatz.sDatPath);
        }

        public static string getCurrentBoxFolderName()
        {
            return getBoxFolderName(RARuntime.Instance.RAPlatz.sDatPath);
        }

        public static string getCurrentBoxDisplayName()
        {
            return cBoxFolder2DisplayName(getCurrentBoxFolderName());
        }

        /// <summary>
        ///     Macht aus einer Ordnernamen einen lesbaren Anzeigenamen.
        /// </summary>
        public static string cBoxFolder2DisplayName(string cBoxFolderName)
        {
            var dispName = cBoxFolderName;
            // Names starting with M-Box (a case-sensitive test) become "Mobil AP" plus the
            // extracted name. All other names are rewritten by the regex steps.
            if (!cBoxFolderName.StartsWith("M-Box"))
            {
                var replace = new Regex(@"^CloudBox_");
                // Example: CloudBox_Alpha R-M_42 becomes "Cloud-Box Alpha R-M_42", then "Cloud-Box
                // Alpha " after the suffix removal, then "Cloud-Box Alpha" after Trim.
                dispName = replace.Replace(dispName, "Cloud-Box ");
                var replaceAus = new Regex(@"^C-Box_");
                dispName = replaceAus.Replace(dispName, "Cloud-Box ");
                var replace2 = new Regex(@"R-M_.+$");
                dispName = replace2.Replace(dispName, "");
                return dispName.Trim();
            }
            var currentBoxNumber = FileSystemHelper.ExtractNameFromFolder(cBoxFolderName);
            // Replacing the whole string leaves "Mobil AP " plus the extracted name, e.g. "Mobil
            // AP 3". If no pattern matches, the full folder name follows the prefix.
            return cBoxFolderName
                .Replace(cBoxFolderName, "Mobil AP " + currentBoxNumber)
                .Trim();
        }
    }
}
