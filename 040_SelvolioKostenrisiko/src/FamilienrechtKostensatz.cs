/*
 * Supplies the rate set for FamilienrechtKostensatz by overriding only InitializeParameters. It
 * does not override UpdateMitGegnerAnwaltskosten, so the first instance is not forced to false the
 * way ArbeitsrechtKostensatz forces it.
 */
namespace Selvolio.Kostenrisiko
{
    public class FamilienrechtKostensatz : Kostensatz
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
            // At 2.3 the third instance is set above the second's 1.6, unlike
            // ArbeitsrechtKostensatz, which uses 1.6 for both.
            _basisQuoteGebuerhenDritteInstanz = 2.3M;
            _stepGebuerhenQuote = 0.3M;
            _maxQuotenerhoehung = 2.0M;

            _quoteGerichtskostenErste = 2.0M;
            // This is 3.0, where ArbeitsrechtKostensatz uses 3.2.
            _quoteGerichtskostenZweite = 3.0M;
            _quoteGerichtskostenDritte = 4.0M;

            // These rates climb from 0.5 to 1.0 to 4.0 over the instances, and the third equals
            // _quoteGerichtskostenDritte.
            _quoteGerichtskostenEinigungErste = 0.5M;
            _quoteGerichtskostenEinigungZweite = 1.0M;
            _quoteGerichtskostenEinigungDritte = 4.0M;
            _quoteGerichtskostenAnteilVergleichsmehrwertbetrag = 0.25M;

            _quoteTerminsgebuehrErsteZweite = 1.2M;
            _quoteTerminsgebuehrDritte = 1.5M;

            _quoteEinigungsgebuehrErste = 1.0M;
            _quoteEinigungsgebuehrZweiteDritte = 1.3M;
        }
    }
}
