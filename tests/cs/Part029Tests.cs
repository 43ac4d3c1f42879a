/*
 * Checks the EWF protocol log against a runtime set up once in the static constructor on a
 * temporary copy of start/data/ra. Write and WriteEntry append 'ɕ'-separated lines to a yearly
 * file for each user. GetEntries reads those lines back, and EWFProtocolEntry's string constructor
 * also parses older nine-, ten- and '|'-separated layouts. The tests also cover the user list that
 * EWFProtocolHelper builds, the lock files of Locker, and the deletion of old protocol files.
 * Every test depends on the registry values and runtime state set before the first one runs.
 */
using System;
using System.IO;
using System.Linq;
using galvolin.common.ramain;
using SELVOLIO.Central.EWF.Protocol;
using Xunit;

namespace Tests.Cs
{
    /// <summary>029 SELVOLIO.Central.EWF.Protocol on a copy of start/data, set up as the start does it.</summary>
    public class Part029Tests
    {
        /// <summary>The runtime and the install check ("Netrapath") on a copy of start/data; the registry values are restored once read.</summary>
        static Part029Tests()
        {
            // Goes five folders up from the test binary's folder to reach start/data/ra, so it
            // depends on where the build places the output.
            var source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data", "ra");
            var ra = Path.Combine(Path.GetTempPath(), "part029-" + Guid.NewGuid().ToString("N"));
            foreach (var f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                // Cutting off the source prefix and its separator keeps the relative path, so the
                // same tree is rebuilt under ra.
                var dest = Path.Combine(ra, f.Substring(source.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(dest));
                File.Copy(f, dest);
            }
            var reg = new RAclsRegistry();
            // Both spellings NetRAPath and Netrapath are set. Each old value is read by ref before
            // it is overwritten, so it can be written back in the finally block.
            var names = new[] { "DatPath", "ExePath", "NetRAPath", "Netrapath", "BenutzerNummer" };
            var values = new[] { Path.Combine(ra, "dat"), Path.Combine(ra, "exe"), Path.Combine(ra, "dat"), Path.Combine(ra, "dat"), "1" };
            var old = new string[names.Length];
            for (int i = 0; i < names.Length; i++)
            {
                reg.QueryUserInformationString("Global", names[i], ref old[i]);
                reg.WriteUserInformationString("Global", names[i], values[i]);
            }
            try
            {
                RARuntime.Instance.RARefresh();
                RARuntime.Instance.RAReadPlatz_Benutzerini();
                // This runs while the registry still points at the copy. The install check runs
                // only once, so later calls keep its result after the registry is restored.
                EWFProtocolHelper.GetRMCurrentUserNumber(); // the install check runs once, now
            }
            finally
            {
                // A value that was not present reads back as null and is restored as an empty
                // string.
                for (int i = 0; i < names.Length; i++) reg.WriteUserInformationString("Global", names[i], old[i] ?? "");
            }
        }

        [Fact]
        public void Write_AppendsOneLineOfElevenFieldsToTheUsersYearlyFile()
        {
            // Nine arguments give the line a leading date field plus the ten expected fields. The
            // expected fields show an empty field after "OCR", and the CR/LF inside the info text
            // becomes a single space.
            EWFProtocol.Write(2, "Bernd Beispiel", "Versand", "OCR", "PC1", "Weg", "Akte 1/26", "Zeile 1\r\nZeile 2", "OK");
            var file = EWFProtocol.GetProtocolFile(2);
            // A numbered user's file lies in Benutzer\<number>\, and the current year is part of
            // the file name.
            Assert.EndsWith(@"Benutzer\2\EWFProtocol." + DateTime.Now.Year + ".log", file);
            var fields = File.ReadAllLines(file).Last().Split('ɕ');
            Assert.Equal(new[] { "2", "Bernd Beispiel", "Versand", "OCR", "", "PC1", "Weg", "Akte 1/26", "Zeile 1 Zeile 2", "OK" }, fields.Skip(1));
            // The .lck file taken while writing must be gone after the call.
            Assert.False(File.Exists(file + ".lck"));
        }

        [Fact]
        public void GetEntries_ReadsTheDateBackAndFiltersByApplicationIgnoringCase()
        {
            var date = new DateTime(2026, 3, 5, 14, 7, 9);
            EWFProtocol.WriteEntry(new EWFProtocolEntry(date, 0, "", "Import", "Volltext", "Q", "Z", "I", "OK"));
            new EWFProtocol(0, "", "OCR").Write("Export", "Q", "Z", "I", "OK");
            // The filter "volltext" matches the entry written as "Volltext", so the application
            // comparison ignores case.
            var entries = EWFProtocol.GetEntries(0, "volltext");
            Assert.Equal(date, entries.Last().Date);
            Assert.All(entries, e => Assert.Equal("Volltext", e.Application));
            Assert.Contains(EWFProtocol.GetEntries(0, ""), e => e.Application == "OCR");
            // User 0 has no number folder; the file sits directly in Benutzer.
            Assert.EndsWith(@"Benutzer\EWFProtocol." + DateTime.Now.Year + ".log", EWFProtocol.GetProtocolFile(0));
        }

        [Fact]
        public void DeleteOutdatedProtocolFiles_DeletesTheFilesFrom2022UpToThreeYearsBack()
        {
            int year = DateTime.Now.Year;
            // For a date in 2021 the path carries no year (EWFProtocol.log, checked on the next
            // line). In 2026 the 2023 file counts as old and the 2024 file is kept.
            var old = new[] { EWFProtocol.GetProtocolFile(1, new DateTime(2021, 6, 1)), EWFProtocol.GetProtocolFile(1, new DateTime(year - 3, 1, 1)) };
            var kept = EWFProtocol.GetProtocolFile(1, new DateTime(year - 2, 1, 1));
            Assert.EndsWith(@"Benutzer\1\EWFProtocol.log", old[0]);
            foreach (var f in old.Concat(new[] { kept })) File.WriteAllText(f, "");
            // Wait() blocks until the asynchronous deletion has finished, so the existence checks
            // see its result.
            EWFProtocol.DeleteOutdatedProtocolFilesAsync(1).Wait();
            Assert.All(old, f => Assert.False(File.Exists(f)));
            Assert.True(File.Exists(kept));
        }

        [Fact]
        public void Users_AreTheGeneralUserAndTheUserList()
        {
            // User 0 is listed first as <ALLGEMEIN>, followed by the users from the copied data.
            Assert.Equal(new[] { "0 - <ALLGEMEIN>", "1 - Anna Muster", "2 - Bernd Beispiel" }, EWFProtocolHelper.GetRMUserShortInfos().Select(u => u.DisplayText));
            Assert.Equal("Bernd Beispiel", EWFProtocolHelper.GetRMUserShortInfo(2).RMUserName);
            Assert.Null(EWFProtocolHelper.GetRMUserShortInfo(9));
            // The 1 comes from the BenutzerNummer value written in the static constructor.
            Assert.Equal(1, EWFProtocolHelper.GetRMCurrentUserNumber());
        }

        [Fact]
        public void Locker_HoldsAPathOnceAndReleasesOnlyItsOwnLocks()
        {
            var file = Path.Combine(Path.GetTempPath(), "part029-" + Guid.NewGuid().ToString("N") + ".lck");
            // Unlocking a path that was never locked gives false.
            Assert.False(Locker.Unlock(file));
            Assert.True(Locker.Lock(file, "PC1"));
            Assert.True(Locker.IsLocked(file));
            Assert.True(Locker.IsLockedByMe(file));
            // A second lock under another name is refused while the lock file exists.
            Assert.False(Locker.Lock(file, "PC2"));
            Assert.True(Locker.Unlock(file));
            Assert.False(File.Exists(file));
            Assert.False(Locker.IsLocked(file));
        }

        [Fact]
        public void Write_ThrowsOnlyForANullEntryAndSwallowsWriteErrors()
        {
            // Assert.Throws needs the exact type Exception, not a subclass.
            Assert.Throws<Exception>(() => EWFProtocol.WriteEntry(null));
            Assert.Throws<Exception>(() => new EWFProtocol(1, "", "OCR").Write((EWFProtocolEntry)null));
            // User 99 has no folder. The write error is swallowed, and nothing can be read back.
            EWFProtocol.Write(99, "", "A", "OCR", "Q", "Z", "I", "OK"); // user 99 has no folder
            Assert.Empty(EWFProtocol.GetEntries(99, ""));
        }

        [Fact]
        public void Parse_MapsOlderLinesAndMarksUnreadableOnes()
        {
            // In the nine-field layout, Way is empty and the remaining fields shift. The third
            // field ("AM") maps to none of the compared properties.
            var nine = new EWFProtocolEntry("05.03.2026 14:07:09ɕ1ɕAMɕAɕAppɕQɕZɕIɕOK");
            Assert.Equal(new object[] { new DateTime(2026, 3, 5, 14, 7, 9), 1, "A", "App", "Q", "", "Z", "I", "OK" },
                new object[] { nine.Date, nine.RMUserNumber, nine.Action, nine.Application, nine.Source, nine.Way, nine.Destination, nine.InfoText, nine.State });
            var ten = new EWFProtocolEntry("05.03.2026 14:07:09ɕ1ɕAMɕAɕAppɕQɕWɕZɕIɕOK");
            Assert.Equal(new[] { "W", "Z", "I", "" }, new[] { ten.Way, ten.Destination, ten.InfoText, ten.GroupID });
            // In the '|' layout the order differs: Destination is the fourth field and Action the
            // eighth.
            var pipe = new EWFProtocolEntry("05.03.2026 14:07:09|1|AM|Z|App|Q|I|A|OK");
            Assert.Equal(new[] { "A", "App", "Q", "Z", "I", "OK" }, new[] { pipe.Action, pipe.Application, pipe.Source, pipe.Destination, pipe.InfoText, pipe.State });
            var bad = new EWFProtocolEntry("kaputt|x");
            Assert.Equal(new[] { "Zeile: kaputt|x", "<UNGÜLTIGER EINTRAG>" }, new[] { bad.InfoText, bad.State });
            // Thirteen null strings joined give thirteen empty fields. That field count matches no
            // known layout, so the entry is marked invalid.
            Assert.Equal("<UNGÜLTIGER EINTRAG>", new EWFProtocolEntry(string.Join("ɕ", new string[13])).State);
        }
    }
}
