/*
 * Reads and writes per-user registry values that tie drive letters to labels and source
 * directories. One lookup reads a per-letter value under a Volumes key to find the directory
 * behind a drive. The label methods work on the Explorer DriveIcons\<letter>\DefaultLabel keys.
 * Writing a label first blanks that label on every letter that holds it, and the cleanup pass
 * blanks the labels of letters that are not ready. Network shares get their label through a
 * MountPoints2 subkey named after the UNC path.
 */
using System;
using System.IO;
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Model;
using Microsoft.Win32;

namespace ra.business.cloudbox.Logic.Provider.helper
{
    internal static class RegistryHelper
    {

        /// <summary>
        /// Returns the value named after the drive's letter, matched case-insensitively, or empty
        /// when the drive is null, the key is absent or no value matches. Example: drive E:\ looks
        /// for a value named E.
        /// </summary>
        public static string GetBoxcryptorSourceDirectoryFromRegistry(DriveInfo driveInfo)
        {
            if (driveInfo == null)
                return string.Empty;

            // Check if running or still existing.
            var bCryptKey = Registry.CurrentUser.OpenSubKey(@"Software\Secomba\Boxcryptor\Volumes");
                if (bCryptKey != null)
                {
                    foreach (var rV in bCryptKey.GetValueNames())
                        if (rV.ToUpper().Equals(driveInfo.Name.ToUpper().Substring(0, 1)))
                        {
                            var item = (string)bCryptKey.GetValue(rV, string.Empty);
                            LoggerC.LogInfo("GetBoxcryptorSourceDirectoryFromRegistry",
                                $"{rV} = {item}");
                            return item;
                        }
                }
                else
                {
                    LoggerC.LogInfo("GetBoxcryptorSourceDirectoryFromRegistry", "No Boxcryptor registry key!");
                }
            
            return string.Empty;
        }
        /// <summary>
        /// Scans every letter subkey and blanks each DefaultLabel whose value equals volumeLabel
        /// exactly (case-sensitive). An empty or null label does nothing.
        /// </summary>
        public static void ClearVolumeNameFromRegistry(string volumeLabel)
        {
            if (string.IsNullOrEmpty(volumeLabel))return;
            var oKey = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Explorer\DriveIcons", true);
            if (oKey == null) return;
            var subKeyNames = oKey.GetSubKeyNames();
            foreach (var subKeyName in subKeyNames)
            {
                RegistryKey cKey = oKey.OpenSubKey(subKeyName + @"\DefaultLabel", true);
                if (cKey == null) continue;
                var regValue = (string)cKey.GetValue(string.Empty, string.Empty);
                if (volumeLabel.Equals(regValue))
                {
                    LoggerC.LogInfo("clearVolumeNameFromRegistry",$"{subKeyName}.DefaultLabel='{regValue}'");
                    // A null value name addresses the key's default value, which is set to empty
                    // rather than deleted.
                    cKey.SetValue(null, string.Empty, RegistryValueKind.String);
                }
            }
        }
        public static void ClearVolumeNameFromRegistry(DriveInfo drive)
        {
            if (drive == null) return;
            // Only the uppercased first character of the drive name selects the subkey, so d:\
            // targets DriveIcons\D\DefaultLabel. A missing key is skipped without logging.
            var cKey = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Explorer\DriveIcons\" + drive.Name.ToUpper()[0] + @"\DefaultLabel", true);
            if (cKey != null)
            {
                LoggerC.LogInfo("clearVolumeNameFromRegistry", $"{drive.Name.ToUpper()[0]}.DefaultLabel");
                cKey.SetValue(null, string.Empty, RegistryValueKind.String);
            }
        }
        public static void ClearVolumeNamesFromRegistry()
        {
            LoggerC.LogInfo("ClearVolumeNamesFromRegistry", "IN");
            var regKey = Registry.CurrentUser.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\Explorer\DriveIcons", true);
            if (regKey != null)
            {
                DriveInfo drive = null;
                var subKeys = regKey.GetSubKeyNames();
                foreach (var subKey in subKeys)
                {
                    drive = new DriveInfo(subKey);
                    // Only letters that are neither ready nor removable or network are cleared, so
                    // the labels of mounted drives survive.
                    if(!drive.IsReady && !MappingHelper.IsRemovableMediaOrNetwork(drive))
                        ClearVolumeNameFromRegistry(drive);
                }
            }
            LoggerC.LogInfo("ClearVolumeNamesFromRegistry", "OUT");
        }

        public static void WriteVolumeNameToRegistry(char volumeChar, string volumeLabel)
        {
            // Blanking the label first keeps one label from appearing on two letters.
            ClearVolumeNameFromRegistry(volumeLabel);
            LoggerC.LogInfo("WriteVolumeNameToRegistry", $"{char.ToUpper(volumeChar)}.DefaultLabel='{volumeLabel}'");
            var driveIconKey = @"Software\Microsoft\Windows\CurrentVersion\Explorer\DriveIcons\" +
                               char.ToUpper(volumeChar) + @"\DefaultLabel";
            // CreateSubKey opens or creates the whole path, so the write also works for a letter
            // that was never labeled.
            var iconKey = Registry.CurrentUser.CreateSubKey(driveIconKey, RegistryKeyPermissionCheck.ReadWriteSubTree);
            iconKey.SetValue(null, volumeLabel, RegistryValueKind.String);
        }

        public static string ReadVolumeNameFromRegistry(string volumeChar)
        {
            var driveIconKey = @"Software\Microsoft\Windows\CurrentVersion\Explorer\DriveIcons\" + volumeChar.ToUpper() +
                               @"\DefaultLabel";
            // CreateSubKey creates an empty key for a letter that has none, and the read then
            // returns an empty string.
            var iconKey = Registry.CurrentUser.CreateSubKey(driveIconKey, RegistryKeyPermissionCheck.ReadSubTree);
            if (iconKey != null)
            {
                var regValueString = (string)iconKey.GetValue(string.Empty, string.Empty);
                LoggerC.LogInfo("ReadVolumeNameFromRegistry",
                    $"{volumeChar.ToUpper()}.DefaultLabel='{regValueString}'");
                return regValueString;
            }


            return string.Empty;
        }

        public static void ChangeNetworkVolumeLabelToShort(string volumeLabel, string uncPath)
        {
            LoggerC.LogInfo("ChangeNetworkVolumeLabelToShort", "IN");
            // Backslashes become #, so \\srv\share turns into ##srv#share, the form the subkey
            // name takes.
            var uncPathAsSubkey = uncPath.Replace('\\', '#');

            if (string.IsNullOrEmpty(volumeLabel))
            {
                LoggerC.LogInfo("ChangeNetworkVolumeLabelToShort", "VolumeLabel:", string.Empty, "not delivered");
                return;
            }

            Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Explorer\MountPoints2");
            var iconKey = Registry.CurrentUser.CreateSubKey(@"Software\Microsoft\Windows\CurrentVersion\Explorer\MountPoints2\" + uncPathAsSubkey);
            if (iconKey != null)
            {
                // _LabelFromReg holds the label shown for the share, and it is only written when a
                // label was supplied.
                iconKey.SetValue("_LabelFromReg", volumeLabel, RegistryValueKind.String);
                iconKey.Close();
            }
            else
                LoggerC.LogInfo("ChangeNetworkVolumeLabelToShort", "OUT", string.Empty, "subkeyNotAvailable");
            LoggerC.LogInfo("ChangeNetworkVolumeLabelToShort", "OUT");
        }
    }
}
