using Selvolio.Fees.Common.Gebuehren;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace Selvolio.Kostenrisiko.Data
{
    /// <summary>
    /// RA-Kostenrisiko - Basisdatenklasse
    /// </summary>
    [GeneratedCode("ClassGeneratorForNotification", "19.9.3.0")]
    public class BasisDaten :
         INotifyPropertyChanged,
         IBeforePropertyChanging
    {
        #region Private Members

        private decimal _streitwert;
        private int _anzahlMandanten = 1;
        private int _anzahlGegner = 1;
        private int _anzahlGegnerischeRA = 1;
        private RaGebuehrengrundlage _grundlage;
        private Gerichtskostengrundlage _gerichtskostenBasis;
        private decimal _umsatzsteuersatz;
        private bool _mitEinigung;
        private bool _mitAussergerichtlichenKosten;
        private bool _mitErsterInstanz;
        private bool _mitZweiterInstanz;
        private bool _mitDritterInstanz;
        private bool _mitGerichtlicherVertretung;
        private bool _mitEigenenAnwaltskosten;
        private bool _mitGegnerAnwaltskosten;

        #endregion

        #region Public properties

        /// <summary>
        /// Streitwert der Instanz
        /// </summary>
        public decimal Streitwert { get => _streitwert; set { if (!Equals(_streitwert, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _streitwert = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Anzahl der Mandaten
        /// </summary>
        public int AnzahlMandanten { get => _anzahlMandanten; set { if (!Equals(_anzahlMandanten, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _anzahlMandanten = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Anzahl der Gegner
        /// </summary>
        public int AnzahlGegner { get => _anzahlGegner; set { if (!Equals(_anzahlGegner, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _anzahlGegner = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Anzahl der gegnerischen Rechtsanwalte
        /// </summary>
        public int AnzahlGegnerischeRA { get => _anzahlGegnerischeRA; set { if (!Equals(_anzahlGegnerischeRA, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _anzahlGegnerischeRA = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Rechtsanwaltskostengrundlge (RVG, ZPO etc)
        /// </summary>
        public RaGebuehrengrundlage Grundlage { get => _grundlage; set { if (!Equals(_grundlage, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _grundlage = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Gerichtskostengrundlage (GKG, FamGKG, GNotKG etc)
        /// </summary>
        public Gerichtskostengrundlage GerichtskostenBasis { get => _gerichtskostenBasis; set { if (!Equals(_gerichtskostenBasis, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _gerichtskostenBasis = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Umsatzsteuersatz
        /// </summary>
        public decimal Umsatzsteuersatz { get => _umsatzsteuersatz; set { if (!Equals(_umsatzsteuersatz, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _umsatzsteuersatz = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit Einigung?
        /// </summary>
        public bool MitEinigung { get => _mitEinigung; set { if (!Equals(_mitEinigung, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitEinigung = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit außergerichtlichen Kosten?
        /// </summary>
        public bool MitAussergerichtlichenKosten { get => _mitAussergerichtlichenKosten; set { if (!Equals(_mitAussergerichtlichenKosten, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitAussergerichtlichenKosten = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit 1. Instanz?
        /// </summary>
        public bool MitErsterInstanz { get => _mitErsterInstanz; set { if (!Equals(_mitErsterInstanz, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitErsterInstanz = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit 2. Instanz?
        /// </summary>
        public bool MitZweiterInstanz { get => _mitZweiterInstanz; set { if (!Equals(_mitZweiterInstanz, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitZweiterInstanz = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit 3. Instanz?
        /// </summary>
        public bool MitDritterInstanz { get => _mitDritterInstanz; set { if (!Equals(_mitDritterInstanz, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitDritterInstanz = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit gerichtlicher Vertretung?
        /// </summary>
        public bool MitGerichtlicherVertretung { get => _mitGerichtlicherVertretung; set { if (!Equals(_mitGerichtlicherVertretung, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitGerichtlicherVertretung = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit eigenen Anwaltskosten (nur relevant bei Kostenbeteiligung; muss auch unter Anwaltskosten aktiviert werden)
        /// </summary>
        public bool MitEigenenAnwaltskosten { get => _mitEigenenAnwaltskosten; set { if (!Equals(_mitEigenenAnwaltskosten, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitEigenenAnwaltskosten = value; NotifyPropertyChanged(); } } }

        /// <summary>
        /// Mit gegnerischen Anwaltskosten (dann muss die Kostenbeteilung abgeschaltet sein!).
        /// </summary>
        public bool MitGegnerAnwaltskosten { get => _mitGegnerAnwaltskosten; set { if (!Equals(_mitGegnerAnwaltskosten, value)) { if (OnBeforePropertyChangingWasCanceled(value)) { return; } _mitGegnerAnwaltskosten = value; NotifyPropertyChanged(); } } }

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
