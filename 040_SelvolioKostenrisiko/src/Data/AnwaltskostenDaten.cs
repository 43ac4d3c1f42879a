using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Selvolio.Kostenrisiko.Data
{
    /// <summary>
    /// Daten für Anwaltskosten
    /// </summary>
    [GeneratedCode("ClassGeneratorForNotification", "19.9.3.0")]
    public class AnwaltskostenDaten :
         INotifyPropertyChanged,
         IBeforePropertyChanging
    {
        #region Private Members

        private bool _aktiv;
        private decimal _einfacheGebuehr;
        private decimal _einfacheGebuehrVergleichsmehrwert;
        private decimal _einfacheGebuehrGesamt;
        private decimal _quoteVerfahrensgebuehr;
        private decimal _verfahrensgebuehr;
        private decimal _quoteDifferenzVerfahrensgebuehr;
        private decimal _differenzVerfahrensgebuehr;
        private decimal _anrechenbareGebuehr;
        private decimal _quoteTerminsgebuehr;
        private decimal _terminsgebuehr;
        private decimal _quoteEinigungsgebuehr;
        private decimal _einigungsgebuehr;
        private decimal _differenzEinigungsgebuehr;
        private decimal _quoteDifferenzEinigungsgebuehr;
        private decimal _quoteZusatzgebuehr;
        private decimal _zusatzgebuehr;
        private decimal _maximaleAuslagenpauschale;
        private decimal _auslagen;
        private decimal _sonstigeKosten;
        private decimal _umsatzsteuersatz;
        private decimal _umsatzsteuer;
        private decimal _summe;

        #endregion

        #region Public properties

        /// <summary>
        /// Ob diese Kosten im Bericht dargestellt werden.
        /// </summary>
        public bool Aktiv { get => _aktiv; set { if (!Equals(_aktiv, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _aktiv = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Einfache Gebühr des eigenen Anwalts
        /// </summary>
        public decimal EinfacheGebuehr { get => _einfacheGebuehr; set { if (!Equals(_einfacheGebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _einfacheGebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Einfache Gebühr mit Vergleichsmehrwert des gegnerischen Anwalts
        /// </summary>
        public decimal EinfacheGebuehrVergleichsmehrwert { get => _einfacheGebuehrVergleichsmehrwert; set { if (!Equals(_einfacheGebuehrVergleichsmehrwert, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _einfacheGebuehrVergleichsmehrwert = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Einfache Gebühr gesamt
        /// </summary>
        public decimal EinfacheGebuehrGesamt { get => _einfacheGebuehrGesamt; set { if (!Equals(_einfacheGebuehrGesamt, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _einfacheGebuehrGesamt = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Quote der Verfahrensgebühr
        /// </summary>
        public decimal QuoteVerfahrensgebuehr { get => _quoteVerfahrensgebuehr; set { if (!Equals(_quoteVerfahrensgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _quoteVerfahrensgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Verfahrensgebühr
        /// </summary>
        public decimal Verfahrensgebuehr { get => _verfahrensgebuehr; set { if (!Equals(_verfahrensgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _verfahrensgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Quote der Differenz-Verfahrensgebühr
        /// </summary>
        public decimal QuoteDifferenzVerfahrensgebuehr { get => _quoteDifferenzVerfahrensgebuehr; set { if (!Equals(_quoteDifferenzVerfahrensgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _quoteDifferenzVerfahrensgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Differenz-Verfahrensgebühr mit Vergleichsmehrwert
        /// </summary>
        public decimal DifferenzVerfahrensgebuehr { get => _differenzVerfahrensgebuehr; set { if (!Equals(_differenzVerfahrensgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _differenzVerfahrensgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Anrechenbare Gebühr mit Vergleichsmehrwert
        /// </summary>
        public decimal AnrechenbareGebuehr { get => _anrechenbareGebuehr; set { if (!Equals(_anrechenbareGebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _anrechenbareGebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Quote der Termingebühr
        /// </summary>
        public decimal QuoteTerminsgebuehr { get => _quoteTerminsgebuehr; set { if (!Equals(_quoteTerminsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _quoteTerminsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Termingebühr
        /// </summary>
        public decimal Terminsgebuehr { get => _terminsgebuehr; set { if (!Equals(_terminsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _terminsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Quote der Einigungsgebühr
        /// </summary>
        public decimal QuoteEinigungsgebuehr { get => _quoteEinigungsgebuehr; set { if (!Equals(_quoteEinigungsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _quoteEinigungsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Einigungsgebühr
        /// </summary>
        public decimal Einigungsgebuehr { get => _einigungsgebuehr; set { if (!Equals(_einigungsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _einigungsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Differenz-Einigungsgebühr
        /// </summary>
        public decimal DifferenzEinigungsgebuehr { get => _differenzEinigungsgebuehr; set { if (!Equals(_differenzEinigungsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _differenzEinigungsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Quote der Differenz-Einigungsgebühr
        /// </summary>
        public decimal QuoteDifferenzEinigungsgebuehr { get => _quoteDifferenzEinigungsgebuehr; set { if (!Equals(_quoteDifferenzEinigungsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _quoteDifferenzEinigungsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Quote der Zusatzgebühr
        /// </summary>
        public decimal QuoteZusatzgebuehr { get => _quoteZusatzgebuehr; set { if (!Equals(_quoteZusatzgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _quoteZusatzgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Zusatzgebühr
        /// </summary>
        public decimal Zusatzgebuehr { get => _zusatzgebuehr; set { if (!Equals(_zusatzgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _zusatzgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Maximale Auslagenpauschale (20 EUR bzw. 5% bei Umsatzsteuersatz nicht abziehbar)
        /// </summary>
        public decimal MaximaleAuslagenpauschale { get => _maximaleAuslagenpauschale; set { if (!Equals(_maximaleAuslagenpauschale, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _maximaleAuslagenpauschale = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Auslagen gemäß Antrag
        /// </summary>
        public decimal Auslagen { get => _auslagen; set { if (!Equals(_auslagen, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _auslagen = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Sonstige Kosten
        /// </summary>
        public decimal SonstigeKosten { get => _sonstigeKosten; set { if (!Equals(_sonstigeKosten, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _sonstigeKosten = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Umsatzsteuersatz
        /// </summary>
        public decimal Umsatzsteuersatz { get => _umsatzsteuersatz; set { if (!Equals(_umsatzsteuersatz, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _umsatzsteuersatz = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Umsatzsteuer
        /// </summary>
        public decimal Umsatzsteuer { get => _umsatzsteuer; set { if (!Equals(_umsatzsteuer, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _umsatzsteuer = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Summe
        /// </summary>
        public decimal Summe { get => _summe; set { if (!Equals(_summe, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _summe = value; NotifyPropertyChanged(); } } }
        #endregion

        #region PropertyChanged stuff

        /// <summary>Event raised when a property has changed</summary>
        public event PropertyChangedEventHandler? PropertyChanged;

        /// <summary>Raise a PropertyChanged event</summary>
        [GeneratedCode("ClassGeneratorForNotification", "19.9.3.0")]
        private void NotifyPropertyChanged([CallerMemberName] string name = "") => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        #endregion

        #region BeforePropertyChanging stuff

        /// <summary>Event raised when a property is about to be changed</summary>
        public event System.EventHandler<BeforePropertyChangingEventArgs> BeforePropertyChanging;

        [GeneratedCode("ClassGeneratorForNotification", "19.9.3.0")]
        private bool OnBeforePropertyChangingWasCanceled(object? newValue, [CallerMemberName] string name = "")
        {
            var e = new BeforePropertyChangingEventArgs(name, newValue);
            BeforePropertyChanging?.Invoke(this, e);
            return e.Cancel;
        }
        #endregion
    }
}
