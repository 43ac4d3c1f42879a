/*
 * Finds box folders directly under a given parent folder and can map each one to a free drive
 * letter. GetCloudBoxes and CheckVolumeLabelAndMapCloudBox store the parent folder in the static
 * _parentFolder. FindCloudBox, TryCheckParentVolumeLabel and IsParentDriveLabelCleared read that
 * field, and it is reset to empty when those two methods finish. Before mapping, an external
 * elevated tool may clear the parent drive's volume label, and labels are written to the registry
 * when the parent drive's label is empty. Network boxes are mapped as network drives; local boxes
 * are mapped only when their marker fits the user preference.
 */
namespace ra.business.cloudbox.provider;

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Logic;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using ra.business.cloudbox.provider.Base;
using galvolin.common.ramain;

internal class CloudBoxInFolderCollector : BaseCloudBoxCollector
{
    #region private fields

    /// <summary>
    /// Empty outside GetCloudBoxes and CheckVolumeLabelAndMapCloudBox; the other methods here
    /// depend on it being set first.
    /// </summary>
    private static string _parentFolder = string.Empty;

    #endregion

    #region public methods

    public static List<CloudBox> GetCloudBoxes(CBoxPattern[] cloudBoxPatterns, string parentFolder, bool insertInSystem)
    {
        return GetCloudBoxes(cloudBoxPatterns, parentFolder, insertInSystem, new List<CloudBox>());
    }

    public static List<CloudBox> GetCloudBoxes(CBoxPattern[] cloudBoxPatterns, string parentFolder,
        bool insertInSystem, List<CloudBox> excludedBoxes)
    {
        LoggerC.LogInfo(nameof(GetCloudBoxes), "IN", string.IsNullOrEmpty(parentFolder) ? "<empty>" : parentFolder);
        List<CloudBox> boxes = new List<CloudBox>();
        // Must be set before FindCloudBox, which returns nothing when this folder is empty or
        // missing.
        _parentFolder = parentFolder;
        // insertInSystem is also passed on as the strict validation flag for the box check.
        foreach (CBoxPattern pattern in cloudBoxPatterns)
            boxes.AddRange(FindCloudBox(pattern.toWildcardString(), insertInSystem, excludedBoxes));

        // Mapping runs after all patterns are searched, so the volume label check happens once for
        // the whole list.
        if (insertInSystem)
            InsertCloudBoxesInSystem(boxes);

        _parentFolder = string.Empty;
        LoggerC.LogInfo(nameof(GetCloudBoxes), $"OUT ({boxes.Count} boxes)");

        return boxes;
    }

    #endregion

    #region private methods

    private static List<CloudBox> FindCloudBox(string searchPattern, bool strictValidation)
    {
        return FindCloudBox(searchPattern, strictValidation, new List<CloudBox>());
    }

    private static List<CloudBox> FindCloudBox(string searchPattern, bool strictValidation, List<CloudBox> excludedBoxes)
    {
        var cloudBoxes = new List<CloudBox>();

        if (string.IsNullOrEmpty(_parentFolder) || !Directory.Exists(_parentFolder))
            return cloudBoxes;

        string[] directories = TryGetDirectories(_parentFolder, searchPattern, SearchOption.TopDirectoryOnly);

        // These locals are reused across iterations and hold the values from the last folder that
        // passed the data structure check.
        string licenseOwner = string.Empty, licenseNr = string.Empty;
        foreach (string path in directories)
        {
            if (path.EndsWith(BoxCryptorCloudBoxCollector.BOXCRYPTOR_SUFFIX))
                continue; // skip BoxCryptor directories
            // A folder matches an excluded box only when that box is ready and its folder name,
            // without the BoxCryptor suffix, equals this one ignoring case.
            if (IsLocalBoxStillReady(excludedBoxes, Path.GetFileName(path)))
                continue; // skip already found boxes
            // With parent "D:\Boxes" and path "D:\Boxes\Box1", removing the parent and every
            // separator leaves "Box1" for FolderName and for the name extraction; the mobile flag
            // below is computed without the excluded list.
            if (IsCloudBoxPath(Path.Combine(path, "ra"), ref licenseOwner, ref licenseNr, strictValidation))
                cloudBoxes.Add(new CloudBox()
                {
                    Name = FileSystemHelper.ExtractNameFromFolder(
                        path.Replace(_parentFolder, string.Empty).Replace(Path.DirectorySeparatorChar.ToString(), string.Empty)),
                    SourcePath = path,
                    Lizenz = licenseOwner + "  -  " + licenseNr,
                    IsCloudBox = IsCloudBox(Path.Combine(path, "ra")),
                    IsMobileBox = IsMobileBox(Path.Combine(path, "ra"), strictValidation),
                    FolderName = path.Replace(_parentFolder, string.Empty).Replace(Path.DirectorySeparatorChar.ToString(), string.Empty),
                    IsValid = true
                });
        }
        return cloudBoxes;
    }

