using System;

namespace Selvolio.Kostenrisiko.Data
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class KostensatzDaten : System.ComponentModel.INotifyPropertyChanged, IBeforePropertyChanging
    {
        private AussergerichtlicheKostenDaten _aussergerichtlich = new AussergerichtlicheKostenDaten();
        
        private InstanzDaten _ersteInstanz = new InstanzDaten();
        
        private InstanzDaten _zweiteInstanz = new InstanzDaten();
        
        private InstanzDaten _dritteInstanz = new InstanzDaten();
        
        private Quotentabelle _quotentabelle = new Quotentabelle();
        
        private BasisDaten _basis = new BasisDaten();

        private decimal _gesamtsumme;

        private bool _isStreitwertSet;

        public decimal Gesamtsumme
        {
            get
            {
                return this._gesamtsumme;
            }
            set
            {
                if (object.Equals(this._gesamtsumme, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Gesamtsumme"))
                {
                    return;
                }
                _gesamtsumme = value;
                this.NotifyPropertyChanged("Gesamtsumme");
            }
        }
        
        public AussergerichtlicheKostenDaten Aussergerichtlich
        {
            get
            {
                return this._aussergerichtlich;
            }
        }
        
        public InstanzDaten ErsteInstanz
        {
            get
            {
                return this._ersteInstanz;
            }
        }
        
        public InstanzDaten ZweiteInstanz
        {
            get
            {
                return this._zweiteInstanz;
            }
        }
        
        public InstanzDaten DritteInstanz
        {
            get
            {
                return this._dritteInstanz;
            }
        }
        
        public Quotentabelle Quotentabelle
        {
            get
            {
                return this._quotentabelle;
            }
        }
        
        public BasisDaten Basis
        {
            get
            {
                return this._basis;
            }
        }
        
        public bool IsStreitwertSet
        {
            get
            {
                return this._isStreitwertSet;
            }
            set
            {
                if (object.Equals(this._isStreitwertSet, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "IsStreitwertSet"))
                {
                    return;
                }
                _isStreitwertSet = value;
                this.NotifyPropertyChanged("IsStreitwertSet");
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
