/*
 * Tests helpers from the core library: logging, path and backup helpers, conversions, hashes, the
 * start accelerator, encrypted XML and JSON serialisation, the cached INI reader, lock files, XML
 * child reads, encoding detection, attachment splitting and window bounds. Several helpers are
 * static and keep state between calls, such as the default log file, the redirect flag and the INI
 * cache. Tests therefore set what they rely on, and one test restores the redirect flag in
 * finally.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml;
using SELVOLIO.SA.Core;
using Xunit;

namespace Tests.Cs
{
    public class Part051Tests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p051_" + Guid.NewGuid().ToString("N")) + "/";

        public Part051Tests() { Directory.CreateDirectory(_dir); }

        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        private string Write(string name, string text)
        {
            File.WriteAllText(_dir + name, text);
            return _dir + name;
        }

        /// <summary>
        /// Public, with a parameterless constructor and public read-write properties, as
        /// XmlSerializer requires for the encrypted XML round trip; the JSON tests use the same
        /// type.
        /// </summary>
        public class Data
        {
            public string Name { get; set; }
            public int Count { get; set; }
        }

        [Fact]
        public void WriteLogAppendsTimedLinesAndLoggerRaisesEntries()
        {
            string log = _dir + "a.log";
            Util.SetDefaultLogFile(log);
            Util.WriteLog("erste Zeile");
            // A false condition writes nothing, and the Logger's text entry is raised through its
            // event without reaching this file, so the file keeps one line.
            Util.WriteLogIf(false, "nie");
            LogEntry entry = null;
            using (var logger = new Logger())
            {
                logger.WriteLog += (s, e) => entry = e.LogEntry;
                logger.AddText("Quelle", "zweite");
            }
            var lines = File.ReadAllLines(log);
            Assert.Single(lines);
            Assert.EndsWith(" - erste Zeile", lines[0]);
            Assert.Equal(LogEntryType.Text, entry.EntryType);
            Assert.Contains("(Quelle) zweite", entry.ToString());
        }

        [Fact]
        public void RedirectedWriteLogGoesToTheEventNotTheFile()
        {
            string log = _dir + "r.log";
            string got = null;
            EventHandler<RedirectedWriteLogEventArgs> h = (s, e) => got = e.Text;
            Util.SetDefaultLogFile(log);
            Util.RedirectedWriteLog += h;
            // The flag and handler are static, so finally resets them for later tests even if
            // WriteLog throws.
            Util.RedirectDefaultWriteLogToEvent = true;
            try
            {
                Util.WriteLog("umgeleitet");
                // An explicit file name bypasses the redirect; only writes to the default log go
                // to the event.
                Util.WriteLog("direkt", _dir + "other.log");
            }
            finally
            {
                Util.RedirectDefaultWriteLogToEvent = false;
                Util.RedirectedWriteLog -= h;
            }
            Assert.Equal("umgeleitet", got);
            Assert.False(File.Exists(log));
            Assert.True(File.Exists(_dir + "other.log"));
        }

        [Fact]
        public void FilesAndPathsDeriveNamesCopyAndBackUp()
        {
            // Two trailing backslashes collapse to one. RemoveBS drops the last backslash, and
            // ExtractPath keeps the trailing one.
            Assert.Equal(@"C:\Akten\", Util.AddBS(@"C:\Akten\\"));
            Assert.Equal(@"C:\Akten", Util.RemoveBS(@"C:\Akten\"));
            Assert.Equal(@"C:\Akten\2026\", Util.ExtractPath(@"C:\Akten\2026\brief.docx"));
            Assert.Equal("brief", Util.ExtractFileName(_dir + "brief.docx", false));
            Assert.Equal(".docx", Util.ExtractExtension(_dir + "brief.docx"));

            string src = Write("brief.txt", "alt");
            string dst = _dir + "kopie.txt";
            Assert.True(Util.CopyFile(src, dst, true));
            Assert.True(Util.Backup_Create(dst, true, false));
            File.WriteAllText(dst, "neu");
            // Restore brings back the text copied by Backup_Create, undoing the write of "neu".
            // The backup is deleted once, so the second delete finds nothing and returns false.
            Assert.True(Util.Backup_Restore(dst, false));
            Assert.Equal("alt", File.ReadAllText(dst));
            Assert.True(Util.Backup_Delete(dst));
            Assert.False(Util.Backup_Delete(dst));
            // brief.txt already exists in the folder, so the first free name inserts ".1" before
            // the extension.
            Assert.Equal("brief.1.txt", Util.GetUniqueFileName(_dir, "brief.txt"));
            Assert.True(Util.DeleteFile(dst));
            Assert.False(File.Exists(dst));
        }

        [Fact]
        public void ConversionsFallBackToTheirDefaults()
        {
            Assert.Equal(42, Util.ToInt("42", -1));
            Assert.Equal(-1, Util.ToInt("x", -1));
            Assert.True(Util.ToBoolean("true"));
            Assert.False(Util.ToBoolean("nein", false));
            Assert.Equal(new DateTime(2026, 3, 1), Util.ToDateTime("2026-03-01", DateTime.MinValue));
            Assert.Equal(DateTime.MinValue, Util.ToDateTime("kein Datum", DateTime.MinValue));
        }

        [Fact]
        public void HashesAreHexDigestsAndMissingFilesGiveEmpty()
        {
            // The last argument selects lower-case hex, as the SHA-256 and MD5 results show. A
            // SHA-512 digest has 64 bytes, which gives 128 hex digits.
            Assert.Equal("ba7816bf8f01cfea414140de5dae2223b00361a396177a9cb410ff61f20015ad", Util.CalculateHash("abc", HashType.SHA256, true));
            Assert.Equal("900150983CD24FB0D6963F7D28E17F72", Util.CalculateHash("abc", HashType.MD5, false));
            Assert.Equal(128, Util.CalculateHash("abc", HashType.SHA512, true).Length);
            string file = Write("h.txt", "abc");
            // File.WriteAllText writes UTF-8 without a byte order mark, so the file holds exactly
            // the bytes of "abc" and its MD5 matches the string digest above.
            Assert.Equal("900150983cd24fb0d6963f7d28e17f72", Util.CalculateFileHash(file, HashType.MD5).ToLower());
            Assert.Equal("", Util.CalculateFileHash(_dir + "fehlt.txt", HashType.SHA256));
            Assert.True(Util.IsSameFileVersion(file, file));
            Assert.False(Util.IsFileOutOfDate(file, 30));
        }

        [Fact]
        public void AppStartAcceleratorRegisterRefusesAWrongPassword()
        {
            Assert.False(AppStartAccelerator.Register("falsch"));
        }

        [Fact]
        public void AppStartAcceleratorDeletesTheProfileOfAnotherVersionOfTheProgram()
        {
            string dir = Path.Combine(Path.GetTempPath(), "SELVOLIO", "StartAccelerator");
            Directory.CreateDirectory(dir);
            string exe = Path.GetFileNameWithoutExtension(System.Windows.Forms.Application.ExecutablePath);
            foreach (string f in Directory.GetFiles(dir, exe + ".*")) File.Delete(f);
            string stale = Path.Combine(dir, exe + ".0.0.0.1.Start.acc"), other = Path.Combine(dir, "anderes.0.0.0.1.Start.acc");
            File.WriteAllText(stale, "");
            File.WriteAllText(other, "");

            AppStartAccelerator.Start();

            Assert.False(File.Exists(stale));
            Assert.True(File.Exists(other));
            File.Delete(other);
        }

        [Fact]
        public void XmlSerializerEncryptsAndAWrongPasswordThrows()
        {
            string file = _dir + "d.xml";
            SerializerHelper.Serialize(new Data { Name = "Akte", Count = 3 }, file, "geheim");
            Assert.DoesNotContain("Akte", File.ReadAllText(file));
            Assert.Equal("Akte", SerializerHelper.Deserialize<Data>(file, "geheim").Name);
            // A wrong password fails during decryption with a CryptographicException or a subtype,
            // which ThrowsAny accepts.
            Assert.ThrowsAny<CryptographicException>(() => SerializerHelper.Deserialize<Data>(file, "falsch"));
            Assert.NotNull(SerializerHelper.Deserialize<Data>(_dir + "fehlt.xml", "", true));
            // For a missing file, the last argument chooses between a new default instance and
            // null.
            Assert.Null(SerializerHelper.Deserialize<Data>(_dir + "fehlt.xml", "", false));
        }

        [Fact]
        public void JsonSerializerRoundTripsWithPassword()
        {
            string file = _dir + "d.json";
            SerializerHelper_Json<Data>.SerializeToFile(new Data { Name = "Akte", Count = 3 }, file, "geheim");
            Assert.Equal(3, SerializerHelper_Json<Data>.DeserializeFromFile(file, "geheim", null).Count);
            Assert.ThrowsAny<CryptographicException>(() => SerializerHelper_Json<Data>.DeserializeFromFile(file, "falsch", null));
            var def = new Data();
            // A missing JSON file returns the very default object passed in, not a copy.
            Assert.Same(def, SerializerHelper_Json<Data>.DeserializeFromFile(_dir + "fehlt.json", "", def));
        }

        [Fact]
        public void IniReaderReadsTypedValuesAndReloadsChangedFiles()
        {
            string ini = Write("a.ini", "[Main]\r\nPort=8080\r\nAktiv=true\r\n[Andere]\r\nName=x\r\n");
            // Section and key match regardless of case, and the default value's type decides the
            // result type: int 0 gives 8080, and false gives true.
            Assert.Equal(8080, CachedINIReader.Read("main", "port", 0, ini));
            Assert.True(CachedINIReader.Read("Main", "Aktiv", false, ini));
            Assert.Equal("def", CachedINIReader.Read("Main", "Name", "def", ini));
            File.WriteAllText(ini, "[Main]\r\nPort=9090\r\n");
            // Moving the write time a minute ahead lets the cache notice the change even if the
            // rewrite lands on the same timestamp as the first read.
            File.SetLastWriteTime(ini, DateTime.Now.AddMinutes(1));
            Assert.Equal("9090", CachedINIReader.Read("Main", "Port", "", ini));
            Assert.Throws<ArgumentNullException>(() => CachedINIReader.Read("", "Port", "", ini));
            Assert.Throws<ArgumentNullException>(() => CachedINIReader.Read("Main", null, "", ini));
        }

        [Fact]
        public void LockerLocksOnceAndUnlockDeletes()
        {
            string file = _dir + "x.lck";
            Assert.True(Locker.Lock(file, "Inhalt"));
            Assert.True(Locker.IsLockedByThisInstance(file));
            Assert.True(Locker.IsLocked(file));
            Assert.Equal("Inhalt", Locker.TryReadLockedFileContent(file));
            // While the file is locked, a second Lock fails. Unlocking deletes the file, so a
            // later Unlock fails and IsLocked is false.
            Assert.False(Locker.Lock(file, "zweiter"));
            Assert.True(Locker.UnlockIfIsLockedByThisInstance(file));
            Assert.False(File.Exists(file));
            Assert.False(Locker.Unlock(file));
            Assert.False(Locker.IsLocked(file));
        }

        [Fact]
        public void XmlHelperReadsChildValuesOrDefaults()
        {
            var doc = new XmlDocument();
            doc.LoadXml("<r><a><b>wert</b><c>true</c></a></r>");
            XmlNode a = doc.SelectSingleNode("/r/a");
            Assert.Equal("wert", XmlHelper.GetChildNodeValue(a, "b"));
            Assert.Equal("", XmlHelper.GetChildNodeValue(a, "fehlt"));
            Assert.True(XmlHelper.GetChildNodeValue(a, "c", false));
            // A missing child gives "" from the string overload and the given default from the
            // typed one; "true" in c is parsed as a bool.
            Assert.True(XmlHelper.GetChildNodeValue(a, "fehlt", true));
        }

        [Fact]
        public void EncodingDetectorsNameTheEncoding()
        {
            byte[] utf8 = Encoding.UTF8.GetPreamble().Concat(Encoding.UTF8.GetBytes("Grüße aus Köln")).ToArray();
            // The bytes start with the UTF-8 byte order mark; the two detectors name the same
            // encoding in different case.
            Assert.Equal("utf-8", EncodingDetector.FromBytes(utf8));
            Assert.Equal(Encoding.UTF8.WebName, EncodingDetector.GetEncoding("utf-8").WebName);
            Assert.Null(EncodingDetector.GetEncoding(""));
            string file = _dir + "u.txt";
            File.WriteAllBytes(file, utf8);
            Assert.Equal("UTF-8", CharsetDetectorA.FromFile(file));
            Assert.Equal("", CharsetDetectorA.FromFile(_dir + "fehlt.txt"));
        }

        [Fact]
        public void AttachmentSplitterKeepsEveryMessageUnderTheLimit()
        {
            string big = _dir + "big.bin";
            File.WriteAllBytes(big, new byte[25000]);
            string small = Write("small.txt", "klein");
            SplittedAttachments result = AttachmentSplitter.Split(new List<string> { big, small }, _dir + "parts", 10000);
            // The 25000-byte file cannot fit one 10000-byte message, so it needs at least three
            // pieces. With the small file that makes the four items in three messages, so the
            // small file shares a message with one piece.
            Assert.Equal(3, result.CountMessages);
            Assert.Equal(4, result.Items.Count);
            foreach (var g in result.Items.GroupBy(i => i.MessageNumber))
                Assert.True(g.Sum(i => new FileInfo(i.File).Length) <= 10000);
            Assert.Equal(0, AttachmentSplitter.Split(null, _dir, 0).CountMessages);
            // A null list gives no messages even with a limit of 0, while a real list with limit 0
            // is rejected, so the null case is settled before the limit is checked.
            Assert.Throws<ArgumentOutOfRangeException>(() => AttachmentSplitter.Split(new List<string> { small }, _dir, 0));
        }

        [Fact]
        public void WindowPositionAndSizeRestoresSavedBounds()
        {
            string key = "p051test" + Guid.NewGuid().ToString("N");
            using (var f = new System.Windows.Forms.Form())
            {
                f.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
                // The form is shown first, with a manual start position, and only then given the
                // bounds that Save records.
                f.Show();
                f.DesktopBounds = new System.Drawing.Rectangle(50, 60, 400, 300);
                WindowPositionAndSize.Save(f, key);
            }
            using (var g = new System.Windows.Forms.Form())
            {
                Assert.True(WindowPositionAndSize.SavedValuesPresent(g, key));
                WindowPositionAndSize.Restore(g, key);
                Assert.Equal(new System.Drawing.Rectangle(50, 60, 400, 300), g.DesktopBounds);
            }
        }
    }
}
