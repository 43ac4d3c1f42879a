/*
 * Checks the fee calculator's table lookups for lawyer, court and notary fees, and the VAT rate
 * read from parameter data. Most tests use the calculator field. The VAT test starts the runtime
 * on a copy of start/data and rewrites a fixed-width parameter record in that copy's datum file.
 * StartRuntimeOnCopyOfStartData and WriteParameter are internal, so other test classes in the
 * assembly can call them.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using galvolin.common.ramain;
using Selvolio.Fees.Common.Gebuehren;
using Selvolio.Fees.Common.Vat;
using Xunit;

namespace Tests.Cs
{
    public class Part039Tests
    {
        /// <summary>
        /// xUnit creates a new instance for each test, so every test gets its own calculator.
        /// </summary>
        private readonly Gebuehrenrechner _rechner = new Gebuehrenrechner();

        [Fact]
        public void GivesTheSingleFeeCountingEveryStartedStep()
        {
            // 1200 lies in the step that starts above 1000 and ends at 1500, so the whole step's
            // fee applies.
            Assert.Equal(127m, _rechner.GetGebuehr(1200m, RaGebuehrengrundlage.Rvg2021));
            Assert.Equal(161m, _rechner.GetGebuehr(5000m, Gerichtskostengrundlage.Gkg2021));
        }

        [Fact]
        public void ListsTheValuesAtWhichTheFeeStepsUp()
        {
            var werte = _rechner.GetSchwellwerte(RaGebuehrengrundlage.Rvg2021).ToList();

            // The RVG thresholds rise in 500 steps up to 2000 and then jump to 3000; the last one
            // is 30,000,000.
            Assert.Equal(new[] { 500m, 1000m, 1500m, 2000m, 3000m }, werte.Take(5));
            Assert.Equal(30000000m, werte.Last());
        }

        [Fact]
        public void GroupsFeeTablesByKind()
        {
            Assert.Equal(Grundgebuehrenart.Rvg, Converter.AsGrundGebuehrenart(Gebuehrenart.Rvg2004));
            Assert.Equal(Grundgebuehrenart.RvgPkh, Converter.AsGrundGebuehrenart(Gebuehrenart.Rvg2013Pkh));
            Assert.Equal(Grundgebuehrenart.Gkg, Converter.AsGrundGebuehrenart(Gebuehrenart.Gkg2004));
            Assert.Equal(Grundgebuehrenart.GNotKG, Converter.AsGrundGebuehrenart(Gebuehrenart.GNotKG2021));
            // An undefined enum value maps to None rather than throwing.
            Assert.Equal(Grundgebuehrenart.None, Converter.AsGrundGebuehrenart((Gebuehrenart)99));
        }

        [Fact]
        public void ReadsTheVatRateFromParameterTwoElseNineteen()
        {
            string datum = Path.Combine(StartRuntimeOnCopyOfStartData(), "datum");
            // Parameter 2 holds the rate as text; blanking it makes the provider fall back to 19.
            WriteParameter(datum, 2, "16");
            Assert.Equal(16m, VatProvider.GetVatInPercentFromSettings());
            WriteParameter(datum, 2, "");
            Assert.Equal(19m, VatProvider.GetVatInPercentFromSettings());
        }

        /// <summary>The runtime on a copy of start/data/ra, as Cmd024.SetupSuite sets it; the registry values are restored once read. Returns the data path.</summary>
        internal static string StartRuntimeOnCopyOfStartData()
        {
            // Five parent steps from the test binary folder reach the folder that holds
            // start/data/ra.
            string source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data", "ra");
            string ra = Path.Combine(Path.GetTempPath(), "enterprise-test-" + Guid.NewGuid().ToString("N"));
            foreach (string f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                string dest = Path.Combine(ra, f.Substring(source.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(dest));
                File.Copy(f, dest);
            }
            var reg = new RAclsRegistry();
            string[] names = { "DatPath", "ExePath", "NetRAPath", "BenutzerNummer" };
            string[] values = { Path.Combine(ra, "dat"), Path.Combine(ra, "exe"), Path.Combine(ra, "dat"), "1" };
            var old = new string[names.Length];
            for (int i = 0; i < names.Length; i++)
            {
                reg.QueryUserInformationString("Global", names[i], ref old[i]);
                reg.WriteUserInformationString("Global", names[i], values[i]);
            }
            try
            {
                RARuntime.Instance.RARefresh();
                Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini(), RARuntime.Instance.RAErrorString);
            }
            finally
            {
                for (int i = 0; i < names.Length; i++) reg.WriteUserInformationString("Global", names[i], old[i] ?? "");
            }
            // values[0] is the copy's data path.
            return values[0];
        }

        internal static void WriteParameter(string datum, int number, string value)
        {
            // FileMode.Open requires the file to exist already; only the bytes of one record are
            // overwritten.
            using (var stream = new FileStream(datum, FileMode.Open, FileAccess.Write))
            {
                // Records are 20 bytes each and numbered from 1, so parameter 2 starts at byte 20.
                // The value is padded with spaces to 20 bytes ("" becomes 20 spaces), and a longer
                // value is cut to its first 20 bytes.
                stream.Position = (number - 1) * 20;
                stream.Write(Encoding.ASCII.GetBytes(value.PadRight(20)), 0, 20);
            }
        }

        [Fact]
        public void Rvg2004AddsTwentyEightEuroPerStartedFiveHundredUpToFiveThousand()
        {
            Assert.Equal(301m, _rechner.GetGebuehr(5000m, RaGebuehrengrundlage.Rvg2004));
            // Going one euro past 5000 starts a new step, raising the fee from 301 to 338.
            Assert.Equal(338m, _rechner.GetGebuehr(5001m, RaGebuehrengrundlage.Rvg2004));
        }

        [Fact]
        public void LegalAidFlagSelectsTheLegalAidTable()
        {
            Assert.Equal(334m, _rechner.GetGebuehr(5000m, RaGebuehrengrundlage.Rvg2021));
            // The legal-aid flag gives the same result as naming the legal-aid table directly.
            Assert.Equal(284m, _rechner.GetGebuehr(5000m, RaGebuehrengrundlage.Rvg2021, true));
            Assert.Equal(284m, _rechner.GetGebuehr(5000m, RaGebuehrengrundlagePkh.Rvg2021Pkh));
        }

        [Fact]
        public void NoFeeRisesAboveTheLastLimitAndNothingIsDueForNoValue()
        {
            // RVG fees stop rising past the 30,000,000 limit, while the notary table still rises
            // between 30 and 60 million. A value of zero or below yields no fee.
            Assert.Equal(_rechner.GetGebuehr(30000000m, Gebuehrenart.Rvg2021), _rechner.GetGebuehr(45000000m, Gebuehrenart.Rvg2021));
            Assert.True(_rechner.GetGebuehr(60000000m, NotarGebuehrengrundlage.GNotKG2021) > _rechner.GetGebuehr(30000000m, NotarGebuehrengrundlage.GNotKG2021));
            Assert.Equal(0m, _rechner.GetGebuehr(0m, Gebuehrenart.Gkg2013));
            Assert.Equal(0m, _rechner.GetGebuehr(-1m, Gebuehrenart.Gkg2013));
        }

        [Fact]
        public void UnsetOrMissingTablesThrow()
        {
            // An unset table and an undefined table throw ArgumentException; Rvg2004 with the
            // legal-aid flag throws NotImplementedException.
            Assert.Throws<ArgumentException>(() => _rechner.GetGebuehr(1000m, Gerichtskostengrundlage.None));
            Assert.Throws<ArgumentException>(() => _rechner.GetSchwellwerte((RaGebuehrengrundlage)9));
            Assert.Throws<NotImplementedException>(() => _rechner.GetGebuehr(1000m, RaGebuehrengrundlage.Rvg2004, true));
        }
    }
}
