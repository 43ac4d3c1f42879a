using System;

namespace Selvolio.Kostenrisiko.Data
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class EintragQuotentabelle : System.ComponentModel.INotifyPropertyChanged, IBeforePropertyChanging
    {
        
        private decimal _quote;
        
        private bool _isBreakEvenQuote;
        
        private decimal _ersteInstanzKlaeger;
        
        private decimal _zweiteInstanzKlaeger;
        
        private decimal _dritteInstanzKlaeger;
        
        private decimal _ersteInstanzGegner;
        
        private decimal _zweiteInstanzGegner;
        
        private decimal _dritteInstanzGegner;
        
        public decimal Quote
        {
            get
            {
                return this._quote;
            }
            set
            {
                if (object.Equals(this._quote, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "Quote"))
                {
                    return;
                }
                _quote = value;
                this.NotifyPropertyChanged("Quote");
            }
        }
        
        public bool IsBreakEvenQuote
        {
            get
            {
                return this._isBreakEvenQuote;
            }
            set
            {
                if (object.Equals(this._isBreakEvenQuote, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "IsBreakEvenQuote"))
                {
                    return;
                }
                _isBreakEvenQuote = value;
                this.NotifyPropertyChanged("IsBreakEvenQuote");
            }
        }
        
        public decimal ErsteInstanzKlaeger
        {
            get
            {
                return this._ersteInstanzKlaeger;
            }
            set
            {
                if (object.Equals(this._ersteInstanzKlaeger, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "ErsteInstanzKlaeger"))
                {
                    return;
                }
                _ersteInstanzKlaeger = value;
                this.NotifyPropertyChanged("ErsteInstanzKlaeger");
            }
        }
        
        public decimal ZweiteInstanzKlaeger
        {
            get
            {
                return this._zweiteInstanzKlaeger;
            }
            set
            {
                if (object.Equals(this._zweiteInstanzKlaeger, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "ZweiteInstanzKlaeger"))
                {
                    return;
                }
                _zweiteInstanzKlaeger = value;
                this.NotifyPropertyChanged("ZweiteInstanzKlaeger");
            }
        }
        
        public decimal DritteInstanzKlaeger
        {
            get
            {
                return this._dritteInstanzKlaeger;
            }
            set
            {
                if (object.Equals(this._dritteInstanzKlaeger, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "DritteInstanzKlaeger"))
                {
                    return;
                }
                _dritteInstanzKlaeger = value;
                this.NotifyPropertyChanged("DritteInstanzKlaeger");
            }
        }
        
        public decimal ErsteInstanzGegner
        {
            get
            {
                return this._ersteInstanzGegner;
            }
            set
            {
                if (object.Equals(this._ersteInstanzGegner, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "ErsteInstanzGegner"))
                {
                    return;
                }
                _ersteInstanzGegner = value;
                this.NotifyPropertyChanged("ErsteInstanzGegner");
            }
        }
        
        public decimal ZweiteInstanzGegner
        {
            get
            {
                return this._zweiteInstanzGegner;
            }
            set
            {
                if (object.Equals(this._zweiteInstanzGegner, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "ZweiteInstanzGegner"))
                {
                    return;
                }
                _zweiteInstanzGegner = value;
                this.NotifyPropertyChanged("ZweiteInstanzGegner");
            }
        }
        
        public decimal DritteInstanzGegner
        {
            get
            {
                return this._dritteInstanzGegner;
            }
            set
            {
                if (object.Equals(this._dritteInstanzGegner, value))
                {
                    return;
                }
                if (this.OnBeforePropertyChangingWasCanceled(value, "DritteInstanzGegner"))
                {
                    return;
                }
                _dritteInstanzGegner = value;
                this.NotifyPropertyChanged("DritteInstanzGegner");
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
