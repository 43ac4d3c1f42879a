/*
 * Locates local fixed drives by volume label, pulls name and license parts out of box folder
 * names, and wraps delete and unmap calls so that failures become logged false results. Both drive
 * searches walk DriveInfo.GetDrives and skip drives that MappingHelper reports as removable or
 * network. Each returns the first ready drive whose label matches, or null. The path-based search
 * also requires the source directory stored in the registry for that drive letter to start with
 * path\label, which ties a label match to one root. The folder-name extractors try the patterns in
 * CloudBoxProvider.AllBoxPatterns in order and use the first match.
 */
using System;
using System.IO;
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Logic.Provider;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using static talrevik.central.Core.Winapi.Subst;

namespace ra.business.cloudbox.Logic
{
    internal class FileSystemHelper
    {
        internal static DriveInfo FindReadyDriveWithLabel(string label)
        {
            var allDrives = DriveInfo.GetDrives();
            // The first match wins, so if two ready drives share the label, the one enumerated
            // earlier is returned.
            foreach (var drive in allDrives)
                if (!MappingHelper.IsRemovableMediaOrNetwork(drive))
                    if (drive.IsReady && drive.VolumeLabel == label)
                    {
                        LoggerC.LogInfo("FindReadyDriveWithLabel", "Found " + drive.Name, label);
                        return drive;
                    }

            return null;
        }
        internal static DriveInfo FindReadyDriveWithLabelFromInstallDrive(string label)
        {
            // Uses the root of the local install drive as the base: an install drive of D:\ gives
            // the root D:\ and a required source prefix of D:\<label>.
            return FindReadyDriveWithLabelFromPath(SystemPaths.GetBoxCryptorRootPath(), label);
        }

        internal static DriveInfo FindReadyDriveWithLabelFromPath(string path, string label)
        {
            // A null or empty path returns null before any drive is enumerated.
            if (string.IsNullOrEmpty(path))return null;
            LoggerC.LogInfo("FindReadyDriveWithLabelFromPath", path, label);
            var allDrives = DriveInfo.GetDrives();
            foreach (var drive in allDrives)
            {
                if (!MappingHelper.IsRemovableMediaOrNetwork(drive))
                {
                    var bcDir = RegistryHelper.GetBoxcryptorSourceDirectoryFromRegistry(drive);
                    // The registry lookup yields an empty string when nothing is stored for the
                    // letter, so StartsWith fails and such drives never match. Example: path C:\
                    // with label Box1 requires a source directory beginning with C:\Box1, compared
                    // case-insensitively.
                    if (drive.IsReady && drive.VolumeLabel == label &&
                        bcDir.StartsWith(Path.Combine(path, label), StringComparison.OrdinalIgnoreCase))
                    {
                        LoggerC.LogInfo("FindReadyDriveWithLabelFromPath", "Found " + drive.Name, label);
                        return drive;
                    }
                }
            }

            return null;
        }

        internal static string ExtractNameFromFolder(string folderName)
        {
            // The first pattern whose finalized regex matches supplies the NAME placeholder value.
            foreach (var AllBoxPattern in CloudBoxProvider.AllBoxPatterns)
                if (AllBoxPattern.toRegexFinalized().IsMatch(folderName))
                    return AllBoxPattern.getPlaceholderValue(CBoxPattern.Placeholder.NAME, folderName);

            // When no pattern matches, the folder name comes back unchanged, whereas the license
            // extractor returns an empty string in that case.
            return folderName;
        }
        
        internal static string ExtractLicenseFromFolder(string folderName)
        {
            foreach (var AllBoxPattern in CloudBoxProvider.AllBoxPatterns)
                if (AllBoxPattern.toRegexFinalized().IsMatch(folderName))
                    return AllBoxPattern.getPlaceholderValue(CBoxPattern.Placeholder.LIZENZ, folderName);

            // An empty string signals that no known pattern matched the folder name.
            return string.Empty;
        }


        internal static bool TryDirectoryDelete(string path, string callerName)
        {
            try
            {
                // The recursive delete removes the whole tree. Any exception, for example from a
                // locked file or a missing directory, is logged and turned into false.
                Directory.Delete(path, true);
                LoggerC.LogInfo("TryDirectoryDelete", "OUT", string.Empty, "true");
                return true;
            }
            catch (Exception e)
            {
                LoggerC.LogError("TryDirectoryDelete", e);
                return false;
            }
        }

        internal static bool TryUnmapViaSubst(DriveInfo drive, string callerName)
        {
            try
            {
                // Exceptions from the unmap are logged under this method's name and reported as
                // false rather than propagated.
                CloudBoxProvider.UnmapViaSubst(drive);
                LoggerC.LogInfo(callerName, "TryUnmapViaSubst", "true");
                return true;
            }
            catch (Exception e)
            {
                LoggerC.LogError("TryUnmapViaSubst", e);
                return false;
            }
        }
    }
}
