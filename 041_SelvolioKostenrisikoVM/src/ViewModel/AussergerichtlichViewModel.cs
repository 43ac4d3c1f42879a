/*
 * Holds an AussergerichtlicheKostenDaten object and exposes five fixed caption strings for its
 * cost rows, set once by the constructor. Each setter skips equal values and otherwise raises
 * PropertyChanged with the property's name. The captions depend on no data, stage or style, and
 * nothing in the class rewrites them after construction.
 */
namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    using System.ComponentModel;
    using Selvolio.Kostenrisiko.Data;

    /// <summary>
    /// Represents an aussergerichtlich view model.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class AussergerichtlichViewModel : global::System.ComponentModel.INotifyPropertyChanged
    {
        /// <summary>
        /// Data object kept for binding; nothing in this class reads it or subscribes to its
        /// events.
        /// </summary>
        private AussergerichtlicheKostenDaten _aussergerichtlich;
        private string _lbGeschaeftsgebuehr;
        private string _lbEinigungsgebuehr;
        private string _lbAuslagenpauschale;
        private string _lbUmsatzsteuer;
        private string _lbSumme;
        /// <summary>
        /// Gets or sets the aussergerichtlich.
        /// </summary>
        public AussergerichtlicheKostenDaten Aussergerichtlich
        {
            get 
            {
                return _aussergerichtlich;
            }
            set 
            {
                // Reassigning an equal object returns here and raises no event.
                if (object.Equals(_aussergerichtlich, value))
                {
                    return;
                }
                _aussergerichtlich = value;
                NotifyPropertyChanged("Aussergerichtlich");
            }
        }
        /// <summary>
        /// Written only by UpdateLabelTexts during construction; a value assigned from outside
        /// stays, since nothing rewrites it later.
        /// </summary>
        public string LbGeschaeftsgebuehr
        {
            get
            {
                return _lbGeschaeftsgebuehr;
            }
            set
            {
                if (object.Equals(_lbGeschaeftsgebuehr, value))
                {
                    return;
                }
                _lbGeschaeftsgebuehr = value;
                NotifyPropertyChanged("LbGeschaeftsgebuehr");
            }
        }
        public string LbEinigungsgebuehr
        {
            get
            {
                return _lbEinigungsgebuehr;
            }
            set
            {
                if (object.Equals(_lbEinigungsgebuehr, value))
                {
                    return;
                }
                _lbEinigungsgebuehr = value;
                NotifyPropertyChanged("LbEinigungsgebuehr");
            }
        }
        public string LbAuslagenpauschale
        {
            get
            {
                return _lbAuslagenpauschale;
            }
            set
            {
                if (object.Equals(_lbAuslagenpauschale, value))
                {
                    return;
                }
                _lbAuslagenpauschale = value;
                NotifyPropertyChanged("LbAuslagenpauschale");
            }
        }
        public string LbUmsatzsteuer
        {
            get
            {
                return _lbUmsatzsteuer;
            }
            set
            {
                if (object.Equals(_lbUmsatzsteuer, value))
                {
                    return;
                }
                _lbUmsatzsteuer = value;
                NotifyPropertyChanged("LbUmsatzsteuer");
            }
        }
        public string LbSumme
        {
            get
            {
                return _lbSumme;
            }
            set
            {
                if (object.Equals(_lbSumme, value))
                {
                    return;
                }
                _lbSumme = value;
                NotifyPropertyChanged("LbSumme");
            }
        }
        /// <summary>
        /// Represents the notifier of changed object properties.
        /// </summary>
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Setters pass their names explicitly; with no subscribers the invoke does nothing.
        /// </summary>
        private void NotifyPropertyChanged([global::System.Runtime.CompilerServices.CallerMemberNameAttribute()]string name = "")
        {
            this.PropertyChanged?.Invoke(this, new global::System.ComponentModel.PropertyChangedEventArgs(name));
        }

        /// <summary>
        /// A null argument throws ArgumentNullException before any caption is set.
        /// </summary>
        public AussergerichtlichViewModel(AussergerichtlicheKostenDaten aussergerichtlich)
        {
            // Validation of constructor parameters
            Aussergerichtlich = aussergerichtlich ?? throw new System.ArgumentNullException(nameof(aussergerichtlich));
            // Runs once; no outside handler can be attached during construction, so the five
            // change events it raises reach nobody.
            UpdateLabelTexts();
        }

        /// <summary>
        /// These citations use ordinary spaces, unlike the Anwaltskosten captions, so a view may
        /// wrap inside them; the interpolated strings have no placeholders and behave as plain
        /// literals.
        /// </summary>
        private void UpdateLabelTexts()
        {
            LbGeschaeftsgebuehr = $"Geschäftsgebühr 2300 VV RVG";
            LbEinigungsgebuehr = $"Einigungsgebühr 1000 VV RVG";
            LbAuslagenpauschale = $"Auslagenpauschale 7002 VV RVG";
            LbUmsatzsteuer = $"Umsatzsteuer 7008 VV RVG";
            LbSumme = $"Summe außergerichtlich";
        }
    }
}
