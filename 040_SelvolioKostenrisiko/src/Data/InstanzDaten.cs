using System;
using Selvolio.Kostenrisiko.Data;

namespace Selvolio.Kostenrisiko.Data
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class InstanzDaten : System.ComponentModel.INotifyPropertyChanged, IBeforePropertyChanging
    {
        private AnwaltskostenDaten _vertretung = new AnwaltskostenDaten();

        private AnwaltskostenDaten _gegner = new AnwaltskostenDaten();


        private bool _aktiv;

        private bool _mitPkh;

        private decimal _streitwert;

        private decimal _vergleichsmehrwertbetrag;

        private decimal _einfacheGebuehr;

        private decimal _einfacheGebuehrVergleichsmehrwert;

        private decimal _einfacheGebuehrGesamt;

        private decimal _einfacheGerichtskostenGebuehr;

        private decimal _summeVorherigerInstanzen;

        private decimal _kumulierteSumme;

        private decimal _quoteGerichtskosten;

        private decimal _gerichtskosten;

        private bool _mitEinigungsgebuehr;

        private bool _mitZusatzgebuehr;

        private bool _mitEigenenAnwaltskosten;

        private bool _mitGegnerAnwaltskosten;

        private decimal _weitereKosten;

        private decimal _summe;

        public bool Aktiv
        {
            get
            {
                return this._aktiv;
            }
            set
            {
                if (object.Equals(this._aktiv, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Aktiv"))
                {
                    return;
                }
                _aktiv = value;
                this.NotifyPropertyChanged("Aktiv");
            }
        }

        public bool MitPkh
        {
            get
            {
                return this._mitPkh;
            }
            set
            {
                if (object.Equals(this._mitPkh, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "MitPkh"))
                {
                    return;
                }
                _mitPkh = value;
                this.NotifyPropertyChanged("MitPkh");
            }
        }
        
        public decimal Streitwert
        {
            get
            {
                return this._streitwert;
            }
            set
            {
                if (object.Equals(this._streitwert, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Streitwert"))
                {
                    return;
                }
                _streitwert = value;
                this.NotifyPropertyChanged("Streitwert");
            }
        }
        
        public decimal Vergleichsmehrwertbetrag
        {
            get
            {
                return this._vergleichsmehrwertbetrag;
            }
            set
            {
                if (object.Equals(this._vergleichsmehrwertbetrag, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Vergleichsmehrwertbetrag"))
                {
                    return;
                }
                _vergleichsmehrwertbetrag = value;
                this.NotifyPropertyChanged("Vergleichsmehrwertbetrag");
            }
        }
        
        public decimal EinfacheGebuehr
        {
            get
            {
                return this._einfacheGebuehr;
            }
            set
            {
                if (object.Equals(this._einfacheGebuehr, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "EinfacheGebuehr"))
                {
                    return;
                }
                _einfacheGebuehr = value;
                this.NotifyPropertyChanged("EinfacheGebuehr");
            }
        }
        
        public decimal EinfacheGebuehrVergleichsmehrwert
        {
            get
            {
                return this._einfacheGebuehrVergleichsmehrwert;
            }
            set
            {
                if (object.Equals(this._einfacheGebuehrVergleichsmehrwert, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "EinfacheGebuehrVergleichsmehrwert"))
                {
                    return;
                }
                _einfacheGebuehrVergleichsmehrwert = value;
                this.NotifyPropertyChanged("EinfacheGebuehrVergleichsmehrwert");
            }
        }
        
        public decimal EinfacheGebuehrGesamt
        {
            get
            {
                return this._einfacheGebuehrGesamt;
            }
            set
            {
                if (object.Equals(this._einfacheGebuehrGesamt, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "EinfacheGebuehrGesamt"))
                {
                    return;
                }
                _einfacheGebuehrGesamt = value;
                this.NotifyPropertyChanged("EinfacheGebuehrGesamt");
            }
        }
        
        public decimal EinfacheGerichtskostenGebuehr
        {
            get
            {
                return this._einfacheGerichtskostenGebuehr;
            }
            set
            {
                if (object.Equals(this._einfacheGerichtskostenGebuehr, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "EinfacheGerichtskostenGebuehr"))
                {
                    return;
                }
                _einfacheGerichtskostenGebuehr = value;
                this.NotifyPropertyChanged("EinfacheGerichtskostenGebuehr");
            }
        }
        
        public decimal SummeVorherigerInstanzen
        {
            get
            {
                return this._summeVorherigerInstanzen;
            }
            set
            {
                if (object.Equals(this._summeVorherigerInstanzen, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "SummeVorherigerInstanzen"))
                {
                    return;
                }
                _summeVorherigerInstanzen = value;
                this.NotifyPropertyChanged("SummeVorherigerInstanzen");
            }
        }
        
        public decimal KumulierteSumme
        {
            get
            {
                return this._kumulierteSumme;
            }
            set
            {
                if (object.Equals(this._kumulierteSumme, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "KumulierteSumme"))
                {
                    return;
                }
                _kumulierteSumme = value;
                this.NotifyPropertyChanged("KumulierteSumme");
            }
        }
        
        public decimal QuoteGerichtskosten
        {
            get
            {
                return this._quoteGerichtskosten;
            }
            set
            {
                if (object.Equals(this._quoteGerichtskosten, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "QuoteGerichtskosten"))
                {
                    return;
                }
                _quoteGerichtskosten = value;
                this.NotifyPropertyChanged("QuoteGerichtskosten");
            }
        }
        
        public decimal Gerichtskosten
        {
            get
            {
                return this._gerichtskosten;
            }
            set
            {
                if (object.Equals(this._gerichtskosten, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Gerichtskosten"))
                {
                    return;
                }
                _gerichtskosten = value;
                this.NotifyPropertyChanged("Gerichtskosten");
            }
        }
        
        public bool MitEinigungsgebuehr
        {
            get
            {
                return this._mitEinigungsgebuehr;
            }
            set
            {
                if (object.Equals(this._mitEinigungsgebuehr, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "MitEinigungsgebuehr"))
                {
                    return;
                }
                _mitEinigungsgebuehr = value;
                this.NotifyPropertyChanged("MitEinigungsgebuehr");
            }
        }
        
        public bool MitZusatzgebuehr
        {
            get
            {
                return this._mitZusatzgebuehr;
            }
            set
            {
                if (object.Equals(this._mitZusatzgebuehr, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "MitZusatzgebuehr"))
                {
                    return;
                }
                _mitZusatzgebuehr = value;
                this.NotifyPropertyChanged("MitZusatzgebuehr");
            }
        }
        
        public bool MitEigenenAnwaltskosten
        {
            get
            {
                return this._mitEigenenAnwaltskosten;
            }
            set
            {
                if (object.Equals(this._mitEigenenAnwaltskosten, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "MitEigenenAnwaltskosten"))
                {
                    return;
                }
                _mitEigenenAnwaltskosten = value;
                this.NotifyPropertyChanged("MitEigenenAnwaltskosten");
            }
        }
        
        public bool MitGegnerAnwaltskosten
        {
            get
            {
                return this._mitGegnerAnwaltskosten;
            }
            set
            {
                if (object.Equals(this._mitGegnerAnwaltskosten, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "MitGegnerAnwaltskosten"))
                {
                    return;
                }
                _mitGegnerAnwaltskosten = value;
                this.NotifyPropertyChanged("MitGegnerAnwaltskosten");
            }
        }

        public decimal WeitereKosten
        {
            get
            {
                return this._weitereKosten;
            }
            set
            {
                if (object.Equals(this._weitereKosten, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "WeitereKosten"))
                {
                    return;
                }
                _weitereKosten = value;
                this.NotifyPropertyChanged("WeitereKosten");
            }
        }

        public decimal Summe
        {
            get
            {
                return this._summe;
            }
            set
            {
                if (object.Equals(this._summe, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Summe"))
                {
                    return;
                }
                _summe = value;
                this.NotifyPropertyChanged("Summe");
            }
        }
        
        public AnwaltskostenDaten Vertretung
        {
            get
            {
                return this._vertretung;
            }
        }
        
        public AnwaltskostenDaten Gegner
        {
            get
            {
                return this._gegner;
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberNameAttribute()] string name = "")
        {
            if ((this.PropertyChanged != null))
            {
                this.PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(name));
            }
        }
        
        public event System.EventHandler<BeforePropertyChangingEventArgs> BeforePropertyChanging;
        
        private bool OnBeforePropertyChangingWasCanceled(object newValue, [System.Runtime.CompilerServices.CallerMemberNameAttribute()] string name = "")
        {
            BeforePropertyChangingEventArgs e = new BeforePropertyChangingEventArgs(name, newValue);
            if ((this.BeforePropertyChanging != null))
            {
                this.BeforePropertyChanging(this, e);
            }
            return e.Cancel;
        }
    }
}
