/*
 * Finds BoxCryptor box folders directly under the Dropbox root whose names match a box pattern
 * followed by ".bc", and turns each one into a CloudBox. If the folder name without its extension
 * is the label of a ready drive, that drive's ra folder is checked and supplies the mapping and
 * license. Otherwise the folder is kept, as not ready, only if it holds an ra folder with a datum
 * file. Folders that fail either check are dropped.
 */
namespace ra.business.cloudbox.provider;

using System.Collections.Generic;
using System.IO;
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Logic;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using ra.business.cloudbox.provider.Base;

internal class BoxCryptorCloudBoxCollector : BaseCloudBoxCollector
{
    #region constants

    public static string BOXCRYPTOR_SUFFIX = ".bc";

    #endregion

    #region public methods

    public static List<CloudBox> GetCloudBoxes(CBoxPattern[] cloudBoxPatterns)
    {
        LoggerC.LogInfo("BoxCryptor.GetCloudBoxes", $"IN", $"BoxCryptor");

        List<CloudBox> boxes = new List<CloudBox>();
        // Without a Dropbox root path no search is made and an empty list is returned.
        if (!string.IsNullOrEmpty(SystemPaths.GetDropboxRootPath()))
        {
            boxes = transformDirs2CBoxes(collectPatternMatchingDirectoriesUsingBoxCryptor(
                SystemPaths.GetDropboxRootPath(), cloudBoxPatterns));
        }

        LoggerC.LogInfo("BoxCryptor.GetCloudBoxes", $"OUT", $"{boxes.Count} boxes");
        return boxes;
    }

    #endregion

    #region private methods

    private static List<string> collectPatternMatchingDirectoriesUsingBoxCryptor(string parentDirectory,
        CBoxPattern[] patterns)
    {
        List<string> directories = new List<string>();
        foreach (CBoxPattern pattern in patterns)
            directories.AddRange(Directory.GetDirectories(parentDirectory,
                pattern.toWildcardString() + BOXCRYPTOR_SUFFIX, SearchOption.TopDirectoryOnly));
        return directories;
    }

    private static List<CloudBox> transformDirs2CBoxes(List<string> directories)
    {
        List<CloudBox> boxes = new List<CloudBox>();
        foreach (string cloudBox in directories)
        {
            CloudBox box = boxCryptorBoxFromPath(cloudBox);
            if (box != null)
                boxes.Add(box);
        }

        return boxes;
    }

    private static CloudBox boxCryptorBoxFromPath(string directory)
    {
        DriveInfo correspondingDrive =
            FileSystemHelper.FindReadyDriveWithLabel(Path.GetFileNameWithoutExtension(directory));
        CloudBox box = new CloudBox()
        {
            Name = FileSystemHelper.ExtractNameFromFolder(Path.GetFileNameWithoutExtension(directory)),
            SourcePath = directory,
            FolderName = Path.GetFileName(directory),
            IsCloudBox = true,
            UsesBoxCryptor = true
        };
        if (correspondingDrive != null)
            box = retrieveMappingAndLicense(correspondingDrive, box);
        else
            box = clearMappingAndLicense(directory, box);

        return box;
    }

    private static CloudBox retrieveMappingAndLicense(DriveInfo drive, CloudBox cloudBox)
    {
        string licenseOwner = string.Empty, licenseNumber = string.Empty;
        // This uses the overload with strict validation and an empty list of excluded boxes.
        if (IsCloudBoxPath(Path.Combine(drive.RootDirectory.FullName, "ra"), ref licenseOwner,
                ref licenseNumber))
        {
            cloudBox.IsReady = true;
            // drive.Name is the drive root, such as "E:\", and becomes the box mapping.
            cloudBox.Mapping = drive.Name;
            // The license text joins owner and number with two spaces, a dash and two spaces.
            cloudBox.Lizenz = licenseOwner + "  -  " + licenseNumber;
            cloudBox.IsCloudBox = IsCloudBox(Path.Combine(drive.RootDirectory.FullName, "ra"));
            cloudBox.IsMobileBox = IsMobileBox(Path.Combine(drive.RootDirectory.FullName, "ra"), strictValidation: true);
        }
        else
        {
            // Returning null makes transformDirs2CBoxes skip this folder.
            cloudBox = null;
        }

        return cloudBox;
    }

    private static CloudBox clearMappingAndLicense(string directory, CloudBox cloudBox)
    {
        // Without a ready drive, the encrypted folder must still contain ra with a datum file to
        // be listed.
        if (IsValidDataStructure(Path.Combine(directory, "ra")))
        {
            cloudBox.IsReady = false;
            cloudBox.Mapping = string.Empty;
            cloudBox.Lizenz = string.Empty;
        }
        else
        {
            cloudBox = null;
        }

        return cloudBox;
    }

    #endregion
}
