namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    using Selvolio.Kostenrisiko.Data;
    using System;
    using System.ComponentModel;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class InstanzViewModel : System.ComponentModel.INotifyPropertyChanged
    {

        private Selvolio.Kostenrisiko.Data.InstanzDaten _instanz;

        private AnwaltskostenViewModel _vertretungVM;

        private AnwaltskostenViewModel _gegnerVM;

        private LabelStyle _labels;

        private int _instanzstufe;

        private Selvolio.Kostenrisiko.Data.Rechtsform _rechtsform;

        private bool _showMitZusatzgebuehr;

        private string _lbInstanzHeader;

        private string _lbMitPkh;

        private string _lbStreitwert;

        private string _lbVergleichsmehrwertbetrag;

        private string _lbMitEinigungsgebuehr;

        private string _lbMitZusatzegebuehr;

        private string _lbVertretungHeader;

        private string _lbGegnerHeader;

        private string _lbGerichtskosten;

        private string _lbWeitereKosten;

        private string _lbSummeInstanz;

        private string _lbKummulierteSumme;

        public Selvolio.Kostenrisiko.Data.InstanzDaten Instanz
        {
            get
            {
                return _instanz;
            }

            set
            {
                if (object.Equals(_instanz, value))
                {
                    return;
                }

                _instanz = value;
                NotifyPropertyChanged();
            }
        }

        public AnwaltskostenViewModel VertretungVM
        {
            get
            {
                return _vertretungVM;
            }

            set
            {
                if (object.Equals(_vertretungVM, value))
                {
                    return;
                }

                _vertretungVM = value;
                NotifyPropertyChanged();
            }
        }

        public AnwaltskostenViewModel GegnerVM
        {
            get
            {
                return _gegnerVM;
            }

            set
            {
                if (object.Equals(_gegnerVM, value))
                {
                    return;
                }

                _gegnerVM = value;
                NotifyPropertyChanged();
            }
        }

        public LabelStyle Labels
        {
            get
            {
                return _labels;
            }

            set
            {
                if (object.Equals(_labels, value))
                {
                    return;
                }

                _labels = value;
                NotifyPropertyChanged();
            }
        }

        public int Instanzstufe
        {
            get
            {
                return _instanzstufe;
            }

            set
            {
                if (object.Equals(_instanzstufe, value))
                {
                    return;
                }

                _instanzstufe = value;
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

        public bool ShowMitZusatzgebuehr
        {
            get
            {
                return _showMitZusatzgebuehr;
            }

            set
            {
                if (object.Equals(_showMitZusatzgebuehr, value))
                {
                    return;
                }

                _showMitZusatzgebuehr = value;
                NotifyPropertyChanged();
            }
        }

        public string LbInstanzHeader
        {
            get
            {
                return _lbInstanzHeader;
            }

            set
            {
                if (object.Equals(_lbInstanzHeader, value))
                {
                    return;
                }

                _lbInstanzHeader = value;
                NotifyPropertyChanged();
            }
        }

        public string LbMitPkh
        {
            get
            {
                return _lbMitPkh;
            }

            set
            {
                if (object.Equals(_lbMitPkh, value))
                {
                    return;
                }

                _lbMitPkh = value;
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

        public string LbVergleichsmehrwertbetrag
        {
            get
            {
                return _lbVergleichsmehrwertbetrag;
            }

            set
            {
                if (object.Equals(_lbVergleichsmehrwertbetrag, value))
                {
                    return;
                }

                _lbVergleichsmehrwertbetrag = value;
                NotifyPropertyChanged();
            }
        }

        public string LbMitEinigungsgebuehr
        {
            get
            {
                return _lbMitEinigungsgebuehr;
            }

            set
            {
                if (object.Equals(_lbMitEinigungsgebuehr, value))
                {
                    return;
                }

                _lbMitEinigungsgebuehr = value;
                NotifyPropertyChanged();
            }
        }

        public string LbMitZusatzegebuehr
        {
            get
            {
                return _lbMitZusatzegebuehr;
            }

            set
            {
                if (object.Equals(_lbMitZusatzegebuehr, value))
                {
                    return;
                }

                _lbMitZusatzegebuehr = value;
                NotifyPropertyChanged();
            }
        }

        public string LbVertretungHeader
        {
            get
            {
                return _lbVertretungHeader;
            }

            set
            {
                if (object.Equals(_lbVertretungHeader, value))
                {
                    return;
                }

                _lbVertretungHeader = value;
                NotifyPropertyChanged();
            }
        }

        public string LbGegnerHeader
        {
            get
            {
                return _lbGegnerHeader;
            }

            set
            {
                if (object.Equals(_lbGegnerHeader, value))
                {
                    return;
                }

                _lbGegnerHeader = value;
                NotifyPropertyChanged();
            }
        }

        public string LbGerichtskosten
        {
            get
            {
                return _lbGerichtskosten;
            }

            set
            {
                if (object.Equals(_lbGerichtskosten, value))
                {
                    return;
                }

                _lbGerichtskosten = value;
                NotifyPropertyChanged();
            }
        }

        public string LbWeitereKosten
        {
            get
            {
                return _lbWeitereKosten;
            }

            set
            {
                if (object.Equals(_lbWeitereKosten, value))
                {
                    return;
                }

                _lbWeitereKosten = value;
                NotifyPropertyChanged();
            }
        }

        public string LbSummeInstanz
        {
            get
            {
                return _lbSummeInstanz;
            }

            set
            {
                if (object.Equals(_lbSummeInstanz, value))
                {
                    return;
                }

                _lbSummeInstanz = value;
                NotifyPropertyChanged();
            }
        }

        public string LbKummulierteSumme
        {
            get
            {
                return _lbKummulierteSumme;
            }

            set
            {
                if (object.Equals(_lbKummulierteSumme, value))
                {
                    return;
                }

                _lbKummulierteSumme = value;
                NotifyPropertyChanged();
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        private void NotifyPropertyChanged([System.Runtime.CompilerServices.CallerMemberNameAttribute] string name = "")
        {
            this.PropertyChanged?.Invoke(this, new System.ComponentModel.PropertyChangedEventArgs(name));
        }

        public InstanzViewModel(InstanzDaten instanz, int instanzStufe, Selvolio.Kostenrisiko.Data.Rechtsform rechtsform)
        {
            this.Instanz = instanz ?? throw new ArgumentNullException(nameof(instanz));

            if (instanzStufe < 0 || instanzStufe > 3)
            {
                throw new ArgumentException(nameof(instanzStufe));
            }

            this.Instanzstufe = instanzStufe;
            this.Labels = this.Instanzstufe == 1 ? LabelStyle.Klage : LabelStyle.Berufung;

            this.Rechtsform = rechtsform;
            this.VertretungVM = new AnwaltskostenViewModel(this.Instanz.Vertretung, this.Instanzstufe, rechtsform) { ShowAnrechenbareGebuehr = true };
            this.GegnerVM = new AnwaltskostenViewModel(this.Instanz.Gegner, this.Instanzstufe, rechtsform) { ShowAnrechenbareGebuehr = false };

            InitLabelTexts();
        }

        private void InitLabelTexts()
        {
            this.LbInstanzHeader = string.Format("{0}. Instanz", this.Instanzstufe);
            this.LbStreitwert = "Streitwert";
            this.LbMitPkh = "PKH";
            this.LbVergleichsmehrwertbetrag = "Vergleichsmehrwert";
            this.LbMitEinigungsgebuehr = "Mit Einigungsgebühr " + MitEinigungsgebuehrPara();
            this.LbMitZusatzegebuehr = "Mit Zusatzegebühr " + MitZusatzegebuehrPara();
            this.LbVertretungHeader = "Eigene Anwaltskosten";
            this.LbGegnerHeader = "Gegnerische Anwaltskosten";
            this.LbGerichtskosten = "Gerichtskosten";
            this.LbWeitereKosten = "Weitere Kosten";
            this.LbSummeInstanz = string.Format("Kostenrisiko {0}. Instanz", this.Instanzstufe);
            this.LbKummulierteSumme = "Gesamtkostenrisiko";
        }

        private string MitZusatzegebuehrPara()
        {
            return "1010 VV RVG";
        }

        private string MitEinigungsgebuehrPara()
        {
            switch (this.Instanzstufe)
            {
                case 1:
                    return "1003, 1000 VV RVG ";
                case 2:
                case 3:
                    return "1004, 1000 VV RVG ";
                default:
                    throw new InvalidOperationException(string.Format("Invalid {0}({1})", nameof(Instanzstufe), this.Instanzstufe));
            }
        }
    }
}
