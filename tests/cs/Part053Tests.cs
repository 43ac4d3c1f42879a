/*
 * Checks how menu-bar items are presented. One test starts the runtime on a temporary copy of the
 * start data with patched parameter records, pointing registry values at that copy and restoring
 * them afterwards, and then reads the mode from ControlPresentationEx. The other tests check which
 * parts ControlPresentation.Update shows for each mode and for empty or non-empty text.
 */
using System;
using System.IO;
using System.Text;
using galvolin.common.ramain;
using Selvolio.Shared.View.ControlPresentation;
using Xunit;

namespace Tests.Cs
{
    /// <summary>
    /// 053/054 are WPF controls and do not run under Mono; these tests cover the part's code that does: the menu-bar
    /// presentation that ControlPresentationEx reads from the runtime's parameters, and the rules of what an item shows.
    /// </summary>
    public class Part053Tests
    {
        [Fact]
        public void PresentationModeComesFromTheParameterWhenTheTextOnlySwitchIsSet()
        {
            // The two parameter numbers and values are written into the copy's data file before
            // the runtime reads it.
            RuntimeOnCopyOfStartData((283, "#11791#"), (250, "IconAndText"));

            Assert.Equal(ControlPresentationMode.IconAndText, new ControlPresentationEx().ControlPresentationMode);
        }

        [Fact]
        public void TextModeHidesTheIconOnlyWhenThereIsText()
        {
            var item = new ControlPresentation();
            item.Update(ControlPresentationMode.Text, "Speichern");
            // Hiding the icon needs text. With empty text the icon stays, so the item never shows
            // nothing.
            Assert.Equal((false, true, false), (item.IsImageVisible, item.IsTextVisible, item.IsSpacerVisible));

            item.Update(ControlPresentationMode.Text, "");
            Assert.Equal((true, true, false), (item.IsImageVisible, item.IsTextVisible, item.IsSpacerVisible));
        }

        [Fact]
        public void IconAndTextShowsTheSpacerOnlyWithText()
        {
            var item = new ControlPresentation();
            item.Update(ControlPresentationMode.IconAndText, "Speichern");
            Assert.Equal((true, true, true), (item.IsImageVisible, item.IsTextVisible, item.IsSpacerVisible));

            item.Update(ControlPresentationMode.IconAndText, "");
            Assert.Equal((true, true, false), (item.IsImageVisible, item.IsTextVisible, item.IsSpacerVisible));

            item.Update(ControlPresentationMode.Icon, "Speichern");
            Assert.Equal((true, false, false), (item.IsImageVisible, item.IsTextVisible, item.IsSpacerVisible));
        }

        /// <summary>Starts the runtime on a copy of start/data/ra with the given parameters (registry values as
        /// Cmd024.SetupSuite writes them, restored once the runtime has read them).</summary>
        private static void RuntimeOnCopyOfStartData(params (int Number, string Value)[] parameters)
        {
            // The source tree is found relative to the test output directory.
            string source = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data", "ra"));
            string copy = Path.Combine(Path.GetTempPath(), "enterprise-053-" + Guid.NewGuid().ToString("N"));
            foreach (string file in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                // Cutting off the source prefix keeps each file's relative path. Its folder is
                // created first because File.Copy does not create directories.
                Directory.CreateDirectory(Path.GetDirectoryName(copy + file.Substring(source.Length)));
                File.Copy(file, copy + file.Substring(source.Length));
            }

            string dat = Path.Combine(copy, "dat");
            byte[] datum = File.ReadAllBytes(Path.Combine(dat, "datum"));
            // Each parameter is a 20-byte ASCII record at offset (number - 1) * 20. Number 283,
            // for example, starts at byte 5640, and the value is padded with spaces to 20 bytes.
            foreach (var (number, value) in parameters) Encoding.ASCII.GetBytes(value.PadRight(20)).CopyTo(datum, (number - 1) * 20);
            File.WriteAllBytes(Path.Combine(dat, "datum"), datum);

            var registry = new RAclsRegistry();
            var settings = new[] { ("DatPath", dat), ("ExePath", Path.Combine(copy, "exe")), ("NetRAPath", dat), ("BenutzerNummer", "1") };
            var old = new string[settings.Length];
            for (int i = 0; i < settings.Length; i++)
            {
                // The current value is read into old[i] by ref before it is overwritten, so the
                // finally block can restore it.
                registry.QueryUserInformationString("Global", settings[i].Item1, ref old[i]);
                registry.WriteUserInformationString("Global", settings[i].Item1, settings[i].Item2);
            }

            try
            {
                RARuntime.Instance.RARefresh();
                // The runtime's error string becomes the assertion message if reading fails.
                Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini(), RARuntime.Instance.RAErrorString);
            }
            finally
            {
                // Runs even when the read fails. A value that was never set comes back as null and
                // is written back as an empty string.
                for (int i = 0; i < settings.Length; i++) registry.WriteUserInformationString("Global", settings[i].Item1, old[i] ?? "");
            }
        }
    }
}
