using System;
using System.Collections.Generic;

namespace Selvolio.Kostenrisiko.Data
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class Quotentabelle : System.ComponentModel.INotifyPropertyChanged, IBeforePropertyChanging
    {

        private int _quotelung;

        private bool _streitwertIstKlageforderung;

        private decimal _alternativeKlageforderung;

        private decimal _breakEvenQuoteErsteInstanz;

        private decimal _breakEvenQuoteZweiteInstanz;

        private decimal _breakEvenQuoteDritteInstanz;

        private List<EintragQuotentabelle> _eintraege = new List<EintragQuotentabelle>();

        public int Quotelung
        {
            get
            {
                return this._quotelung;
            }
            set
            {
                if (object.Equals(this._quotelung, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Quotelung"))
                {
                    return;
                }
                _quotelung = value;
                this.NotifyPropertyChanged("Quotelung");
            }
        }
        
        public bool StreitwertIstKlageforderung
        {
            get
            {
                return this._streitwertIstKlageforderung;
            }
            set
            {
                if (object.Equals(this._streitwertIstKlageforderung, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "StreitwertIstKlageforderung"))
                {
                    return;
                }
                _streitwertIstKlageforderung = value;
                this.NotifyPropertyChanged("StreitwertIstKlageforderung");
            }
        }
        
        public decimal AlternativeKlageforderung
        {
            get
            {
                return this._alternativeKlageforderung;
            }
            set
            {
                if (object.Equals(this._alternativeKlageforderung, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "AlternativeKlageforderung"))
                {
                    return;
                }
                _alternativeKlageforderung = value;
                this.NotifyPropertyChanged("AlternativeKlageforderung");
            }
        }
        
        public decimal BreakEvenQuoteErsteInstanz
        {
            get
            {
                return this._breakEvenQuoteErsteInstanz;
            }
            set
            {
                if (object.Equals(this._breakEvenQuoteErsteInstanz, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "BreakEvenQuoteErsteInstanz"))
                {
                    return;
                }
                _breakEvenQuoteErsteInstanz = value;
                this.NotifyPropertyChanged("BreakEvenQuoteErsteInstanz");
            }
        }
        
        public decimal BreakEvenQuoteZweiteInstanz
        {
            get
            {
                return this._breakEvenQuoteZweiteInstanz;
            }
            set
            {
                if (object.Equals(this._breakEvenQuoteZweiteInstanz, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "BreakEvenQuoteZweiteInstanz"))
                {
                    return;
                }
                _breakEvenQuoteZweiteInstanz = value;
                this.NotifyPropertyChanged("BreakEvenQuoteZweiteInstanz");
            }
        }
        
        public decimal BreakEvenQuoteDritteInstanz
        {
            get
            {
                return this._breakEvenQuoteDritteInstanz;
            }
            set
            {
                if (object.Equals(this._breakEvenQuoteDritteInstanz, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "BreakEvenQuoteDritteInstanz"))
                {
                    return;
                }
                _breakEvenQuoteDritteInstanz = value;
                this.NotifyPropertyChanged("BreakEvenQuoteDritteInstanz");
            }
        }
        
        public List<EintragQuotentabelle> Eintraege
        {
            get
            {
                return this._eintraege;
            }
            set
            {
                if (object.Equals(this._eintraege, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Eintraege"))
                {
                    return;
                }
                _eintraege = value;
                this.NotifyPropertyChanged("Eintraege");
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
