namespace Selvolio.Kostenrisiko.Data
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.5.6.0")]
    public abstract class KostensatzParameter
    {
        private decimal _basisQuoteGebuerhenAussergerichtlich;
        
        private decimal _maxQuoteGebuerhenAussergerichtlich;
        
        private decimal _quoteEinigungsgebuehrAussergerichtlich;
        
        private decimal _maxAuslagenAussergerichtlich;
        
        private decimal _gebuehrenanteilAuslagenAussergerichtlich;
        
        private decimal _basisQuoteDifferenzVerfahrensgebuehr;
        
        private decimal _factorAnrechnung;
        
        private decimal _maxQuoteAnrechnung;
        
        private decimal _quoteZusatzgebuehr;
        
        private decimal _quoteDifferenzEinigungsgebuehr;
        
        private decimal _quoteObergrenzeDifferenzEinigungsgebuehr;
        
        private decimal _gebuehrenanteilAuslagen;
        
        private decimal _maxAuslagen;
        
        private decimal _basisQuoteGebuerhenErsteInstanz;
        
        private decimal _basisQuoteGebuerhenZweiteInstanz;
        
        private decimal _basisQuoteGebuerhenDritteInstanz;
        
        private decimal _stepGebuerhenQuote;
        
        private decimal _maxQuotenerhoehung;
        
        private decimal _quoteGerichtskostenErste;
        
        private decimal _quoteGerichtskostenZweite;
        
        private decimal _quoteGerichtskostenDritte;
        
        private decimal _quoteGerichtskostenEinigungErste;
        
        private decimal _quoteGerichtskostenEinigungZweite;
        
        private decimal _quoteGerichtskostenEinigungDritte;
        
        private decimal _quoteGerichtskostenAnteilVergleichsmehrwertbetrag;
        
        private decimal _quoteTerminsgebuehrErsteZweite;
        
        private decimal _quoteTerminsgebuehrDritte;
        
        private decimal _quoteEinigungsgebuehrErste;
        
        private decimal _quoteEinigungsgebuehrZweiteDritte;
        
        public KostensatzParameter()
        {
            InitializeParameters();
        }
        
        public decimal BasisQuoteGebuerhenAussergerichtlich
        {
            get
            {
                return this._basisQuoteGebuerhenAussergerichtlich;
            }
            protected set
            {
                this._basisQuoteGebuerhenAussergerichtlich = value;
            }
        }
        
        public decimal MaxQuoteGebuerhenAussergerichtlich
        {
            get
            {
                return this._maxQuoteGebuerhenAussergerichtlich;
            }
            protected set
            {
                this._maxQuoteGebuerhenAussergerichtlich = value;
            }
        }
        
        public decimal QuoteEinigungsgebuehrAussergerichtlich
        {
            get
            {
                return this._quoteEinigungsgebuehrAussergerichtlich;
            }
            protected set
            {
                this._quoteEinigungsgebuehrAussergerichtlich = value;
            }
        }
        
        public decimal MaxAuslagenAussergerichtlich
        {
            get
            {
                return this._maxAuslagenAussergerichtlich;
            }
            protected set
            {
                this._maxAuslagenAussergerichtlich = value;
            }
        }
        
        public decimal GebuehrenanteilAuslagenAussergerichtlich
        {
            get
            {
                return this._gebuehrenanteilAuslagenAussergerichtlich;
            }
            protected set
            {
                this._gebuehrenanteilAuslagenAussergerichtlich = value;
            }
        }
        
        public decimal BasisQuoteDifferenzVerfahrensgebuehr
        {
            get
            {
                return this._basisQuoteDifferenzVerfahrensgebuehr;
            }
            protected set
            {
                this._basisQuoteDifferenzVerfahrensgebuehr = value;
            }
        }
        
        public decimal FactorAnrechnung
        {
            get
            {
                return this._factorAnrechnung;
            }
            protected set
            {
                this._factorAnrechnung = value;
            }
        }
        
        public decimal MaxQuoteAnrechnung
        {
            get
            {
                return this._maxQuoteAnrechnung;
            }
            protected set
            {
                this._maxQuoteAnrechnung = value;
            }
        }
        
        public decimal QuoteZusatzgebuehr
        {
            get
            {
                return this._quoteZusatzgebuehr;
            }
            protected set
            {
                this._quoteZusatzgebuehr = value;
            }
        }
        
        public decimal QuoteDifferenzEinigungsgebuehr
        {
            get
            {
                return this._quoteDifferenzEinigungsgebuehr;
            }
            protected set
            {
                this._quoteDifferenzEinigungsgebuehr = value;
            }
        }
        
        public decimal QuoteObergrenzeDifferenzEinigungsgebuehr
        {
            get
            {
                return this._quoteObergrenzeDifferenzEinigungsgebuehr;
            }
            protected set
            {
                this._quoteObergrenzeDifferenzEinigungsgebuehr = value;
            }
        }
        
        public decimal GebuehrenanteilAuslagen
        {
            get
            {
                return this._gebuehrenanteilAuslagen;
            }
            protected set
            {
                this._gebuehrenanteilAuslagen = value;
            }
        }
        
        public decimal MaxAuslagen
        {
            get
            {
                return this._maxAuslagen;
            }
            protected set
            {
                this._maxAuslagen = value;
            }
        }
        
        public decimal BasisQuoteGebuerhenErsteInstanz
        {
            get
            {
                return this._basisQuoteGebuerhenErsteInstanz;
            }
            protected set
            {
                this._basisQuoteGebuerhenErsteInstanz = value;
            }
        }
        
        public decimal BasisQuoteGebuerhenZweiteInstanz
        {
            get
            {
                return this._basisQuoteGebuerhenZweiteInstanz;
            }
            protected set
            {
                this._basisQuoteGebuerhenZweiteInstanz = value;
            }
        }
        
        public decimal BasisQuoteGebuerhenDritteInstanz
        {
            get
            {
                return this._basisQuoteGebuerhenDritteInstanz;
            }
            protected set
            {
                this._basisQuoteGebuerhenDritteInstanz = value;
            }
        }
        
        public decimal StepGebuerhenQuote
        {
            get
            {
                return this._stepGebuerhenQuote;
            }
            protected set
            {
                this._stepGebuerhenQuote = value;
            }
        }
        
        public decimal MaxQuotenerhoehung
        {
            get
            {
                return this._maxQuotenerhoehung;
            }
            protected set
            {
                this._maxQuotenerhoehung = value;
            }
        }
        
        public decimal QuoteGerichtskostenErste
        {
            get
            {
                return this._quoteGerichtskostenErste;
            }
            protected set
            {
                this._quoteGerichtskostenErste = value;
            }
        }
        
        public decimal QuoteGerichtskostenZweite
        {
            get
            {
                return this._quoteGerichtskostenZweite;
            }
            protected set
            {
                this._quoteGerichtskostenZweite = value;
            }
        }
        
        public decimal QuoteGerichtskostenDritte
        {
            get
            {
                return this._quoteGerichtskostenDritte;
            }
            protected set
            {
                this._quoteGerichtskostenDritte = value;
            }
        }
        
        public decimal QuoteGerichtskostenEinigungErste
        {
            get
            {
                return this._quoteGerichtskostenEinigungErste;
            }
            protected set
            {
                this._quoteGerichtskostenEinigungErste = value;
            }
        }
        
        public decimal QuoteGerichtskostenEinigungZweite
        {
            get
            {
                return this._quoteGerichtskostenEinigungZweite;
            }
            protected set
            {
                this._quoteGerichtskostenEinigungZweite = value;
            }
        }
        
        public decimal QuoteGerichtskostenEinigungDritte
        {
            get
            {
                return this._quoteGerichtskostenEinigungDritte;
            }
            protected set
            {
                this._quoteGerichtskostenEinigungDritte = value;
            }
        }
        
        public decimal QuoteGerichtskostenAnteilVergleichsmehrwertbetrag
        {
            get
            {
                return this._quoteGerichtskostenAnteilVergleichsmehrwertbetrag;
            }
            protected set
            {
                this._quoteGerichtskostenAnteilVergleichsmehrwertbetrag = value;
            }
        }
        
        public decimal QuoteTerminsgebuehrErsteZweite
        {
            get
            {
                return this._quoteTerminsgebuehrErsteZweite;
            }
            protected set
            {
                this._quoteTerminsgebuehrErsteZweite = value;
            }
        }
        
        public decimal QuoteTerminsgebuehrDritte
        {
            get
            {
                return this._quoteTerminsgebuehrDritte;
            }
            protected set
            {
                this._quoteTerminsgebuehrDritte = value;
            }
        }
        
        public decimal QuoteEinigungsgebuehrErste
        {
            get
            {
                return this._quoteEinigungsgebuehrErste;
            }
            protected set
            {
                this._quoteEinigungsgebuehrErste = value;
            }
        }
        
        public decimal QuoteEinigungsgebuehrZweiteDritte
        {
            get
            {
                return this._quoteEinigungsgebuehrZweiteDritte;
            }
            protected set
            {
                this._quoteEinigungsgebuehrZweiteDritte = value;
            }
        }
        
        public abstract void InitializeParameters();
    }
}
