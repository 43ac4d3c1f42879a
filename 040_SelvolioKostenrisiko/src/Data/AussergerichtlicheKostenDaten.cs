using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Selvolio.Kostenrisiko.Data
{
    /// <summary>
    /// Außergerichtliche Kosten
    /// </summary>
    [GeneratedCode("ClassGeneratorForNotification", "19.9.3.0")]
    public class AussergerichtlicheKostenDaten :
         INotifyPropertyChanged,
         IBeforePropertyChanging
    {
        #region Private Members

        private bool _aktiv;
        private decimal _einfacheGebuehr;
        private decimal _quoteGeschaeftsgebuehr;
        private decimal _geschaeftsgebuehr;
        private bool _mitEinigungsgebuehr;
        private decimal _einigungsgebuehr;
        private decimal _auslagen;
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
        /// Einfache Gebühr
        /// </summary>
        public decimal EinfacheGebuehr { get => _einfacheGebuehr; set { if (!Equals(_einfacheGebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _einfacheGebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Quote der Geschäftsgebühr
        /// </summary>
        public decimal QuoteGeschaeftsgebuehr { get => _quoteGeschaeftsgebuehr; set { if (!Equals(_quoteGeschaeftsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _quoteGeschaeftsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Geschäftsgebühr
        /// </summary>
        public decimal Geschaeftsgebuehr { get => _geschaeftsgebuehr; set { if (!Equals(_geschaeftsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _geschaeftsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit Einigung?
        /// </summary>
        public bool MitEinigungsgebuehr { get => _mitEinigungsgebuehr; set { if (!Equals(_mitEinigungsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitEinigungsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Einigungsgebühr
        /// </summary>
        public decimal Einigungsgebuehr { get => _einigungsgebuehr; set { if (!Equals(_einigungsgebuehr, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _einigungsgebuehr = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Auslagen gemäß Antrag
        /// </summary>
        public decimal Auslagen { get => _auslagen; set { if (!Equals(_auslagen, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _auslagen = value; NotifyPropertyChanged(); } } }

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
