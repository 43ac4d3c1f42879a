using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Xml.Serialization;
using System.CodeDom.Compiler;

namespace talrevik.central.net.selvolio.abo_funcs
{
    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.8.3761.0")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace="http://www.selvolio-online.de")]
    public class SelvoLioLizenzierungObj : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string lizenznummerField;
        
        private string nameLizenznehmerField;
        
        private string anzahlAPBisherField;
        
        private string anzahlAPField;
        
        private string anzahlAktenField;
        
        private string anzahlNotariatField;
        
        private string datumLizenzField;
        
        private string chiffreLizenzField;
        
        private string chiffreModulField;
        
        private string datumEinwilligungVerwaltungField;
        
        private string freischaltcodeErweiterungField;
        
        private string einmalKennungField;
        
        private string iPEintragungField;
        
        private string iPAbrufField;
        
        private string datumEintragungField;
        
        private string datumAbrufField;
        
        private string artLizenzierungField;
        
        private int fehlerCodeField;
        
        private string fehlerMeldungField;
        
        /// <remarks/>
        [XmlElementAttribute(Order=0)]
        public string Lizenznummer {
            get {
                return this.lizenznummerField;
            }
            set {
              this.lizenznummerField = value;
              RaisePropertyChanged("Lizenznummer");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=1)]
        public string NameLizenznehmer {
            get {
                return this.nameLizenznehmerField;
            }
            set {
              this.nameLizenznehmerField = value;
              RaisePropertyChanged("NameLizenznehmer");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=2)]
        public string AnzahlAPBisher {
            get {
                return this.anzahlAPBisherField;
            }
            set {
              this.anzahlAPBisherField = value;
              RaisePropertyChanged("AnzahlAPBisher");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=3)]
        public string AnzahlAP {
            get {
                return this.anzahlAPField;
            }
            set {
              this.anzahlAPField = value;
              RaisePropertyChanged("AnzahlAP");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=4)]
        public string AnzahlAkten {
            get {
                return this.anzahlAktenField;
            }
            set {
              this.anzahlAktenField = value;
              RaisePropertyChanged("AnzahlAkten");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=5)]
        public string AnzahlNotariat {
            get {
                return this.anzahlNotariatField;
            }
            set {
              this.anzahlNotariatField = value;
              RaisePropertyChanged("AnzahlNotariat");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=6)]
        public string DatumLizenz {
            get {
                return this.datumLizenzField;
            }
            set {
              this.datumLizenzField = value;
              RaisePropertyChanged("DatumLizenz");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=7)]
        public string ChiffreLizenz {
            get {
                return this.chiffreLizenzField;
            }
            set {
              this.chiffreLizenzField = value;
              RaisePropertyChanged("ChiffreLizenz");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=8)]
        public string ChiffreModul {
            get {
                return this.chiffreModulField;
            }
            set {
              this.chiffreModulField = value;
              RaisePropertyChanged("ChiffreModul");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=9)]
        public string DatumEinwilligungVerwaltung {
            get {
                return this.datumEinwilligungVerwaltungField;
            }
            set {
              this.datumEinwilligungVerwaltungField = value;
              RaisePropertyChanged("DatumEinwilligungVerwaltung");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=10)]
        public string FreischaltcodeErweiterung {
            get {
                return this.freischaltcodeErweiterungField;
            }
            set {
              this.freischaltcodeErweiterungField = value;
              RaisePropertyChanged("FreischaltcodeErweiterung");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=11)]
        public string EinmalKennung {
            get {
                return this.einmalKennungField;
            }
            set {
              this.einmalKennungField = value;
              RaisePropertyChanged("EinmalKennung");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=12)]
        public string IPEintragung {
            get {
                return this.iPEintragungField;
            }
            set {
              this.iPEintragungField = value;
              RaisePropertyChanged("IPEintragung");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=13)]
        public string IPAbruf {
            get {
                return this.iPAbrufField;
            }
            set {
              this.iPAbrufField = value;
              RaisePropertyChanged("IPAbruf");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=14)]
        public string DatumEintragung {
            get {
                return this.datumEintragungField;
            }
            set {
              this.datumEintragungField = value;
              RaisePropertyChanged("DatumEintragung");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=15)]
        public string DatumAbruf {
            get {
                return this.datumAbrufField;
            }
            set {
              this.datumAbrufField = value;
              RaisePropertyChanged("DatumAbruf");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=16)]
        public string ArtLizenzierung {
            get {
                return this.artLizenzierungField;
            }
            set {
              this.artLizenzierungField = value;
              RaisePropertyChanged("ArtLizenzierung");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=17)]
        public int FehlerCode {
            get {
                return this.fehlerCodeField;
            }
            set {
              this.fehlerCodeField = value;
              RaisePropertyChanged("FehlerCode");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=18)]
        public string FehlerMeldung {
            get {
                return this.fehlerMeldungField;
            }
            set {
              this.fehlerMeldungField = value;
              RaisePropertyChanged("FehlerMeldung");
            }
        }
        
        /// <remarks/>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <remarks/>
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }

}
