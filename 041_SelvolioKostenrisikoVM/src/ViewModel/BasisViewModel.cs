namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    using Selvolio.Kostenrisiko.Data;
    using System;
    using System.ComponentModel;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class BasisViewModel : System.ComponentModel.INotifyPropertyChanged
    {
    
        private Selvolio.Kostenrisiko.Data.BasisDaten _basis;
    
        private string _lbStreitwert;
    
        private string _lbUmsatzsteuer;
    
        private string _lbAnzahlMandanten;
    
        private string _lbAnzahlGegner;
    
        private string _lbAnzahlGegnerRA;
    
        private string _lbMitEinigung;
    
        private string _lbMitAussergerichtlichenKosten;
    
        private string _lbMitErsterInstanz;
    
        private string _lbMitZweiterInstanz;
    
        private string _lbMitDritterInstanz;
    
        public Selvolio.Kostenrisiko.Data.BasisDaten Basis 
        { 
            get
            { 
                return _basis;
            } 
            
            set
            { 
                if (object.Equals(_basis, value))
                {
                    return;
                }
				
				_basis = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbStreitwert 
        { 
            get
            { 
                return _lbStreitwert;
            } 
            
            set
            { 
                if (object.Equals(_lbStreitwert, value))
                {
                    return;
                }
				
				_lbStreitwert = value;
                NotifyPropertyChanged();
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
                NotifyPropertyChanged();
            } 
        }
        
        public string LbAnzahlMandanten 
        { 
            get
            { 
                return _lbAnzahlMandanten;
            } 
            
            set
            { 
                if (object.Equals(_lbAnzahlMandanten, value))
                {
                    return;
                }
				
				_lbAnzahlMandanten = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbAnzahlGegner 
        { 
            get
            { 
                return _lbAnzahlGegner;
            } 
            
            set
            { 
                if (object.Equals(_lbAnzahlGegner, value))
                {
                    return;
                }
				
				_lbAnzahlGegner = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbAnzahlGegnerRA 
        { 
            get
            { 
                return _lbAnzahlGegnerRA;
            } 
            
            set
            { 
                if (object.Equals(_lbAnzahlGegnerRA, value))
                {
                    return;
                }
				
				_lbAnzahlGegnerRA = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbMitEinigung 
        { 
            get
            { 
                return _lbMitEinigung;
            } 
            
            set
            { 
                if (object.Equals(_lbMitEinigung, value))
                {
                    return;
                }
				
				_lbMitEinigung = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbMitAussergerichtlichenKosten 
        { 
            get
            { 
                return _lbMitAussergerichtlichenKosten;
            } 
            
            set
            { 
                if (object.Equals(_lbMitAussergerichtlichenKosten, value))
                {
                    return;
                }
				
				_lbMitAussergerichtlichenKosten = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbMitErsterInstanz 
        { 
            get
            { 
                return _lbMitErsterInstanz;
            } 
            
            set
            { 
                if (object.Equals(_lbMitErsterInstanz, value))
                {
                    return;
                }
				
				_lbMitErsterInstanz = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbMitZweiterInstanz 
        { 
            get
            { 
                return _lbMitZweiterInstanz;
            } 
            
            set
            { 
                if (object.Equals(_lbMitZweiterInstanz, value))
                {
                    return;
                }
				
				_lbMitZweiterInstanz = value;
                NotifyPropertyChanged();
            } 
        }
        
        public string LbMitDritterInstanz 
        { 
            get
            { 
                return _lbMitDritterInstanz;
            } 
            
            set
            { 
                if (object.Equals(_lbMitDritterInstanz, value))
                {
                    return;
                }
				
				_lbMitDritterInstanz = value;
                NotifyPropertyChanged();
            } 
        }
    
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
    
        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberNameAttribute] string name = "")
        {
            this.PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        public BasisViewModel(BasisDaten basis)
        {
            this.Basis = basis ?? throw new ArgumentNullException(nameof(basis));

            UpdateLabelTexts();
        }

        private void UpdateLabelTexts()
        {
            this.LbStreitwert = "Gegenstandswert/Streitwert";
            this.LbUmsatzsteuer = "Umsatzsteuer (%)";
            this.LbAnzahlMandanten = "Anzahl Mandanten";
            this.LbAnzahlGegner = "Anzahl Gegner";
            this.LbAnzahlGegnerRA = "Anzahl gegnerische Rechtsanwälte";
            this.LbMitEinigung = "Mit Einigung";
            this.LbMitAussergerichtlichenKosten = "Mit außergerichtlicher Vertretung";
            this.LbMitErsterInstanz = "Mit 1. Instanz";
            this.LbMitZweiterInstanz = "Mit 2. Instanz";
            this.LbMitDritterInstanz = "Mit 3. Instanz";
        }
    }
}
