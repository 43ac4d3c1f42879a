/*
 * Holds the KostensatzDaten of one cost sheet, a flag for percentage quotas and seven fixed column
 * captions. Every property is change-checked and raises PropertyChanged with its own name. The
 * constructor rejects null data, stores it and then fills the captions with German texts: the
 * quota column, then plaintiff and opponent for the first, second and third instance.
 */
namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    using Selvolio.Kostenrisiko.Data;
    using Selvolio.Kostenrisiko.VM.Interface;
    using System;

    /// <summary>
    /// View model of the quota table window: the cost sheet's data (its Quotentabelle is kept up to date by
    /// the calculation) with the column captions.
    /// </summary>
    public class QuotentabelleViewModel : System.ComponentModel.INotifyPropertyChanged
    {
        private readonly IErrorHandler _errorHandler;
        private Selvolio.Kostenrisiko.Data.KostensatzDaten _kostensatzDaten;
        /// <summary>
        /// Starts as false, because no code here sets it on construction.
        /// </summary>
        private bool _showProzentualeQuotelung;
        private string _lbQuote;
        private string _lbErsteInstanzKlaeger;
        private string _lbErsteInstanzGegner;
        private string _lbZweiteInstanzKlaeger;
        private string _lbZweiteInstanzGegner;
        private string _lbDritteInstanzKlaeger;
        private string _lbDritteInstanzGegner;

        /// <summary>
        /// Setting different data raises PropertyChanged for KostensatzDaten, so bindings that
        /// reach into the data read it again.
        /// </summary>
        public Selvolio.Kostenrisiko.Data.KostensatzDaten KostensatzDaten
        {
            get
            {
                return _kostensatzDaten;
            }

            set
            {
                // If the same data is set again, the setter returns here and no event is raised.
                if (object.Equals(_kostensatzDaten, value))
                {
                    return;
                }

                _kostensatzDaten = value;
                NotifyPropertyChanged();
            }
        }

        public bool ShowProzentualeQuotelung
        {
            get
            {
                return _showProzentualeQuotelung;
            }

            set
            {
                // The flag keeps its value and raises nothing when it is set to the value it
                // already has.
                if (object.Equals(_showProzentualeQuotelung, value))
                {
                    return;
                }

                _showProzentualeQuotelung = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// Caption of the quota column, set to "Quote" by InitLabelTexts.
        /// </summary>
        public string LbQuote
        {
            get
            {
                return _lbQuote;
            }

            set
            {
                if (object.Equals(_lbQuote, value))
                {
                    return;
                }

                _lbQuote = value;
                NotifyPropertyChanged();
            }
        }

        /// <summary>
        /// The six instance captions come in plaintiff and opponent pairs for instances one to
        /// three, each with its own change check.
        /// </summary>
        public string LbErsteInstanzKlaeger
        {
            get
            {
                return _lbErsteInstanzKlaeger;
            }

            set
            {
                if (object.Equals(_lbErsteInstanzKlaeger, value))
                {
                    return;
                }

                _lbErsteInstanzKlaeger = value;
                NotifyPropertyChanged();
            }
        }

        public string LbErsteInstanzGegner
        {
            get
            {
                return _lbErsteInstanzGegner;
            }

            set
            {
                if (object.Equals(_lbErsteInstanzGegner, value))
                {
                    return;
                }

                _lbErsteInstanzGegner = value;
                NotifyPropertyChanged();
            }
        }

        public string LbZweiteInstanzKlaeger
        {
            get
            {
                return _lbZweiteInstanzKlaeger;
            }

            set
            {
                if (object.Equals(_lbZweiteInstanzKlaeger, value))
                {
                    return;
                }

                _lbZweiteInstanzKlaeger = value;
                NotifyPropertyChanged();
            }
        }

        public string LbZweiteInstanzGegner
        {
            get
            {
                return _lbZweiteInstanzGegner;
            }

            set
            {
                if (object.Equals(_lbZweiteInstanzGegner, value))
                {
                    return;
                }

                _lbZweiteInstanzGegner = value;
                NotifyPropertyChanged();
            }
        }

        public string LbDritteInstanzKlaeger
        {
            get
            {
                return _lbDritteInstanzKlaeger;
            }

            set
            {
                if (object.Equals(_lbDritteInstanzKlaeger, value))
                {
                    return;
                }

                _lbDritteInstanzKlaeger = value;
                NotifyPropertyChanged();
            }
        }

        public string LbDritteInstanzGegner
        {
            get
            {
                return _lbDritteInstanzGegner;
            }

            set
            {
                if (object.Equals(_lbDritteInstanzGegner, value))
                {
                    return;
                }

                _lbDritteInstanzGegner = value;
                NotifyPropertyChanged();
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// CallerMemberName supplies the property name, so each setter raises the event under its
        /// own name, for example "LbQuote".
        /// </summary>
        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberNameAttribute] string name = "")
        {
            // Inside the constructor nothing has subscribed yet, so the caption setters called
            // there notify no one.
            this.PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        public QuotentabelleViewModel(KostensatzDaten kostensatzDaten, IErrorHandler errorHandler)
        {
            // Null data throws ArgumentNullException before any caption is set; non-null data goes
            // through the setter, where the field is still null, so it is stored.
            this.KostensatzDaten = kostensatzDaten ?? throw new ArgumentNullException(nameof(kostensatzDaten));
            _errorHandler = errorHandler;

            // Runs after the data is stored; the captions are constant strings.
            InitLabelTexts();
        }

        /// <summary>
        /// Calling this again sets the same texts, so every change check returns early and no event
        /// is raised.
        /// </summary>
        private void InitLabelTexts()
        {
            this.LbQuote = "Quote";
            this.LbErsteInstanzKlaeger = "1. Instanz Kläger";
            this.LbZweiteInstanzKlaeger = "2. Instanz Kläger";
            this.LbDritteInstanzKlaeger = "3. Instanz Kläger";
            this.LbErsteInstanzGegner = "1. Instanz Gegner";
            this.LbZweiteInstanzGegner = "2. Instanz Gegner";
            this.LbDritteInstanzGegner = "3. Instanz Gegner";
        }
    }
}
