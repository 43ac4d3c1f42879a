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
    public class SelvoLioLizenz : object, System.ComponentModel.INotifyPropertyChanged {
        
        private string lizenznehmerField;
        
        private string kundennummerField;
        
        private string lizenzchiffreField;
        
        private string modulchiffreField;
        
        private int anzahlApField;
        
        private int anzahlNotarApField;
        
        private int anzahlBenutzerField;
        
        private System.DateTime lizenzDatumField;
        
        /// <remarks/>
        [XmlElementAttribute(Order=0)]
        public string Lizenznehmer {
            get {
                return this.lizenznehmerField;
            }
            set {
              this.lizenznehmerField = value;
              RaisePropertyChanged("Lizenznehmer");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=1)]
        public string Kundennummer {
            get {
                return this.kundennummerField;
            }
            set {
              this.kundennummerField = value;
              RaisePropertyChanged("Kundennummer");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=2)]
        public string Lizenzchiffre {
            get {
                return this.lizenzchiffreField;
            }
            set {
              this.lizenzchiffreField = value;
              RaisePropertyChanged("Lizenzchiffre");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=3)]
        public string Modulchiffre {
            get {
                return this.modulchiffreField;
            }
            set {
              this.modulchiffreField = value;
              RaisePropertyChanged("Modulchiffre");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=4)]
        public int AnzahlAp {
            get {
                return this.anzahlApField;
            }
            set {
              this.anzahlApField = value;
              RaisePropertyChanged("AnzahlAp");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=5)]
        public int AnzahlNotarAp {
            get {
                return this.anzahlNotarApField;
            }
            set {
              this.anzahlNotarApField = value;
              RaisePropertyChanged("AnzahlNotarAp");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=6)]
        public int AnzahlBenutzer {
            get {
                return this.anzahlBenutzerField;
            }
            set {
              this.anzahlBenutzerField = value;
              RaisePropertyChanged("AnzahlBenutzer");
            }
        }
        
        /// <remarks/>
        [XmlElementAttribute(Order=7)]
        public System.DateTime LizenzDatum {
            get {
                return this.lizenzDatumField;
            }
            set {
              this.lizenzDatumField = value;
              RaisePropertyChanged("LizenzDatum");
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
