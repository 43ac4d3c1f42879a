/*
 * Gives the Kostensatz base class a concrete parameter set by overriding InitializeParameters and
 * assigning fixed literal rates, caps and factors to its inherited protected fields.
 */
using Selvolio.Kostenrisiko;
using System.Security.Cryptography.X509Certificates;

namespace Selvolio.Kostenrisiko
{
    public class ZivilrechtKostensatz : Kostensatz
    {
        /// <summary>
        /// Only constants are assigned and no inputs are read, so every instance ends up with the
        /// same values.
        /// </summary>
        protected override void InitializeParameters()
        {
            _basisQuoteGebuerhenAussergerichtlich = 1.3m;
            _maxQuoteGebuerhenAussergerichtlich = 4.5m;
            _quoteEinigungsgebuehrAussergerichtlich = 1.5m;
            _maxAuslagenAussergerichtlich = 20;
            _gebuehrenanteilAuslagenAussergerichtlich = 0.2m;
            _basisQuoteDifferenzVerfahrensgebuehr = 0.8m;
            _factorAnrechnung = 0.5m;
            _maxQuoteAnrechnung = 0.75m;
            _quoteZusatzgebuehr = 0.3m;
            _quoteDifferenzEinigungsgebuehr = 1.5m;
            _quoteObergrenzeDifferenzEinigungsgebuehr = 1.5m;
            _gebuehrenanteilAuslagen = 0.2m;
            _maxAuslagen = 20;
            // The basis quotes for the Erste, Zweite and Dritte Instanz rise as 1.3, 1.6 and 2.3.
            _basisQuoteGebuerhenErsteInstanz = 1.3m;
            _basisQuoteGebuerhenZweiteInstanz = 1.6m;
            _basisQuoteGebuerhenDritteInstanz = 2.3m;
            _stepGebuerhenQuote = 0.3m;
            _maxQuotenerhoehung = 2.0m;
            // The Gerichtskosten quotes step up by 1.0 per instance (3.0, 4.0, 5.0), and the
            // Einigung variants follow the same pattern (1.0, 2.0, 3.0).
            _quoteGerichtskostenErste = 3.0m;
            _quoteGerichtskostenZweite = 4.0m;
            _quoteGerichtskostenDritte = 5.0m;
            _quoteGerichtskostenEinigungErste = 1.0m;
            _quoteGerichtskostenEinigungZweite = 2.0m;
            _quoteGerichtskostenEinigungDritte = 3.0m;
            _quoteGerichtskostenAnteilVergleichsmehrwertbetrag = 0.25m;
            _quoteTerminsgebuehrErsteZweite = 1.2m;
            _quoteTerminsgebuehrDritte = 1.5m;
            _quoteEinigungsgebuehrErste = 1.0m;
            _quoteEinigungsgebuehrZweiteDritte = 1.3m;
        }
    }
}