    private static string[] TryGetDirectories(string folderToSearchIn, string searchPattern, SearchOption searchOption)
    {
        // A missing folder or any exception from the directory search gives an empty array, so one
        // unreadable parent does not stop the search.
        try
        {
            if (string.IsNullOrEmpty(folderToSearchIn) || !Directory.Exists(folderToSearchIn))
                return new string[0];

            return Directory.GetDirectories(folderToSearchIn, searchPattern, searchOption);
        }
        catch (Exception ex)
        {
            LoggerC.LogError(nameof(TryGetDirectories), ex);
            return new string[0];
        }
    }

    private static void InsertCloudBoxesInSystem(List<CloudBox> cloudBoxes)
    {
        // The label check runs before mapping, so the registry writes in MapLocalDriveAndSetLabel
        // see whether the parent label is already cleared.
        TryCheckParentVolumeLabel();

        MapCloudBoxes(cloudBoxes);
    }

    private static void TryCheckParentVolumeLabel()
    {
        try
        {
            // Only the parent's drive root is used; a relative folder with no root ends the check.
            string volumePath = Path.GetPathRoot(_parentFolder);
            if (string.IsNullOrEmpty(volumePath))
                return;

            DriveInfo drive = new DriveInfo(volumePath);

            // Network drives and drives mapped through BoxCryptor are left unchanged.
            if (MappingHelper.IsNetwork(drive) || MappingHelper.IsMappedViaBoxcryptor(drive) ||
                MappingHelper.IsDatPathMappedViaBoxcryptor(drive))
                return;

            var currentVolumeLabel = drive.VolumeLabel;
            // The stored name is read by drive letter before any clearing, so it reflects the
            // state before this call.
            var oldVolumeLabel = RegistryHelper.ReadVolumeNameFromRegistry(drive.Name.Substring(0, 1));


            LoggerC.LogInfo(nameof(TryCheckParentVolumeLabel), $"currentVolumeLabel='{currentVolumeLabel}'");

            // if the parent volume label is not null and the user has enough rights, try to clear it
            if (!string.IsNullOrEmpty(currentVolumeLabel) && SystemInfos.IsUserAdminOrHasRights())
                TryClearVolumeLabel(volumePath);

            // Labels are stored only when the parent label is now empty: the current label first,
            // then the earlier stored one, so when both exist the earlier one is written last.
            if (IsParentDriveLabelCleared())
            {
                if (!string.IsNullOrEmpty(currentVolumeLabel))
                    RegistryHelper.WriteVolumeNameToRegistry(volumePath[0], currentVolumeLabel);
                if (!string.IsNullOrEmpty(oldVolumeLabel))
                    RegistryHelper.WriteVolumeNameToRegistry(volumePath[0], oldVolumeLabel);
            }
        }
        catch (ArgumentException ae)
        {
            // Only ArgumentException is caught here, such as DriveInfo raises for an unusable
            // drive name; other exceptions reach the caller.
            LoggerC.LogError(nameof(TryCheckParentVolumeLabel), ae);
        }
    }

    private static bool TryClearVolumeLabel(string volumenPath)
    {
        try
        {
            LoggerC.LogInfo(nameof(TryClearVolumeLabel));
            // Any failure of the external tool, including a declined elevation prompt, is logged
            // and turned into false.
            ClearVolumeLabel(volumenPath);
            return true;
        }
        catch (Exception ex)
        {
            LoggerC.LogError(nameof(TryClearVolumeLabel), ex);
            return false;
        }
    }

