/*
 * Builds the list of external pool boxes. It checks each ready drive that MappingHelper does not
 * report as CD-ROM or network for an ra folder that qualifies as a box path. IsCloudBoxPath from
 * the base collector fills the folder name and license through its ref parameters, and each hit
 * becomes a CloudBox marked as ready and external, rooted at the drive.
 */
using System.Collections.Generic;
using System.IO;
using ra.business.cloudbox.Controller;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using ra.business.cloudbox.provider.Base;

namespace ra.business.cloudbox.Logic.Provider
{
    internal class PoolBoxCollector : BaseCloudBoxCollector
    {
        public static List<CloudBox> GetPoolBoxes()
        {
            var poolBoxes = new List<CloudBox>();

            var allDrives = DriveInfo.GetDrives();
            foreach (var drive in allDrives)
                if (drive.IsReady && !MappingHelper.IsDriveCDRomOrNetwork(drive))
                {
                    var boxFolderName = string.Empty;
                    var boxLicense = string.Empty;
                    // Name, FolderName and Lizenz all receive the same combined value, e.g. "Alpha
                    // -  1234" with LICENSE_SEPARATOR between folder name and license.
                    if (IsCloudBoxPath(Path.Combine(drive.Name, "ra"), ref boxFolderName, ref boxLicense))
                        poolBoxes.Add(new CloudBox
                        {
                            Name = boxFolderName + SystemInfos.LICENSE_SEPARATOR + boxLicense,
                            SourcePath = drive.Name,
                            Mapping = drive.Name, 
                            FolderName = boxFolderName + SystemInfos.LICENSE_SEPARATOR + boxLicense,
                            Lizenz = boxFolderName + SystemInfos.LICENSE_SEPARATOR + boxLicense,
                            IsReady = true,
                            IsExternalDatenpool = true
                        });
                }

            return poolBoxes;
        }
    }
}
