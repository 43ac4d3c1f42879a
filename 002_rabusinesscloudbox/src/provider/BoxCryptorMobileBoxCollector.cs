/*
 * Finds Boxcryptor mobile boxes as top-level folders named by a box pattern plus .bc. It searches
 * the user's documents folder and the path that SystemPaths.GetUserDocumentsDeSyncFolderPath
 * returns. Each folder becomes a CloudBox: when FileSystemHelper finds a ready drive for it,
 * mapping and license come from that drive, otherwise from the folder name if the folder holds a
 * valid ra data structure. Folders that fail that check, or whose drive's ra folder does not pass
 * IsMobileBox, are dropped before the two result lists are merged with
 * CloudBoxArrayHelper.MergeBoxes.
 */
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Logic;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using ra.business.cloudbox.provider.Base;
using System;
using System.Collections.Generic;
using System.IO;

namespace ra.business.cloudbox.provider
{
    class BoxCryptorMobileBoxCollector : BaseCloudBoxCollector
    {
        public static string BOXCRYPTOR_SUFFIX = ".bc";

        public static List<CloudBox> GetMobileBoxes(CBoxPattern[] mobileBoxPatterns)
        {
            LoggerC.LogInfo("BoxCryptor.GetMobileBoxes", "IN");
            var results = new List<CloudBox>();
            CloudBoxArrayHelper.MergeBoxes(results, TransformDirectoriesToBoxes(CollectPatternMatchingDirectories(SystemPaths.GetUserDocumentsFolderPath(), mobileBoxPatterns)));
            CloudBoxArrayHelper.MergeBoxes(results, TransformDirectoriesToBoxes(CollectPatternMatchingDirectories(SystemPaths.GetUserDocumentsDeSyncFolderPath(), mobileBoxPatterns)));
            LoggerC.LogInfo("BoxCryptor.GetMobileBoxes", "OUT (" + results.Count + " boxes)");
            return results;
        }

        private static List<string> CollectPatternMatchingDirectories(string parentDirectory, CBoxPattern[] patterns)
        {
            var resultingDirectories = new List<string>();
            LoggerC.LogInfo("BoxCryptor.CollectPatternMatchingDirectories", "'" + parentDirectory +"'");
            // A null, empty or missing parent folder gives an empty list, so one absent location
            // does not stop the search of the other.
            if (string.IsNullOrEmpty(parentDirectory) || !Directory.Exists(parentDirectory))
            {
                LoggerC.LogInfo("BoxCryptor.CollectPatternMatchingDirectories", "Directory not found");
                return resultingDirectories;
            }
            // Each pattern runs its own search, so a folder matching several patterns is added
            // once per pattern; a pattern rendered as Box* searches for Box*.bc.
            foreach (CBoxPattern aPattern in patterns)
            {
                resultingDirectories.AddRange(Directory.GetDirectories(parentDirectory, aPattern.toWildcardString() + BOXCRYPTOR_SUFFIX, SearchOption.TopDirectoryOnly));
            }
            return resultingDirectories;
        }

        private static List<CloudBox> TransformDirectoriesToBoxes(List<string> directories)
        {
            var results = new List<CloudBox>();
            foreach (string directory in directories)
            {
                CloudBox box = GetBoxCryptorBoxFromPath(directory);
                // Null means clearMappingAndLicense rejected the folder, and IsMobileBox can be
                // false after retrieveMappingAndLicense re-checked a ready drive's ra folder.
                if (box != null && box.IsMobileBox)
                {
                    results.Add(box);
                }
            }
            return results;
        }

        private static CloudBox GetBoxCryptorBoxFromPath(string directory)
        {
            // The drive is looked up by the parent folder and the folder name without .bc; for
            // MyBox.bc the name passed is MyBox.
            DriveInfo drive = FileSystemHelper.FindReadyDriveWithLabelFromPath(Path.GetDirectoryName(directory), Path.GetFileNameWithoutExtension(directory));
            CloudBox aBox = new CloudBox(
                FileSystemHelper.ExtractNameFromFolder(Path.GetFileNameWithoutExtension(directory)),
                directory,
                Path.GetFileName(directory));
            // Both flags start true, and the drive branch may overwrite IsMobileBox.
            aBox.IsMobileBox = true;
            aBox.UsesBoxCryptor = true;
            if (drive != null)
            {
                aBox = retrieveMappingAndLicense(drive, aBox);
            }
            else
            {
                aBox = clearMappingAndLicense(directory, aBox);
            }
            return aBox;
        }

        private static CloudBox retrieveMappingAndLicense(DriveInfo drive, CloudBox cloudBox)
        {
            LoggerC.LogInfo("retrieveMappingAndLicense", drive.Name);
            string licenseOwner = string.Empty;
            string licenseNumber = string.Empty;
            // eine ready Box -> DriveLetter und infos zeigen
            cloudBox.IsReady = true;
            // Assigning Mapping also sets RaPath, e.g. to E:\ra for drive E:\.
            cloudBox.Mapping = drive.Name;
            SystemInfos.GetLicenseInfo(Path.Combine(cloudBox.Mapping, "ra"), ref licenseOwner, ref licenseNumber);
            // Two spaces, a dash and two spaces separate owner and number.
            cloudBox.Lizenz = licenseOwner + "  -  " + licenseNumber;
            cloudBox.IsCloudBox = IsCloudBox(Path.Combine(drive.RootDirectory.FullName, "ra"));
            cloudBox.IsMobileBox = IsMobileBox(Path.Combine(drive.RootDirectory.FullName, "ra"), false);
            return cloudBox;
        }

        private static CloudBox clearMappingAndLicense(string directory, CloudBox cloudBox)
        {
            LoggerC.LogInfo("clearMappingAndLicense", directory);
            // Without a ready drive, the box is kept only if its own ra subfolder passes
            // IsValidDataStructure; the license is then taken from the folder name with each -
            // turned into /.
            if (IsValidDataStructure(Path.Combine(directory, "ra")))
            {
                cloudBox.IsReady = false;
                cloudBox.Mapping = string.Empty;
                cloudBox.Lizenz = FileSystemHelper.ExtractLicenseFromFolder(cloudBox.FolderName).Replace("-", "/");
            }
            else
            {
                LoggerC.LogInfo("clearMappingAndLicense", "INVALID!");
                // Null tells TransformDirectoriesToBoxes to skip this folder.
                cloudBox = null;
            }
            return cloudBox;
        }
    }
}
