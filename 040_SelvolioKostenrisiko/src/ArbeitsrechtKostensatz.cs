/*
 * Specialises Kostensatz for one area of law by filling the inherited protected rate and maximum
 * fields with its own decimal values, and by overriding UpdateMitGegnerAnwaltskosten. Because of
 * that override, ErsteInstanz always gets MitGegnerAnwaltskosten set to false, while ZweiteInstanz
 * and DritteInstanz copy the flag from Basis. Both methods only assign inherited members and
 * compute nothing themselves.
 */
namespace Selvolio.Kostenrisiko
{
    public class ArbeitsrechtKostensatz : Kostensatz
    {
        protected override void InitializeParameters()
        {
            _basisQuoteGebuerhenAussergerichtlich = 1.3M;
            _maxQuoteGebuerhenAussergerichtlich = 4.5M;
            _quoteEinigungsgebuehrAussergerichtlich = 1.5M;
            _maxAuslagenAussergerichtlich = 20M;
            _gebuehrenanteilAuslagenAussergerichtlich = 0.2M;


            _basisQuoteDifferenzVerfahrensgebuehr = 0.8M;
            _factorAnrechnung = 0.5M;
            _maxQuoteAnrechnung = 0.75M;

            _quoteZusatzgebuehr = 0.3M;
            _quoteDifferenzEinigungsgebuehr = 1.5M;
            _quoteObergrenzeDifferenzEinigungsgebuehr = 1.5M;
            _gebuehrenanteilAuslagen = 0.2M;
            _maxAuslagen = 20M;

            _basisQuoteGebuerhenErsteInstanz = 1.3M;
            _basisQuoteGebuerhenZweiteInstanz = 1.6M;
            // The third instance keeps the same base quota as the second (1.6), whereas
            // FamilienrechtKostensatz raises it to 2.3.
            _basisQuoteGebuerhenDritteInstanz = 1.6M;
            _stepGebuerhenQuote = 0.3M;
            _maxQuotenerhoehung = 2.0M;

            _quoteGerichtskostenErste = 2.0M;
            _quoteGerichtskostenZweite = 3.2M;
            _quoteGerichtskostenDritte = 4.0M;

            // All four court-cost rates tied to an Einigung are zero here, while
            // FamilienrechtKostensatz sets 0.5, 1.0, 4.0 and 0.25.
            _quoteGerichtskostenEinigungErste = 0.0M;
            _quoteGerichtskostenEinigungZweite = 0.0M;
            _quoteGerichtskostenEinigungDritte = 0.0M;
            _quoteGerichtskostenAnteilVergleichsmehrwertbetrag = 0.0M;

            _quoteTerminsgebuehrErsteZweite = 1.2M;
            _quoteTerminsgebuehrDritte = 1.5M;

            _quoteEinigungsgebuehrErste = 1.0M;
            _quoteEinigungsgebuehrZweiteDritte = 1.3M;
        }


        protected override void UpdateMitGegnerAnwaltskosten()
        {
            // Immer ohne Gegneranwalt!
            ErsteInstanz.MitGegnerAnwaltskosten = false;
            // The bool is copied at call time, so later changes to Basis reach these instances
            // only when this method runs again.
            ZweiteInstanz.MitGegnerAnwaltskosten = Basis.MitGegnerAnwaltskosten;
            DritteInstanz.MitGegnerAnwaltskosten = Basis.MitGegnerAnwaltskosten;

        }
        

    }
}