    private static void ClearVolumeLabel(string volumePath)
    {
        // The tool is expected under ra\winexe\exe on the local install drive; whether it exists
        // is logged before the start.
        string systemAdjustmentsPath = Path.Combine(
            Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive, @"ra\winexe\exe"),
            "SystemAdjustments.exe");
        LoggerC.LogInfo(nameof(ClearVolumeLabel), $"Exists={File.Exists(systemAdjustmentsPath)}",
            systemAdjustmentsPath);
        var startInfo = new ProcessStartInfo(systemAdjustmentsPath)
        {
            Arguments = $"-wtr {Path.GetPathRoot(volumePath)} -cvn {Path.GetPathRoot(volumePath)}",
            WindowStyle = ProcessWindowStyle.Hidden,
            UseShellExecute = true
        };

        // On OS major version 6 or later the runas verb asks for elevation; the verb applies only
        // because UseShellExecute is true.
        if (Environment.OSVersion.Version.Major >= 6)
        {
            // check only for Vista and higher systems
            startInfo.Verb = "runas";
        }

        using Process p = Process.Start(startInfo);
        // Blocks until the tool exits, so the label is cleared before IsParentDriveLabelCleared
        // reads it.
        p.WaitForExit();
        LoggerC.LogInfo(nameof(ClearVolumeLabel), $"ExitCode={p.ExitCode}", $"Args={p.StartInfo.Arguments}");
    }

    public static void CheckVolumeLabelAndMapCloudBox(CloudBox box)
    {
        LoggerC.LogInfo(nameof(CheckVolumeLabelAndMapCloudBox), "IN", box.SourcePath);
        // The box's containing folder becomes the parent for the label check and is reset
        // afterwards.
        _parentFolder = Path.GetDirectoryName(box.SourcePath);

        TryCheckParentVolumeLabel();

        MapCloudBox(box);

        _parentFolder = string.Empty;
        LoggerC.LogInfo(nameof(CheckVolumeLabelAndMapCloudBox), "OUT");
    }

    private static void MapCloudBox(CloudBox box)
    {
        // DriveInfo takes the drive root of SourcePath, so the network test is about the drive
        // that holds the box.
        if (MappingHelper.IsNetwork(new DriveInfo(box.SourcePath)))
        {
            MapNetworkCloudBox(box);
        }
        else
        {
            MapLocalCloudBox(box);
        }
    }

    private static void MapCloudBoxes(IEnumerable<CloudBox> cloudBoxes)
    {
        foreach (CloudBox cloudBox in cloudBoxes)
        {
            MapCloudBox(cloudBox);
        }
    }

    private static void MapNetworkCloudBox(CloudBox networkCloudBox)
    {
        // check if already mapped
        char mappedDrive = MPR.IsPoolMapped(networkCloudBox.SourcePath);
        LoggerC.LogInfo(nameof(MapNetworkCloudBox), $"drive still mapped to '{mappedDrive}'");

        // A space means the path has no mapped drive yet; GetNextFreeDriveLetter uses a space the
        // same way for no free letter.
        if (mappedDrive == ' ')
        {
            // not mapped yet, try mapping it
            char freeDriveLetter = MappingHelper.GetNextFreeDriveLetter();

            if (freeDriveLetter != ' ')
            {
                MapNetworkDriveAndSetLabel(freeDriveLetter, networkCloudBox.SourcePath, networkCloudBox.FolderName);
                networkCloudBox.Mapping = Letter2Drive(freeDriveLetter);
                networkCloudBox.IsReady = true;
                networkCloudBox.IsValid = true;
            }
            else
            {
                LoggerC.LogInfo(nameof(MapNetworkCloudBox), "no free drive available");
                networkCloudBox.Mapping = string.Empty;
                networkCloudBox.IsReady = false;
                // Without a free letter the box stays valid but is not ready and has no mapping.
                networkCloudBox.IsValid = true;
            }
        }
        else
        {
            networkCloudBox.Mapping = Letter2Drive(mappedDrive);
            networkCloudBox.IsReady = true;
            networkCloudBox.IsValid = true;
        }

        LoggerC.LogInfo(nameof(MapNetworkCloudBox), $"Name={networkCloudBox.Name}");
        LoggerC.LogInfo(nameof(MapNetworkCloudBox), $"IsReady={networkCloudBox.IsReady}, Mapping={networkCloudBox.Mapping}");
    }

    private static void MapLocalCloudBox(CloudBox localCloudBox)
    {
        // check if already mapped
        char mappedDrive = MappingHelper.IsPoolMapped(localCloudBox.SourcePath);
        LoggerC.LogInfo(nameof(MapLocalCloudBox), $"drive still mapped to '{mappedDrive}'");

        // For users who prefer cloud boxes, only boxes with the cloud marker are mapped, and for
        // the other users only boxes with the mobile marker; a box fitting neither case is left
        // unchanged.
        if (IsUserPreferenceCloudBox && localCloudBox.IsCloudBox)
        {
            MapBox(localCloudBox, mappedDrive);
            LoggerC.LogInfo(nameof(MapLocalCloudBox), $"Name={localCloudBox.Name}");
            LoggerC.LogInfo(nameof(MapLocalCloudBox), $"IsReady={localCloudBox.IsReady}, Mapping={localCloudBox.Mapping}");
        }
        else if (!IsUserPreferenceCloudBox && localCloudBox.IsMobileBox)
        {
            MapBox(localCloudBox, mappedDrive);
            LoggerC.LogInfo("mapLocalMobileBox", $"Name={localCloudBox.Name}");
            LoggerC.LogInfo("mapLocalMobileBox", $"IsReady={localCloudBox.IsReady}, Mapping={localCloudBox.Mapping}");
        }
    }

    private static void MapBox(CloudBox localCloudBox, char driveLetter)
    {
        // An existing mapping is reused; otherwise the next free letter is taken, e.g. 'F' gives
        // Mapping "F:\".
        if (driveLetter == ' ') // not mapped yet, try mapping it
        {
            char freeDriveLetter = MappingHelper.GetNextFreeDriveLetter();

            if (freeDriveLetter != ' ')
            {
                MapLocalDriveAndSetLabel(freeDriveLetter, localCloudBox.SourcePath, localCloudBox.FolderName);

                localCloudBox.Mapping = Letter2Drive(freeDriveLetter);
                localCloudBox.IsReady = true;
                localCloudBox.IsValid = true;
            }
            else
            {
                LoggerC.LogInfo(nameof(MapBox), "no free drive available");
                localCloudBox.Mapping = string.Empty;
                localCloudBox.IsReady = false;
                localCloudBox.IsValid = true;
            }
        }
        else
        {
            localCloudBox.Mapping = Letter2Drive(driveLetter);
            localCloudBox.IsReady = true;
            localCloudBox.IsValid = true;
        }
    }

    private static void MapNetworkDriveAndSetLabel(char driveLetter, string sourcePath, string volumeLabel)
    {
        var rule = MPR.MapNetworkDrive(driveLetter.ToString(), sourcePath);
        // The label is changed only when MapNetworkDrive returns a rule.
        if (rule != null)
            RegistryHelper.ChangeNetworkVolumeLabelToShort(volumeLabel, rule);
    }

    private static void MapLocalDriveAndSetLabel(char driveLetter, string sourcePath, string volumeLabel = "")
    {
        LoggerC.LogInfo(nameof(MapLocalDriveAndSetLabel), $"{driveLetter}:\\ ({volumeLabel})");
        MappingHelper.MapDrive(driveLetter, sourcePath);

        // The folder name is written to the registry as the new drive's name only when a label is
        // given and the parent drive's label is empty.
        if (!string.IsNullOrEmpty(volumeLabel) && IsParentDriveLabelCleared())
            RegistryHelper.WriteVolumeNameToRegistry(driveLetter, volumeLabel);
    }

    private static string Letter2Drive(char driveLetter)
    {
        // For 'E' this returns "E:\".
        return driveLetter + @":\";
    }

    private static bool IsParentDriveLabelCleared()
    {
        // Reads the label of the drive holding _parentFolder, so that field must be set before
        // this is called.
        DriveInfo mappingDriveInfo = new DriveInfo(_parentFolder);
        bool isCleared = string.IsNullOrEmpty(mappingDriveInfo.VolumeLabel);
        LoggerC.LogInfo(
            nameof(IsParentDriveLabelCleared),
            _parentFolder, isCleared.ToString(), mappingDriveInfo.VolumeLabel);
        return isCleared;
    }

    #endregion
}
