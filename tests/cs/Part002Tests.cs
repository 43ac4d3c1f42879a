/*
 * Builds box folders in fresh temp folders and checks what the cloud box provider collects,
 * filters by user, and how it names them. MakeBox lays out each box: an ra subfolder, a datum file
 * that carries the licence number as parameter 199, and an optional flag file for its kind.
 * SystemInfos reads that same layout back. Each test builds its own folder, so no test depends on
 * another's boxes.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using galvolin.common.ramain;
using ra.business.cloudbox;
using ra.business.cloudbox.Logic.Provider;
using ra.business.cloudbox.Logic.Provider.helper;
using ra.business.cloudbox.Model;
using Xunit;

namespace Tests.Cs
{
    /// <summary>002 ra.business.cloudbox on box folders in a temp folder, with the runtime on a copy of start/data.</summary>
    public class Part002Tests
    {
        /// <summary>
        /// A static constructor runs once, before the first test of the class, so every provider
        /// call below finds the runtime started.
        /// </summary>
        static Part002Tests()
        {
            Part039Tests.StartRuntimeOnCopyOfStartData();
        }

        private static string NewFolder()
        {
            // The Guid in "N" form (32 hex digits, no dashes) makes each folder unique, so boxes
            // from one test never appear in another.
            return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "part002-" + Guid.NewGuid().ToString("N"))).FullName;
        }

        /// <summary>A box: &lt;parent&gt;/&lt;name&gt;/ra with a datum file (parameter 199, the licence number) and the flag file of its kind.</summary>
        private static string MakeBox(string parent, string name, string flag)
        {
            string ra = Directory.CreateDirectory(Path.Combine(parent, name, "ra")).FullName;
            string datum = Path.Combine(ra, "datum");
            // The datum file must already exist, filled with 4000 spaces, before WriteParameter
            // puts parameter 199 into it.
            File.WriteAllText(datum, new string(' ', 200 * 20));
            Part039Tests.WriteParameter(datum, 199, "4711/24");
            // A null flag leaves the box without any kind flag file.
            if (flag != null) File.WriteAllText(Path.Combine(ra, flag), "");
            return ra;
        }

        [Fact]
        public void CollectsTheMobileBoxesOfAFolderWithNameAndLicence()
        {
            string parent = NewFolder();
            MakeBox(parent, "M-Box 4711-24!AB Meier", "m-box.flg");
            MakeBox(parent, "C-Box_Kanzlei R-M_4711", "c-box.flg");
            MakeBox(parent, "M-Box 4711-24!CD Ohne", null);
            Directory.CreateDirectory(Path.Combine(parent, "M-Box 4711-24!EF Leer"));

            // Only Meier's folder is collected out of four: the C-Box carries c-box.flg, the CD
            // box has no flag file and the EF folder has no ra subfolder.
            CloudBox box = Assert.Single(CloudBoxProvider.CollectAllMobileBoxesFromPath(parent, false));
            // The name is what follows "!AB " in the folder name.
            Assert.Equal("Meier", box.Name);
            Assert.Equal("M-Box 4711-24!AB Meier", box.FolderName);
            Assert.Equal("  -  4711/24", box.Lizenz);
            Assert.True(box.IsMobileBox);
            Assert.False(box.IsCloudBox);
            Assert.Equal("", box.Mapping);
            // A parent folder that does not exist gives an empty result rather than an exception.
            Assert.Empty(CloudBoxProvider.CollectAllMobileBoxesFromPath(Path.Combine(parent, "missing"), false));
        }

        [Fact]
        public void KeepsOnlyTheBoxNamedAfterTheUser()
        {
            string parent = NewFolder();
            MakeBox(parent, "M-Box 4711-24!AB Meier", "m-box.flg");
            MakeBox(parent, "M-Box 4711-24!CD Schulz", "m-box.flg");
            var user = new RABenutzer { OKennung = "AB", RAOKdNr = "4711/24", SName = "Meier" };

            // With OKennung "AB" only the box whose folder carries "!AB" is kept; an empty
            // OKennung or a null user keeps none.
            var boxes = CloudBoxProvider.CollectAllMobileBoxesFromPathForUser(parent, false, new List<CloudBox>(), user);
            Assert.Equal(new[] { "M-Box 4711-24!AB Meier" }, boxes.Select(b => b.FolderName));
            user.OKennung = "";
            Assert.Empty(CloudBoxProvider.CollectAllMobileBoxesFromPathForUser(parent, false, new List<CloudBox>(), user));
            Assert.Empty(CloudBoxProvider.CollectAllMobileBoxesFromPathForUser(parent, false, new List<CloudBox>(), null));
        }

        [Fact]
        public void DisplayNamesOfCloudAndMobileBoxFolders()
        {
            // The "C-Box_" or "CloudBox_" prefix becomes "Cloud-Box " and the trailing " R-M_…"
            // part is dropped, while a mobile folder becomes "Mobil AP" followed by the name.
            Assert.Equal("Cloud-Box Kanzlei Meier", CloudBoxNameProvider.cBoxFolder2DisplayName("C-Box_Kanzlei Meier R-M_4711"));
            Assert.Equal("Cloud-Box Alt", CloudBoxNameProvider.cBoxFolder2DisplayName("CloudBox_Alt R-M_1"));
            Assert.Equal("Mobil AP Meier", CloudBoxNameProvider.cBoxFolder2DisplayName("M-Box 4711-24!AB Meier"));
        }

        [Fact]
        public void ReadsTheLicenceAndKindOfABoxDataFolderWhichNeedsItsDatumFile()
        {
            string ra = MakeBox(NewFolder(), "C-Box_Kanzlei R-M_4711", "c-box.flg");
            // The licence number comes back exactly as MakeBox wrote it into parameter 199.
            Assert.Equal("4711/24", SystemInfos.GetLicenseInfo(ra).LicenseNumber);
            Assert.True(SystemInfos.IsCloudBox(ra));
            Assert.False(SystemInfos.IsMobileBox(ra));
            File.Delete(Path.Combine(ra, "datum"));
            // Once the datum file is gone the folder no longer counts as a cloud box, even though
            // c-box.flg is still there.
            Assert.False(SystemInfos.IsCloudBox(ra));
        }

        [Fact]
        public void UnmapAndDeleteReportsFalseWithoutADriveOrForAMissingOne()
        {
            Assert.False(CloudBoxProvider.UnmapAndDelete(""));
            // Both an empty drive and "Q:", which the test takes as not mapped, give false instead
            // of throwing.
            Assert.False(CloudBoxProvider.UnmapAndDelete("Q:"));
        }
    }
}
