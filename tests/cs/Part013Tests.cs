/*
 * Exercises the zip helpers in a temporary folder that each test instance creates with two small
 * text files and deletes on dispose. A shared helper packs both files into one archive, with or
 * without a password. The tests then list, filter, extract and remove entries through SharpZipper,
 * and open an archive through the disposable FileSharpZipper first for writing and then read-only.
 * The last test round-trips an in-memory stream through RAZip used as an AbstractZipper. Failed
 * extractions are checked to leave the target folder without the requested file.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using galvolin.common.razip;
using galvolin.common.razip.SharpZip;
using Xunit;

namespace Tests.Cs
{
    public class Part013Tests : IDisposable
    {
        /// <summary>
        /// xUnit constructs the class anew for each test, so every test gets its own folder; the
        /// "N" format drops the hyphens from the GUID.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p013-" + Guid.NewGuid().ToString("N"));

        public Part013Tests()
        {
            Directory.CreateDirectory(_dir);
            File.WriteAllText(Path.Combine(_dir, "a.txt"), "Schriftsatz");
            File.WriteAllText(Path.Combine(_dir, "b.log"), "Protokoll");
        }

        /// <summary>
        /// The recursive delete also removes the archive and any extraction folders the tests
        /// created under this directory.
        /// </summary>
        public void Dispose() { Directory.Delete(_dir, true); }

        /// <summary>
        /// Every caller writes to the same t.zip path. The result of Zip is asserted here so that a
        /// failed packing stops the test before the later checks. The removal test passes an empty
        /// string and then lists without a password.
        /// </summary>
        private string Zip(string password)
        {
            var zip = Path.Combine(_dir, "t.zip");
            Assert.True(new SharpZipper().Zip(new List<string> { Path.Combine(_dir, "a.txt"), Path.Combine(_dir, "b.log") }, zip, password));
            return zip;
        }

        [Fact]
        public void ZipListUnzipWithPassword()
        {
            var zip = Zip("geheim");
            var zipper = new SharpZipper();
            // The listing holds entry names without folder parts, in the order the files were
            // packed.
            Assert.Equal(new[] { "a.txt", "b.log" }, zipper.GetFileList(zip, "geheim"));
            // The extra arguments filter the listing by ".log" with a case-insensitive comparison,
            // so only b.log is kept.
            Assert.Equal(new[] { "b.log" }, zipper.GetFileList(zip, "geheim", ".log", StringComparison.OrdinalIgnoreCase));
            // Only the named entry is extracted, into an out folder the test does not create
            // beforehand.
            Assert.True(zipper.UnZip(new List<string> { "a.txt" }, zip, Path.Combine(_dir, "out"), "geheim"));
            Assert.Equal("Schriftsatz", File.ReadAllText(Path.Combine(_dir, "out", "a.txt")));
        }

        [Fact]
        public void UnzipFailuresWriteNothing()
        {
            var zip = Zip("geheim");
            var target = Path.Combine(_dir, "bad");
            // A wrong password makes UnZip return false.
            Assert.False(new SharpZipper().UnZip(new List<string> { "a.txt" }, zip, target, "falsch"));
            Assert.False(File.Exists(Path.Combine(target, "a.txt")));
            // A list that names an entry absent from the archive also fails. The following check
            // shows that the present entry a.txt is not written either, so the call does not
            // extract part of the list.
            Assert.False(new SharpZipper().UnZip(new List<string> { "a.txt", "fehlt.txt" }, zip, target, "geheim"));
            Assert.False(File.Exists(Path.Combine(target, "a.txt")));
        }

        [Fact]
        public void RemoveRewritesTheArchive()
        {
            var zip = Zip("");
            // Remove works on the archive at its own path, and the listing afterwards reads that
            // same file.
            Assert.True(new SharpZipper().Remove(new List<string> { "a.txt" }, zip));
            Assert.Equal(new[] { "b.log" }, new SharpZipper().GetFileList(zip));
        }

        [Fact]
        public void FileSharpZipperAddsReadsAndRefusesWritesWhenReadOnly()
        {
            var zip = Path.Combine(_dir, "f.zip");
            // Add is followed by an explicit Save inside the using block, before disposal.
            using (var archive = new FileSharpZipper(zip, "geheim"))
            {
                archive.Add(Path.Combine(_dir, "a.txt"), "a.txt");
                archive.Save();
            }
            // The third argument opens the archive read-only. The password given on creation is
            // reported back as ZipCrypto encryption, and the entry reads back through a memory
            // stream.
            using (var archive = new FileSharpZipper(zip, "geheim", true))
            {
                Assert.Equal(new[] { "a.txt" }, archive.GetEntrys());
                Assert.Equal(eEncryptionMethod.ZipCrypto, archive.EncryptionMethod);
                Assert.Equal("Schriftsatz", new StreamReader(archive.GetEntryMemoryStream("a.txt")).ReadToEnd());
                // Adding to the read-only archive throws InvalidOperationException instead of
                // writing.
                Assert.Throws<InvalidOperationException>(() => archive.Add(Path.Combine(_dir, "b.log")));
            }
        }

        [Fact]
        public void RAZipRoundTripsInMemoryItemsWithPassword()
        {
            var zip = Path.Combine(_dir, "r.zip");
            AbstractZipper zipper = new RAZip();
            // The item takes its bytes from a MemoryStream holding 65 and 66, ASCII 'A' and 'B',
            // so the extracted file reads "AB".
            Assert.True(zipper.Zip(new[] { new RAZipItem("m.txt", new MemoryStream(new byte[] { 65, 66 })) }, zip, "pw"));
            // Listing needs no password here even though the archive was written with one.
            Assert.Equal(new[] { "m.txt" }, zipper.GetFileList(zip));
            // The wrong password is tried first, and each attempt uses its own target folder.
            Assert.False(zipper.UnZip(new List<string> { "m.txt" }, zip, Path.Combine(_dir, "x"), "wrong"));
            Assert.True(zipper.UnZip(new List<string> { "m.txt" }, zip, Path.Combine(_dir, "r"), "pw"));
            Assert.Equal("AB", File.ReadAllText(Path.Combine(_dir, "r", "m.txt")));
        }
    }
}
