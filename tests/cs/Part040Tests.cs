/*
 * Checks the cost-risk sheets against fees worked out by hand. Each test builds a civil or
 * labour-law sheet through Sheet, changes inputs on Basis, an instance or the quota table, and
 * reads back the amounts the sheet derives from them. The expected values come from the fee table
 * in the class summary, times the rates named in the comments, plus 20 expenses and 19 % VAT. The
 * last test builds a sheet inside separate AppDomains, so that the VAT default, which is read once
 * per process, is read again under a different parameter 2.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using galvolin.common.ramain;
using Selvolio.Kostenrisiko;
using Xunit;

namespace Tests.Cs
{
    /// <summary>Fees by hand: RVG 2021 614 (10 000), 666 (12 000), 166 (2 000), 49 (500), PKH 284 / plain 334 (5 000); GKG 2021 266 (10 000), 295 (12 000), 98 (2 000).</summary>
    public class Part040Tests
    {
        /// <summary>A sheet as the start builds it, at 19 % VAT whatever the runtime says.</summary>
        private static T Sheet<T>(decimal streitwert, bool aussergerichtlich, bool erste, bool zweite = false) where T : Kostensatz, new()
        {
            var k = new T();
            k.Basis.Umsatzsteuersatz = 19m;
            k.Basis.MitAussergerichtlichenKosten = aussergerichtlich;
            k.Basis.MitErsterInstanz = erste;
            k.Basis.MitZweiterInstanz = zweite;
            k.Basis.Streitwert = streitwert;
            return k;
        }

        [Fact]
        public void CivilSheetSettlingInSecondInstanceWithSurplusValue()
        {
            // Value 10 000 with both instances and no out-of-court part. The settlement and a 2
            // 000 surplus in the second instance bring in the difference fees.
            var k = Sheet<ZivilrechtKostensatz>(10000m, false, true, true);
            k.Basis.MitEinigung = true;
            k.ZweiteInstanz.Vergleichsmehrwertbetrag = 2000m;

            // 1.3*614 + 1.2*614 + 20, plus 19 %
            Assert.Equal(1850.45m, k.ErsteInstanz.Vertretung.Summe);
            // 3.0*266, the first-instance court fee with no settlement there.
            Assert.Equal(798m, k.ErsteInstanz.Gerichtskosten);
            // 4498.90 - 798 = 3700.90, which is twice 1850.45, so the opposing lawyer costs the
            // same as the own one here.
            Assert.Equal(4498.90m, k.ErsteInstanz.Summe);
            // min(0.8*166, 1.6*666 - 1.6*614) and min(1.5*166, 1.5*666 - 1.3*614)
            Assert.Equal(83.20m, k.ZweiteInstanz.Vertretung.DifferenzVerfahrensgebuehr);
            Assert.Equal(200.80m, k.ZweiteInstanz.Vertretung.DifferenzEinigungsgebuehr);
            // min(2.0*266 + 0.25*98, 2.0*295)
            Assert.Equal(556.50m, k.ZweiteInstanz.Gerichtskosten);
            // 11918.84 minus the first instance's 4498.90 leaves 7419.94 for the second instance.
            // Less its court fee of 556.50, that is twice 3431.72, so the rest equals this
            // opposing share.
            Assert.Equal(3431.72m, k.ZweiteInstanz.Gegner.Summe);
            Assert.Equal(11918.84m, k.ZweiteInstanz.KumulierteSumme);
            // Here the sheet total equals the second instance's cumulative sum.
            Assert.Equal(11918.84m, k.KostensatzDaten.Gesamtsumme);
            // In this set-up the settlement flag on Basis does not switch on the first instance's
            // settlement fee.
            Assert.False(k.ErsteInstanz.MitEinigungsgebuehr);
        }

        [Fact]
        public void OutOfCourtBusinessFeeIsHalfCreditedAgainstTheFirstInstance()
        {
            var k = Sheet<ZivilrechtKostensatz>(10000m, true, true);

            // 1.3*614 + 20 = 818.20, and 818.20 * 1.19 = 973.66.
            Assert.Equal(973.66m, k.Aussergerichtlich.Summe);
            Assert.Equal(399.10m, k.ErsteInstanz.Vertretung.AnrechenbareGebuehr); // 0.65*614
            // 1535 - 399.10 + 20 = 1155.90, and 1155.90 * 1.19 = 1375.52.
            Assert.Equal(1375.52m, k.ErsteInstanz.Vertretung.Summe);
            // Only the own lawyer's fee is reduced by the credit. The opponent keeps the full
            // 1850.45.
            Assert.Equal(0m, k.ErsteInstanz.Gegner.AnrechenbareGebuehr);
            // 973.66 + 1375.52 + 798 + 1850.45.
            Assert.Equal(4997.63m, k.KostensatzDaten.Gesamtsumme);
        }

        [Fact]
        public void LabourLawDropsOpposingLawyerInFirstInstanceAndCourtFeeOnSettlement()
        {
            var k = Sheet<ArbeitsrechtKostensatz>(10000m, false, true, true);
            // Labour law leaves out the opposing lawyer in the first instance only. The second
            // instance keeps it.
            Assert.False(k.ErsteInstanz.MitGegnerAnwaltskosten);
            Assert.Equal(0m, k.ErsteInstanz.Gegner.Summe);
            Assert.Equal(532m, k.ErsteInstanz.Gerichtskosten); // 2.0*266
            Assert.True(k.ZweiteInstanz.MitGegnerAnwaltskosten);

            k.Basis.MitEinigung = true;
            // A settlement drops the second-instance court fee to zero but leaves the first
            // instance's 532.
            Assert.Equal(0m, k.ZweiteInstanz.Gerichtskosten);
            Assert.Equal(532m, k.ErsteInstanz.Gerichtskosten);
        }

        [Fact]
        public void QuotaTableHasEvenStepsPlusTheBreakEvenRow()
        {
            var k = Sheet<ZivilrechtKostensatz>(10000m, false, true);
            // Steps of 1/4 give the quotas 0, 0.25, 0.5, 0.75 and 1.
            k.Quotentabelle.Quotelung = 4;

            var rows = k.Quotentabelle.Eintraege;
            // Costs over claim plus costs: 4498.90 / (10000 + 4498.90), about 0.31. Its row
            // therefore sorts between 0.25 and 0.5.
            decimal breakEven = 4498.90m / 14498.90m;
            Assert.Equal(breakEven, k.Quotentabelle.BreakEvenQuoteErsteInstanz);
            Assert.Equal(new[] { 0m, 0.25m, breakEven, 0.5m, 0.75m, 1m }, rows.Select(r => r.Quote));
            Assert.Equal(new[] { false, false, true, false, false, false }, rows.Select(r => r.IsBreakEvenQuote));
            Assert.Equal(2750.55m, rows[3].ErsteInstanzKlaeger); // 0.5*10000 - 0.5*4498.90
            // The opponent's side at 0.5 is -(5000 + 2249.45).
            Assert.Equal(-7249.45m, rows[3].ErsteInstanzGegner);

            // With StreitwertIstKlageforderung off, the alternative claim of 5000 replaces the
            // value in the break-even quota.
            k.Quotentabelle.AlternativeKlageforderung = 5000m;
            k.Quotentabelle.StreitwertIstKlageforderung = false;
            Assert.Equal(4498.90m / 9498.90m, k.Quotentabelle.BreakEvenQuoteErsteInstanz);
        }

        [Fact]
        public void BreakEvenQuotaOnAStepIsMarkedNotAdded()
        {
            var k = Sheet<ZivilrechtKostensatz>(10000m, false, true);
            k.Quotentabelle.Quotelung = 2;
            k.Quotentabelle.AlternativeKlageforderung = k.ErsteInstanz.KumulierteSumme; // costs = claim
            k.Quotentabelle.StreitwertIstKlageforderung = false;

            // c / (c + c) = 0.5, which is already a step of Quotelung 2. The rows stay 0, 0.5 and
            // 1, and the middle one is marked.
            Assert.Equal(0.5m, k.Quotentabelle.BreakEvenQuoteErsteInstanz);
            Assert.Equal(3, k.Quotentabelle.Eintraege.Count);
            Assert.True(k.Quotentabelle.Eintraege[1].IsBreakEvenQuote);
        }

        [Fact]
        public void RevisingOneInputRecomputesOnlyWhatDependsOnIt()
        {
            var k = Sheet<ZivilrechtKostensatz>(10000m, false, true);
            // Kept to show that the client count leaves the opposing side untouched.
            decimal gegner = k.ErsteInstanz.Gegner.Summe;

            k.Basis.AnzahlMandanten = 2;
            Assert.Equal(982.40m, k.ErsteInstanz.Vertretung.Verfahrensgebuehr); // 1.6*614
            Assert.Equal(gegner, k.ErsteInstanz.Gegner.Summe);

            k.Basis.AnzahlMandanten = 10; // increase capped at 2.0
            // 1.3 + 2.0: the increase for extra clients stops at 2.0, however many clients there
            // are.
            Assert.Equal(3.3m, k.ErsteInstanz.Vertretung.QuoteVerfahrensgebuehr);
        }

        [Fact]
        public void OpposingQuotasFollowOpponentsAndTheirLawyers()
        {
            var k = Sheet<ZivilrechtKostensatz>(10000m, false, true);
            k.ErsteInstanz.MitZusatzgebuehr = true;
            // With three opponents and two opposing lawyers, the first lawyer takes the base quota
            // and the second takes the base plus 0.3.
            k.Basis.AnzahlGegner = 3;
            k.Basis.AnzahlGegnerischeRA = 2;

            Assert.Equal(2.9m, k.ErsteInstanz.Gegner.QuoteVerfahrensgebuehr); // 1.3 + (1.3 + 0.3)
            Assert.Equal(1.9m, k.ErsteInstanz.Gegner.QuoteDifferenzVerfahrensgebuehr); // 0.8 + (0.8 + 0.3)
            Assert.Equal(368.40m, k.ErsteInstanz.Gegner.Zusatzgebuehr); // 2 * 0.3 * 614
            // 20 per opposing lawyer.
            Assert.Equal(40m, k.ErsteInstanz.Gegner.Auslagen);

            k.Basis.AnzahlGegnerischeRA = 0;
            // Without opposing lawyers, no opposing procedure fee is charged.
            Assert.Equal(0m, k.ErsteInstanz.Gegner.Verfahrensgebuehr);
        }

        [Fact]
        public void OutOfCourtSettlementRaisesTheExpensesToTheirCap()
        {
            // Value 500 (fee 49), out of court only.
            var k = Sheet<ZivilrechtKostensatz>(500m, true, false);
            Assert.Equal(12.74m, k.Aussergerichtlich.Auslagen); // 0.2 * 1.3*49

            k.Basis.MitEinigung = true;
            Assert.Equal(73.50m, k.Aussergerichtlich.Einigungsgebuehr); // 1.5*49
            // Expenses are 20 % of the fees: 63.70 + 73.50 = 137.20 would give 27.44, so the cap
            // of 20 applies.
            Assert.Equal(20m, k.Aussergerichtlich.Auslagen);
            // (63.70 + 73.50 + 20) * 1.19 = 187.07.
            Assert.Equal(187.07m, k.KostensatzDaten.Gesamtsumme);
        }

        [Fact]
        public void LegalAidTableAppliesToOwnLawyerOnly()
        {
            var k = Sheet<ZivilrechtKostensatz>(5000m, false, true);
            // Legal aid moves only the own lawyer to the PKH table (284 at 5000). The opposing
            // lawyer stays on the plain one (334).
            k.ErsteInstanz.MitPkh = true;

            Assert.Equal(369.20m, k.ErsteInstanz.Vertretung.Verfahrensgebuehr); // 1.3*284
            Assert.Equal(434.20m, k.ErsteInstanz.Gegner.Verfahrensgebuehr); // 1.3*334
        }

        [Fact]
        public void RefusedValuesAreCancelledAndTheOldValueStays()
        {
            var k = Sheet<ZivilrechtKostensatz>(10000m, true, true);
            // Each of these values is outside its allowed range and is discarded without an
            // exception. The checks below show the earlier values still in place.
            k.Basis.Streitwert = -1m;
            k.Basis.Umsatzsteuersatz = -1m;
            k.Basis.AnzahlMandanten = 0;
            k.Quotentabelle.Quotelung = 0;
            k.Quotentabelle.Quotelung = 1001;
            k.Aussergerichtlich.QuoteGeschaeftsgebuehr = 4.6m;

            Assert.Equal(10000m, k.Basis.Streitwert);
            Assert.Equal(19m, k.Basis.Umsatzsteuersatz);
            Assert.Equal(1, k.Basis.AnzahlMandanten);
            Assert.Equal(10, k.Quotentabelle.Quotelung);
            Assert.Equal(1.3m, k.Aussergerichtlich.QuoteGeschaeftsgebuehr);
            // Unchanged from the sheet built with out-of-court costs at 10 000.
            Assert.Equal(4997.63m, k.KostensatzDaten.Gesamtsumme);

            // Zero opponents is accepted, unlike zero clients.
            k.Basis.AnzahlGegner = 0;
            Assert.Equal(0, k.Basis.AnzahlGegner);
        }

        [Fact]
        public void NewSheetTakesVatFromParameterTwoElseNineteen()
        {
            // A readable number in parameter 2 becomes the rate. Anything that can't be parsed
            // falls back to 19.
            Assert.Equal(16m, VatOfNewSheetInFreshDomain("16"));
            Assert.Equal(19m, VatOfNewSheetInFreshDomain("x"));
        }

        /// <summary>The rate is read once per process (a static Lazy): each reading runs in its own AppDomain, with its own runtime.</summary>
        private static decimal VatOfNewSheetInFreshDomain(string parameter)
        {
            // Uses the current domain's setup so that the test assemblies load in the new domain.
            var domain = AppDomain.CreateDomain("vat", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                // DoCallBack takes a static method without arguments, so the input and the result
                // travel through the domain's data slots.
                domain.SetData("parameter", parameter);
                domain.DoCallBack(ReadVatInDomain);
                return (decimal)domain.GetData("vat");
            }
            finally
            {
                // Unloading discards the domain's statics, including the cached rate.
                AppDomain.Unload(domain);
            }
        }

        /// <summary>The runtime on a copy of start/data/ra with parameter 2 written (as 039's test sets it up).</summary>
        private static void ReadVatInDomain()
        {
            // Starts this domain's runtime on a fresh copy of the data and takes its path.
            string datum = Path.Combine(Part039Tests.StartRuntimeOnCopyOfStartData(), "datum");
            Part039Tests.WriteParameter(datum, 2, (string)AppDomain.CurrentDomain.GetData("parameter"));
            // The first sheet created in this domain reads the rate, after the parameter has been
            // written.
            AppDomain.CurrentDomain.SetData("vat", new ZivilrechtKostensatz().Basis.Umsatzsteuersatz);
        }
    }
}
