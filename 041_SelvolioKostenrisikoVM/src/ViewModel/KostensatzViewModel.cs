namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    using Selvolio.Kostenrisiko.Data;
    using Selvolio.Kostenrisiko.VM.Interface;
    using System;
    using System.ComponentModel;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class KostensatzViewModel : System.ComponentModel.INotifyPropertyChanged
    {

        private Selvolio.Kostenrisiko.Data.KostensatzDaten _kostensatz;

        private Selvolio.Kostenrisiko.Data.Rechtsform _rechtsform;

        private BasisViewModel _basisVM;

        private AussergerichtlichViewModel _aussergerichtlichVM;

        private InstanzViewModel _ersteInstanzVM;

        private InstanzViewModel _zweiteInstanzVM;

        private InstanzViewModel _dritteInstanzVM;

        private QuotentabelleViewModel _quotentabelleVM;

        private string _lbName;

        public Selvolio.Kostenrisiko.Data.KostensatzDaten Kostensatz
        {
            get
            {
                return _kostensatz;
            }

            set
            {
                if (object.Equals(_kostensatz, value))
                {
                    return;
                }

                _kostensatz = value;
                NotifyPropertyChanged();
            }
        }

        public Selvolio.Kostenrisiko.Data.Rechtsform Rechtsform
        {
            get
            {
                return _rechtsform;
            }

            set
            {
                if (object.Equals(_rechtsform, value))
                {
                    return;
                }

                _rechtsform = value;
                NotifyPropertyChanged();
            }
        }

        public BasisViewModel BasisVM
        {
            get
            {
                return _basisVM;
            }

            set
            {
                if (object.Equals(_basisVM, value))
                {
                    return;
                }

                _basisVM = value;
                NotifyPropertyChanged();
            }
        }

        public AussergerichtlichViewModel AussergerichtlichVM
        {
            get
            {
                return _aussergerichtlichVM;
            }

            set
            {
                if (object.Equals(_aussergerichtlichVM, value))
                {
                    return;
                }

                _aussergerichtlichVM = value;
                NotifyPropertyChanged();
            }
        }

        public InstanzViewModel ErsteInstanzVM
        {
            get
            {
                return _ersteInstanzVM;
            }

            set
            {
                if (object.Equals(_ersteInstanzVM, value))
                {
                    return;
                }

                _ersteInstanzVM = value;
                NotifyPropertyChanged();
            }
        }

        public InstanzViewModel ZweiteInstanzVM
        {
            get
            {
                return _zweiteInstanzVM;
            }

            set
            {
                if (object.Equals(_zweiteInstanzVM, value))
                {
                    return;
                }

                _zweiteInstanzVM = value;
                NotifyPropertyChanged();
            }
        }

        public InstanzViewModel DritteInstanzVM
        {
            get
            {
                return _dritteInstanzVM;
            }

            set
            {
                if (object.Equals(_dritteInstanzVM, value))
                {
                    return;
                }

                _dritteInstanzVM = value;
                NotifyPropertyChanged();
            }
        }

        public QuotentabelleViewModel QuotentabelleVM
        {
            get
            {
                return _quotentabelleVM;
            }

            set
            {
                if (object.Equals(_quotentabelleVM, value))
                {
                    return;
                }

                _quotentabelleVM = value;
                NotifyPropertyChanged();
            }
        }

        public string LbName
        {
            get
            {
                return _lbName;
            }

            set
            {
                if (object.Equals(_lbName, value))
                {
                    return;
                }

                _lbName = value;
                NotifyPropertyChanged();
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberNameAttribute] string name = "")
        {
            this.PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        public KostensatzViewModel(KostensatzDaten kostensatz, Rechtsform rechtsform, IErrorHandler errorHandler)
        {
            this.Kostensatz = kostensatz ?? throw new ArgumentNullException(nameof(kostensatz));
            this.Rechtsform = rechtsform;
            this.BasisVM = new BasisViewModel(this.Kostensatz.Basis);
            this.AussergerichtlichVM = new AussergerichtlichViewModel(this.Kostensatz.Aussergerichtlich);
            this.ErsteInstanzVM = new InstanzViewModel(this.Kostensatz.ErsteInstanz, 1, rechtsform);
            this.ZweiteInstanzVM = new InstanzViewModel(this.Kostensatz.ZweiteInstanz, 2, rechtsform);
            this.DritteInstanzVM = new InstanzViewModel(this.Kostensatz.DritteInstanz, 3, rechtsform);
            this.QuotentabelleVM = new QuotentabelleViewModel(this.Kostensatz, errorHandler);

            this.PropertyChanged += (o, e) =>
            {
                if (e.PropertyName == nameof(Rechtsform))
                {
                    UpdateLabelTexts();
                }
            };

            UpdateLabelTexts();
            LinkViewModels();
        }

        private void UpdateLabelTexts()
        {
            this.LbName = GetLbName();
        }

        private string GetLbName()
        {
            switch (this.Rechtsform)
            {
                case Selvolio.Kostenrisiko.Data.Rechtsform.Zivilrecht:
                    return "Zivilrecht";
                case Selvolio.Kostenrisiko.Data.Rechtsform.Arbeitsrecht:
                    return "Arbeitsrecht";
                case Selvolio.Kostenrisiko.Data.Rechtsform.Familienrecht:
                    return "Familienrecht";
                default:
                    return Rechtsform.ToString();
            }
        }

        private void LinkViewModels()
        {
            this.ErsteInstanzVM.VertretungVM.PropertyChanged += VertretungVM_PropertyChanged;
            this.ZweiteInstanzVM.VertretungVM.PropertyChanged += VertretungVM_PropertyChanged;
            this.DritteInstanzVM.VertretungVM.PropertyChanged += VertretungVM_PropertyChanged;

            this.ErsteInstanzVM.GegnerVM.PropertyChanged += GegnerVM_PropertyChanged;
            this.ZweiteInstanzVM.GegnerVM.PropertyChanged += GegnerVM_PropertyChanged;
            this.DritteInstanzVM.GegnerVM.PropertyChanged += GegnerVM_PropertyChanged;

            this.BasisVM.Basis.PropertyChanged += Basis_PropertyChanged;
            this.QuotentabelleVM.PropertyChanged += QuotentabelleVM_PropertyChanged;
        }

        private void QuotentabelleVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(QuotentabelleViewModel.ShowProzentualeQuotelung))
            {
                this.QuotentabelleVM.KostensatzDaten.Quotentabelle.Quotelung = 100;
            }
        }

        private void Basis_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(this.BasisVM.Basis.MitEinigung))
            {
                var mitEinigung = this.BasisVM.Basis.MitEinigung;

                this.ErsteInstanzVM.VertretungVM.ShowEinigung = mitEinigung;
                this.ZweiteInstanzVM.VertretungVM.ShowEinigung = mitEinigung;
                this.DritteInstanzVM.VertretungVM.ShowEinigung = mitEinigung;

                this.ErsteInstanzVM.GegnerVM.ShowEinigung = mitEinigung;
                this.ZweiteInstanzVM.GegnerVM.ShowEinigung = mitEinigung;
                this.DritteInstanzVM.GegnerVM.ShowEinigung = mitEinigung;
            }
        }

        private void VertretungVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(AnwaltskostenViewModel.ShowDetails))
            {
                var showDetails = ((AnwaltskostenViewModel)sender).ShowDetails;

                this.ErsteInstanzVM.VertretungVM.ShowDetails = showDetails;
                this.ZweiteInstanzVM.VertretungVM.ShowDetails = showDetails;
                this.DritteInstanzVM.VertretungVM.ShowDetails = showDetails;
            }
        }

        private void GegnerVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(AnwaltskostenViewModel.ShowDetails))
            {
                var showDetails = ((AnwaltskostenViewModel)sender).ShowDetails;

                this.ErsteInstanzVM.GegnerVM.ShowDetails = showDetails;
                this.ZweiteInstanzVM.GegnerVM.ShowDetails = showDetails;
                this.DritteInstanzVM.GegnerVM.ShowDetails = showDetails;
            }
        }
    }
}
