/*
 * Tests the SELVOLIO.Central helpers. RMMSKInfo parses tab-separated mask list lines. RMHelper,
 * RMSQLServerInfo and RMCalendarHelper read paths, users, clerks, SQL settings and deadlines from
 * the runtime started on a copy of the start data. RMPhrase converts RTF text blocks to plain text
 * and HTML, and RMCrypt encrypts and decrypts with a password. The tests that need the data folder
 * get it from StartRuntimeOnCopyOfStartData.
 */
using System;
using System.IO;
using System.Linq;
using SELVOLIO.Central;
using SELVOLIO.Central.Masks;
using Xunit;

namespace Tests.Cs
{
    public class Part030Tests
    {
        [Fact]
        public void ReadsTheMaskListLine()
        {
            // The fields are the name, file and folder, then semicolon-separated settings.
            // View=1+3 counts columns from one, giving the indexes 0 and 2 checked below.
            var info = new RMMSKInfo("Gerichte\tmaske_32.msk\t/Gerichte\tCols=3;ColCaptions=Name#Ort#PLZ;View=1+3;MaxRows=20;TextCol=2;NotDel=1");
            Assert.True(info.IsValid());
            Assert.Equal(RMMSKType.Gerichte, info.MSKType);
            Assert.Equal("maske_32.msk", info.FileName);
            Assert.Equal(3, info.ColumnCount);
            Assert.Equal(new[] { "Name", "Ort", "PLZ" }, info.ColumnCaptions);
            Assert.Equal(new[] { 0, 2 }, info.VisibleColumnIndexes);
            Assert.Equal(20, info.MaxRows);
        }

        [Fact]
        public void MaskOfAnUnknownTypeIsUserDefinedAndAnEmptyOrTestLineInvalid()
        {
            // A name that matches no known mask type becomes Userdefiniert.
            Assert.Equal(RMMSKType.Userdefiniert, new RMMSKInfo("DS_Sitzung_Maske\tRAP\\DS.txt\t/Neu\tZWahl=1").MSKType);
            Assert.False(new RMMSKInfo("").IsValid());
            // A line with only a name and a file, named as a test mask, is invalid, and so is an
            // empty line.
            Assert.False(new RMMSKInfo("MaskeTest\tmaske_test.msk").IsValid());
        }

        [Fact]
        public void PathsPoolAndUserComeFromTheRuntime()
        {
            string dat = Part039Tests.StartRuntimeOnCopyOfStartData();
            Assert.True(RMHelper.IsSELVOLIOInstalled());
            // Both sides are made full paths with trailing separators removed, because GetDatPath
            // ends with a backslash.
            Assert.Equal(Path.GetFullPath(dat).TrimEnd('/'), Path.GetFullPath(RMHelper.GetDatPath().TrimEnd('\\', '/')));
            // Pool "0" is the data folder itself.
            Assert.Equal(RMHelper.GetDatPath(), RMHelper.GetPoolPath("0"));
            // The pool name is trimmed and lower-cased and keeps its trailing backslash: " P01\ "
            // gives the data folder plus "p01\".
            Assert.Equal(RMHelper.GetDatPath() + "p01\\", RMHelper.GetPoolPath(" P01\\ "));
            Assert.Equal(1, RMHelper.GetRMCurrentUserNumber());
        }

        [Fact]
        public void UsersClerksAndSqlSettingsComeFromTheRuntimesData()
        {
            Part039Tests.StartRuntimeOnCopyOfStartData();
            Assert.Equal(new[] { "Anna Muster", "Bernd Beispiel" }, RMHelper.GetRMUserShortInfoList().Select(u => u.Name));
            // Each clerk prints as "(short code) name".
            Assert.Equal(new[] { "(A) Anna Muster", "(B) Bernd Beispiel" }, RMHelper.GetRMSBShortInfoList().Select(sb => sb.ToString()));
            var sql = RMSQLServerInfo.Load();
            Assert.Equal(("localhost", "RA001"), (sql.DataSource, sql.UserName));
        }

        [Fact]
        public void DeadlinesOfTheClerkDueInThePeriodGiveTheirCaseFilesOnce()
        {
            string dir = Path.Combine(Part039Tests.StartRuntimeOnCopyOfStartData(), "Kalender2", "xdata2", "Fristen");
            Directory.CreateDirectory(dir);
            Func<string, string, string, string> frist = (ablauf, akte, sb) =>
                $"<Frist><Fristbeginn>2025-03-01</Fristbeginn><Fristablauf>{ablauf}</Fristablauf><Aktennummer>{akte}</Aktennummer><Aktenkurzbezeichnung>K {akte}</Aktenkurzbezeichnung><SB>{sb}</SB></Frist>";
            // There are four deadlines: 12/24 twice (clerk "A", and clerk "a" at 18:00 on 31
            // March), 13/24 for clerk B, and 14/24 due on 1 April. Only 12/24 is expected, and
            // only once; 13/24 has another clerk and 14/24 falls after the period.
            File.WriteAllText(Path.Combine(dir, "Frist-all.xml"), "<FristenDokument><Fristen>" + frist("2025-03-15T12:00:00", "12/24", "A") +
                frist("2025-03-31T18:00:00", "12/24", "a") + frist("2025-03-20", "13/24", "B") + frist("2025-04-01", "14/24", "A") + "</Fristen></FristenDokument>");

            var found = RMCalendarHelper.FindDeadlineReferences("A", "p01", new DateTime(2025, 3, 1), new DateTime(2025, 3, 31));

            Assert.Equal(new[] { "12/24 K 12/24" }, found.Select(r => r.ParsedReferenceNumber + " " + r.ShortDescription));
        }

        [Fact]
        public void TextBlockIsReadAsPlainTextAndHtml()
        {
            string dir = Path.Combine(Path.GetTempPath(), "part030-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, "gruss.rtf"), @"{\rtf1\ansi{\fonttbl{\f0 Arial;}}\f0 Sehr geehrte \b Damen\b0  und Herren\par}");
            var phrase = new RMPhrase();
            // The folder and the file name are passed separately, and the folder is given with its
            // trailing separator.
            Assert.True(phrase.Load(dir + Path.DirectorySeparatorChar, "gruss.rtf"));
            // RTF control words such as \b and \b0 leave no text. Trim removes the whitespace the
            // closing \par may add.
            Assert.Equal("Sehr geehrte Damen und Herren", phrase.ToText().Trim());
            Assert.StartsWith("<p>Sehr geehrte Damen und Herren</p>", phrase.ToHtml());
        }

        [Fact]
        public void EncryptedFileDecryptsWithItsPasswordOnly()
        {
            string dir = Path.Combine(Path.GetTempPath(), "part030-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string plain = Path.Combine(dir, "a.txt"), crypted = Path.Combine(dir, "a.rmc"), back = Path.Combine(dir, "b.txt");
            File.WriteAllText(plain, "Akte 12/24 Schriftsatz");
            Exception failure;
            using (var input = File.OpenRead(plain))
            using (var output = File.Create(crypted))
                Assert.True(RMCrypt.Encrypt(input, output, "geheim", out failure));
            Assert.True(RMCrypt.DecryptFile(crypted, back, "geheim"));
            Assert.Equal("Akte 12/24 Schriftsatz", File.ReadAllText(back));
            // A wrong password throws rather than returning false, and so does a missing encrypted
            // file.
            Assert.ThrowsAny<Exception>(() => RMCrypt.DecryptFile(crypted, back, "falsch"));
            Assert.ThrowsAny<Exception>(() => RMCrypt.DecryptFile(Path.Combine(dir, "none.rmc"), back, "geheim"));
        }
    }
}
