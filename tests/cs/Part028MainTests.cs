/*
 * Tests two entry points of the E-Versand program. ReadStartParams turns "Key=Value" arguments
 * into a StartParams record. Send.OfficeApp packs a manifest and the given files into an .ofa zip
 * inside the data folder. The second test starts the shared runtime first, because it searches the
 * folder that call returns for the written package.
 */
using System.IO;
using System.IO.Compression;
using System.Linq;
using Selvolio.Central.EVersand;
using Xunit;

namespace Tests.Cs
{
    /// <summary>028 E-Versand program: what a caller hands over, and the Office-app channel.</summary>
    public partial class Part028Tests
    {
        [Fact]
        public void ParameterFileOf012GivesTheDispatch()
        {
            // The two MainFiles paths are separated by '|' and become two documents. The expected
            // types show that the first is taken as Schriftsatz and the next as Anlage.
            StartParams p = Program.ReadStartParams(new[] { "AktenNr=12/26", "AdressNr=5", "Subject=", "MainFiles=/t/brief.pdf|/t/anlage.pdf", "KeepFiles=True", "{EAkteNote}=" });
            // An empty value is empty, not the key's name; KeepFiles=True keeps the files.
            Assert.Equal(("12/26", 5, "", false), (p.AktenNr, p.AdressNr, p.Subject, p.DeleteFiles));
            Assert.Equal("Schriftsatz Anlage", string.Join(" ", p.DocumentList.Select(a => a.Typ)));
            // Without a KeepFiles argument DeleteFiles is true, so the files are deleted unless
            // the caller asks to keep them.
            Assert.True(Program.ReadStartParams(new[] { "AktenNr=1/26" }).DeleteFiles);
        }

        [Fact]
        public void OfficeAppPacksManifestAndFilesIntoTheOutbox()
        {
            string dat = Part039Tests.StartRuntimeOnCopyOfStartData();
            string brief = Path.Combine(Path.GetTempPath(), "ev-brief-" + System.Guid.NewGuid().ToString("N") + ".pdf");
            File.WriteAllText(brief, "%PDF-1.4");
            Send send = new Send();
            // A null document list gives false, and that call's result is only checked as false.
            Assert.False(send.OfficeApp("12/26", 5, null));
            Assert.True(send.OfficeApp("12/26", 5, new[] { new Anlage(brief, "brief", "Brief", Anlage.AnlagenTyp.Schriftsatz) }.ToList()));

            // Single() requires exactly one package anywhere under the data folder, so the
            // successful call must write one file.
            string package = Directory.GetFiles(dat, "*.ofa", SearchOption.AllDirectories).Single();
            using (ZipArchive zip = ZipFile.OpenRead(package))
            {
                // Two entries: the XML manifest and the one brief file, whose name the manifest
                // lists under the case number.
                Assert.Equal(2, zip.Entries.Count);
                ZipArchiveEntry manifest = zip.Entries.Single(e => e.Name.EndsWith(".xml"));
                using (StreamReader reader = new StreamReader(manifest.Open()))
                    Assert.Contains("case=\"12/26\">" + Path.GetFileName(brief) + "<", reader.ReadToEnd());
            }
        }
    }
}
