/*
 * Checks where the Outlook mail-finding method is read from and written to. The user's RAWORD.INI
 * section EMail is read unless the global GLOBAL.INI has the key in section Outlook-Schnittstelle,
 * in which case the global value wins. With neither set, the method is 2 and counts as local.
 */
using System.IO;
using Selvolio.Office;
using Xunit;

namespace Tests.Cs
{
    /// <summary>044 office dialogs: the Outlook hand-over settings the Office settings dialog reads and writes.</summary>
    public class Part044Tests
    {
        [Fact]
        public void MailFindingMethodComesFromGlobalIniBeforeUserIniAndDefaultsToOutlook()
        {
            // The files as the data holds them (Benutzer): the settings name the folder in another case.
            string global = Path.Combine(Part039Tests.StartRuntimeOnCopyOfStartData(), "Benutzer", "GLOBAL.INI");
            // User 1's folder next to GLOBAL.INI.
            string local = Path.Combine(Path.GetDirectoryName(global), "1", "RAWORD.INI");
            File.WriteAllText(global, "[Allgemein]\r\n");
            File.WriteAllText(local, "[Allgemein]\r\n");
            // With the key in neither file, the method is the default 2 and not global.
            Assert.Equal((2, false), (new OfficeSettings().FindMailMethod, new OfficeSettings().IsFindMailMethodGlobal));

            File.WriteAllText(local, "[EMail]\r\nFindMailMethod=1\r\n");
            Assert.Equal((1, false), (new OfficeSettings().FindMailMethod, new OfficeSettings().IsFindMailMethodGlobal));

            File.WriteAllText(global, "[Outlook-Schnittstelle]\r\nFindMailMethod=3\r\n");
            // A value in the global file wins over the user's 1.
            Assert.Equal((3, true), (new OfficeSettings().FindMailMethod, new OfficeSettings().IsFindMailMethodGlobal));
        }

        [Fact]
        public void WritingOneLevelRemovesTheOther()
        {
            Part039Tests.StartRuntimeOnCopyOfStartData();
            OfficeSettings settings = new OfficeSettings();
            settings.FindMailMethod = 3;
            settings.WriteGlobal();
            settings.FindMailMethod = 4;
            settings.WriteLocal();
            // WriteLocal took the global 3 away, so the user's 4 is read.
            Assert.Equal((4, false), (new OfficeSettings().FindMailMethod, new OfficeSettings().IsFindMailMethodGlobal));
            settings.WriteGlobal();
            // WriteGlobal in turn removes the user's value, and 4 is now read as global.
            Assert.Equal((4, true), (new OfficeSettings().FindMailMethod, new OfficeSettings().IsFindMailMethodGlobal));
        }
    }
}
