/*
 * Turns an AnwaltskostenDaten object, the Instanzstufe and the Rechtsform into the caption strings
 * a view binds to for each cost row. UpdateLabelTexts builds a Long and a Short text for every
 * row. Each text is a fixed citation from one of the Para methods, followed by the matching Quote
 * value of the data object where the row has one. It then copies one of the two sets, or empty
 * strings, into the plain Lb properties according to Labels. The rebuild runs once in the
 * constructor, again whenever one of six Quote properties of the data object raises
 * PropertyChanged, and again whenever this object's own Instanzstufe or Rechtsform changes.
 */
namespace Selvolio.Kostenrisiko.VM.ViewModel
{
    using System.ComponentModel;
    using System.Linq;
    using Selvolio.Kostenrisiko.Data;

    /// <summary>
    /// Represents an anwaltskosten view model.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public class AnwaltskostenViewModel : global::System.ComponentModel.INotifyPropertyChanged
    {
        /// <summary>
        /// Data object whose Quote values are appended to the labels; the constructor requires it
        /// to be non-null and subscribes to its PropertyChanged event.
        /// </summary>
        private AnwaltskostenDaten _anwaltskosten;
        /// <summary>
        /// Chooses which set UpdateLabelTexts copies into the plain Lb properties; the constructor
        /// sets Long for Instanzstufe 1 and Short for every other accepted stage.
        /// </summary>
        private LabelStyle _labels;
        /// <summary>
        /// Selects the citation text inside the Para methods, which accept only 1, 2 or 3 and throw
        /// InvalidOperationException for any other value.
        /// </summary>
        private int _instanzstufe;
        /// <summary>
        /// Read only by VerfahrensgebuehrPara, where Instanzstufe 3 combined with Rechtsform.None
        /// yields a longer citation than any other Rechtsform.
        /// </summary>
        private Rechtsform _rechtsform;
        private bool _showAnrechenbareGebuehr;
        private bool _showZusatzgebuehr;
        private bool _showDetails;
        private bool _showEinigung;
        /// <summary>
        /// Displayed caption texts: each holds the Long variant, the Short variant or an empty
        /// string, depending on Labels at the last rebuild.
        /// </summary>
        private string _lbVerfahrensgebuehr;
        private string _lbDifferenzVerfahrensgebuehr;
        private string _lbAnrechenbareGebuehr;
        private string _lbTerminsgebuehr;
        private string _lbZusatzgebuehr;
        private string _lbEinigungsgebuehr;
        private string _lbDifferenzEinigungsgebuehr;
        private string _lbAuslagen;
        private string _lbSonstigeKosten;
        private string _lbUmsatzsteuer;
        private string _lbSumme;
        /// <summary>
        /// Long variants: row name, an ordinary space, the citation, then a non-breaking space and
        /// the Quote value where the row has one.
        /// </summary>
        private string _lbVerfahrensgebuehrLong;
        private string _lbDifferenzVerfahrensgebuehrLong;
        private string _lbAnrechenbareGebuehrLong;
        private string _lbTerminsgebuehrLong;
        private string _lbZusatzgebuehrLong;
        private string _lbEinigungsgebuehrLong;
        private string _lbDifferenzEinigungsgebuehrLong;
        private string _lbAuslagenLong;
        private string _lbSonstigeKostenLong;
        private string _lbUmsatzsteuerLong;
        private string _lbSummeLong;
        /// <summary>
        /// Short variants: the same texts as the Long ones but without the leading row name and its
        /// space.
        /// </summary>
        private string _lbVerfahrensgebuehrShort;
        private string _lbDifferenzVerfahrensgebuehrShort;
        private string _lbAnrechenbareGebuehrShort;
        private string _lbTerminsgebuehrShort;
        private string _lbZusatzgebuehrShort;
        private string _lbEinigungsgebuehrShort;
        private string _lbDifferenzEinigungsgebuehrShort;
        private string _lbAuslagenShort;
        private string _lbSonstigeKostenShort;
        private string _lbUmsatzsteuerShort;
        private string _lbSummeShort;
        /// <summary>
        /// U+00A0 joins the parts of a citation and the Quote value, so wrapping in the view can
        /// break a Long caption only at the ordinary space after the row name.
        /// </summary>
        private const char _nonBreakingWS = '\xA0';

        /// <summary>
        /// Gets or sets the anwaltskosten.
        /// </summary>
        public AnwaltskostenDaten Anwaltskosten
        {
            get 
            {
                return _anwaltskosten;
            }
            set 
            {
                // Equal values return early, so a no-op assignment raises no event; the
                // constructor's subscription stays on the object passed to it and is not moved to
                // a newly assigned one.
                if (object.Equals(_anwaltskosten, value))
                {
                    return;
                }
                _anwaltskosten = value;
                // Raised only after the field holds the new value, so handlers reading the
                // property see the update.
                NotifyPropertyChanged("Anwaltskosten");
            }
        }
 
        /// <summary>
        /// Gets or sets the labels.
        /// </summary>
        public LabelStyle Labels
        {
            get 
            { 
                return _labels;
            }
            set
            {
                // A change of Labels only raises PropertyChanged, which the constructor's handler
                // ignores, so the plain Lb texts switch style at the next rebuild triggered by
                // Instanzstufe, Rechtsform or a Quote change.
                if (object.Equals(_labels, value))
                {
                    return;
                }
                _labels = value;
                NotifyPropertyChanged("Labels");
            }
        }
 

        /// <summary>
        /// Gets or sets the instanzstufe.
        /// </summary>
        public int Instanzstufe
        {
            get 
            { 
                return _instanzstufe;
            }
            set
            {
                // No range check here; callers must keep the value in 1 to 3, because the handler
                // rebuilds the labels and the Para methods then throw InvalidOperationException
                // from within this setter.
                if (object.Equals(_instanzstufe, value))
                {
                    return;
                }
                _instanzstufe = value;
                // Raising the event runs the constructor's handler, so all captions are rebuilt
                // with the new stage before this setter returns.
                NotifyPropertyChanged("Instanzstufe");
            }
        }
 

        /// <summary>
        /// Gets or sets the rechtsform.
        /// </summary>
        public Rechtsform Rechtsform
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
                // Triggers a full rebuild through the same handler; only VerfahrensgebuehrPara at
                // stage 3 reads the value, so at stages 1 and 2 the texts come out identical.
                NotifyPropertyChanged("Rechtsform");
            }
        }
 

        /// <summary>
        /// Gets or sets the show anrechenbare gebuehr.
        /// </summary>
        public bool ShowAnrechenbareGebuehr
        {
            get 
            { 
                return _showAnrechenbareGebuehr;
            }
            set
            {
                if (object.Equals(_showAnrechenbareGebuehr, value))
                {
                    return;
                }
                _showAnrechenbareGebuehr = value;
                NotifyPropertyChanged("ShowAnrechenbareGebuehr");
            }
        }
 

        /// <summary>
        /// Gets or sets the show zusatzgebuehr.
        /// </summary>
        public bool ShowZusatzgebuehr
        {
            get 
            { 
                return _showZusatzgebuehr;
            }
            set
            {
                if (object.Equals(_showZusatzgebuehr, value))
                {
                    return;
                }
                _showZusatzgebuehr = value;
                NotifyPropertyChanged("ShowZusatzgebuehr");
            }
        }
 

        /// <summary>
        /// Gets or sets the show details.
        /// </summary>
        public bool ShowDetails
        {
            get 
            { 
                return _showDetails;
            }
            set
            {
                if (object.Equals(_showDetails, value))
                {
                    return;
                }
                _showDetails = value;
                NotifyPropertyChanged("ShowDetails");
            }
        }
 

        /// <summary>
        /// Gets or sets the show einigung.
        /// </summary>
        public bool ShowEinigung
        {
            get 
            { 
                return _showEinigung;
            }
            set
            {
                if (object.Equals(_showEinigung, value))
                {
                    return;
                }
                _showEinigung = value;
                NotifyPropertyChanged("ShowEinigung");
            }
        }
 
        /// <summary>
        /// Bound caption filled by UpdateLabelTexts from the Long or Short variant; a value
        /// assigned from outside is overwritten at the next rebuild whenever Labels is None, Long
        /// or Short.
        /// </summary>
        public string LbVerfahrensgebuehr
        {
            get
            {
                return _lbVerfahrensgebuehr;
            }
            set
            {
                // Strings compare by value here, so a rebuild that produces the same text raises
                // no event for this row.
                if (object.Equals(_lbVerfahrensgebuehr, value))
                {
                    return;
                }
                _lbVerfahrensgebuehr = value;
                NotifyPropertyChanged("LbVerfahrensgebuehr");
            }
        }
 
        public string LbDifferenzVerfahrensgebuehr
        {
            get
            {
                return _lbDifferenzVerfahrensgebuehr;
            }
            set
            {
                if (object.Equals(_lbDifferenzVerfahrensgebuehr, value))
                {
                    return;
                }
                _lbDifferenzVerfahrensgebuehr = value;
                NotifyPropertyChanged("LbDifferenzVerfahrensgebuehr");
            }
        }
 
        public string LbAnrechenbareGebuehr
        {
            get
            {
                return _lbAnrechenbareGebuehr;
            }
            set
            {
                if (object.Equals(_lbAnrechenbareGebuehr, value))
                {
                    return;
                }
                _lbAnrechenbareGebuehr = value;
                NotifyPropertyChanged("LbAnrechenbareGebuehr");
            }
        }
 
        public string LbTerminsgebuehr
        {
            get
            {
                return _lbTerminsgebuehr;
            }
            set
            {
                if (object.Equals(_lbTerminsgebuehr, value))
                {
                    return;
                }
                _lbTerminsgebuehr = value;
                NotifyPropertyChanged("LbTerminsgebuehr");
            }
        }
 
        public string LbZusatzgebuehr
        {
            get
            {
                return _lbZusatzgebuehr;
            }
            set
            {
                if (object.Equals(_lbZusatzgebuehr, value))
                {
                    return;
                }
                _lbZusatzgebuehr = value;
                NotifyPropertyChanged("LbZusatzgebuehr");
            }
        }
 
        public string LbEinigungsgebuehr
        {
            get
            {
                return _lbEinigungsgebuehr;
            }
            set
            {
                if (object.Equals(_lbEinigungsgebuehr, value))
                {
                    return;
                }
                _lbEinigungsgebuehr = value;
                NotifyPropertyChanged("LbEinigungsgebuehr");
            }
        }
 
        public string LbDifferenzEinigungsgebuehr
        {
            get
            {
                return _lbDifferenzEinigungsgebuehr;
            }
            set
            {
                if (object.Equals(_lbDifferenzEinigungsgebuehr, value))
                {
                    return;
                }
                _lbDifferenzEinigungsgebuehr = value;
                NotifyPropertyChanged("LbDifferenzEinigungsgebuehr");
            }
        }
 
        public string LbAuslagen
        {
            get
            {
                return _lbAuslagen;
            }
            set
            {
                if (object.Equals(_lbAuslagen, value))
                {
                    return;
                }
                _lbAuslagen = value;
                NotifyPropertyChanged("LbAuslagen");
            }
        }
 
        public string LbSonstigeKosten
        {
            get
            {
                return _lbSonstigeKosten;
            }
            set
            {
                if (object.Equals(_lbSonstigeKosten, value))
                {
                    return;
                }
                _lbSonstigeKosten = value;
                NotifyPropertyChanged("LbSonstigeKosten");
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
                NotifyPropertyChanged("LbUmsatzsteuer");
            }
        }
 
        public string LbSumme
        {
            get
            {
                return _lbSumme;
            }
            set
            {
                if (object.Equals(_lbSumme, value))
                {
                    return;
                }
                _lbSumme = value;
                NotifyPropertyChanged("LbSumme");
            }
        }
 
        /// <summary>
        /// Long variant, rebuilt on every UpdateLabelTexts call whatever Labels holds.
        /// </summary>
        public string LbVerfahrensgebuehrLong
        {
            get
            {
                return _lbVerfahrensgebuehrLong;
            }
            set
            {
                if (object.Equals(_lbVerfahrensgebuehrLong, value))
                {
                    return;
                }
                _lbVerfahrensgebuehrLong = value;
                NotifyPropertyChanged("LbVerfahrensgebuehrLong");
            }
        }
 
        public string LbDifferenzVerfahrensgebuehrLong
        {
            get
            {
                return _lbDifferenzVerfahrensgebuehrLong;
            }
            set
            {
                if (object.Equals(_lbDifferenzVerfahrensgebuehrLong, value))
                {
                    return;
                }
                _lbDifferenzVerfahrensgebuehrLong = value;
                NotifyPropertyChanged("LbDifferenzVerfahrensgebuehrLong");
            }
        }
 
        public string LbAnrechenbareGebuehrLong
        {
            get
            {
                return _lbAnrechenbareGebuehrLong;
            }
            set
            {
                if (object.Equals(_lbAnrechenbareGebuehrLong, value))
                {
                    return;
                }
                _lbAnrechenbareGebuehrLong = value;
                NotifyPropertyChanged("LbAnrechenbareGebuehrLong");
            }
        }
 
        public string LbTerminsgebuehrLong
        {
            get
            {
                return _lbTerminsgebuehrLong;
            }
            set
            {
                if (object.Equals(_lbTerminsgebuehrLong, value))
                {
                    return;
                }
                _lbTerminsgebuehrLong = value;
                NotifyPropertyChanged("LbTerminsgebuehrLong");
            }
        }
 
        public string LbZusatzgebuehrLong
        {
            get
            {
                return _lbZusatzgebuehrLong;
            }
            set
            {
                if (object.Equals(_lbZusatzgebuehrLong, value))
                {
                    return;
                }
                _lbZusatzgebuehrLong = value;
                NotifyPropertyChanged("LbZusatzgebuehrLong");
            }
        }
 
        public string LbEinigungsgebuehrLong
        {
            get
            {
                return _lbEinigungsgebuehrLong;
            }
            set
            {
                if (object.Equals(_lbEinigungsgebuehrLong, value))
                {
                    return;
                }
                _lbEinigungsgebuehrLong = value;
                NotifyPropertyChanged("LbEinigungsgebuehrLong");
            }
        }
 
        public string LbDifferenzEinigungsgebuehrLong
        {
            get
            {
                return _lbDifferenzEinigungsgebuehrLong;
            }
            set
            {
                if (object.Equals(_lbDifferenzEinigungsgebuehrLong, value))
                {
                    return;
                }
                _lbDifferenzEinigungsgebuehrLong = value;
                NotifyPropertyChanged("LbDifferenzEinigungsgebuehrLong");
            }
        }
 
        public string LbAuslagenLong
        {
            get
            {
                return _lbAuslagenLong;
            }
            set
            {
                if (object.Equals(_lbAuslagenLong, value))
                {
                    return;
                }
                _lbAuslagenLong = value;
                NotifyPropertyChanged("LbAuslagenLong");
            }
        }
 
        public string LbSonstigeKostenLong
        {
            get
            {
                return _lbSonstigeKostenLong;
            }
            set
            {
                if (object.Equals(_lbSonstigeKostenLong, value))
                {
                    return;
                }
                _lbSonstigeKostenLong = value;
                NotifyPropertyChanged("LbSonstigeKostenLong");
            }
        }
 
        public string LbUmsatzsteuerLong
        {
            get
            {
                return _lbUmsatzsteuerLong;
            }
            set
            {
                if (object.Equals(_lbUmsatzsteuerLong, value))
                {
                    return;
                }
                _lbUmsatzsteuerLong = value;
                NotifyPropertyChanged("LbUmsatzsteuerLong");
            }
        }
 
        public string LbSummeLong
        {
            get
            {
                return _lbSummeLong;
            }
            set
            {
                if (object.Equals(_lbSummeLong, value))
                {
                    return;
                }
                _lbSummeLong = value;
                NotifyPropertyChanged("LbSummeLong");
            }
        }
 
        /// <summary>
        /// Short variant, rebuilt on every UpdateLabelTexts call whatever Labels holds.
        /// </summary>
        public string LbVerfahrensgebuehrShort
        {
            get
            {
                return _lbVerfahrensgebuehrShort;
            }
            set
            {
                if (object.Equals(_lbVerfahrensgebuehrShort, value))
                {
                    return;
                }
                _lbVerfahrensgebuehrShort = value;
                NotifyPropertyChanged("LbVerfahrensgebuehrShort");
            }
        }
 
        public string LbDifferenzVerfahrensgebuehrShort
        {
            get
            {
                return _lbDifferenzVerfahrensgebuehrShort;
            }
            set
            {
                if (object.Equals(_lbDifferenzVerfahrensgebuehrShort, value))
                {
                    return;
                }
                _lbDifferenzVerfahrensgebuehrShort = value;
                NotifyPropertyChanged("LbDifferenzVerfahrensgebuehrShort");
            }
        }
 
        public string LbAnrechenbareGebuehrShort
        {
            get
            {
                return _lbAnrechenbareGebuehrShort;
            }
            set
            {
                if (object.Equals(_lbAnrechenbareGebuehrShort, value))
                {
                    return;
                }
                _lbAnrechenbareGebuehrShort = value;
                NotifyPropertyChanged("LbAnrechenbareGebuehrShort");
            }
        }
 
        public string LbTerminsgebuehrShort
        {
            get
            {
                return _lbTerminsgebuehrShort;
            }
            set
            {
                if (object.Equals(_lbTerminsgebuehrShort, value))
                {
                    return;
                }
                _lbTerminsgebuehrShort = value;
                NotifyPropertyChanged("LbTerminsgebuehrShort");
            }
        }
 
        public string LbZusatzgebuehrShort
        {
            get
            {
                return _lbZusatzgebuehrShort;
            }
            set
            {
                if (object.Equals(_lbZusatzgebuehrShort, value))
                {
                    return;
                }
                _lbZusatzgebuehrShort = value;
                NotifyPropertyChanged("LbZusatzgebuehrShort");
            }
        }
 
        public string LbEinigungsgebuehrShort
        {
            get
            {
                return _lbEinigungsgebuehrShort;
            }
            set
            {
                if (object.Equals(_lbEinigungsgebuehrShort, value))
                {
                    return;
                }
                _lbEinigungsgebuehrShort = value;
                NotifyPropertyChanged("LbEinigungsgebuehrShort");
            }
        }
 
        public string LbDifferenzEinigungsgebuehrShort
        {
            get
            {
                return _lbDifferenzEinigungsgebuehrShort;
            }
            set
            {
                if (object.Equals(_lbDifferenzEinigungsgebuehrShort, value))
                {
                    return;
                }
                _lbDifferenzEinigungsgebuehrShort = value;
                NotifyPropertyChanged("LbDifferenzEinigungsgebuehrShort");
            }
        }
 
        public string LbAuslagenShort
        {
            get
            {
                return _lbAuslagenShort;
            }
            set
            {
                if (object.Equals(_lbAuslagenShort, value))
                {
                    return;
                }
                _lbAuslagenShort = value;
                NotifyPropertyChanged("LbAuslagenShort");
            }
        }
 
        public string LbSonstigeKostenShort
        {
            get
            {
                return _lbSonstigeKostenShort;
            }
            set
            {
                if (object.Equals(_lbSonstigeKostenShort, value))
                {
                    return;
                }
                _lbSonstigeKostenShort = value;
                NotifyPropertyChanged("LbSonstigeKostenShort");
            }
        }
 
        public string LbUmsatzsteuerShort
        {
            get
            {
                return _lbUmsatzsteuerShort;
            }
            set
            {
                if (object.Equals(_lbUmsatzsteuerShort, value))
                {
                    return;
                }
                _lbUmsatzsteuerShort = value;
                NotifyPropertyChanged("LbUmsatzsteuerShort");
            }
        }
 
        public string LbSummeShort
        {
            get
            {
                return _lbSummeShort;
            }
            set
            {
                if (object.Equals(_lbSummeShort, value))
                {
                    return;
                }
                _lbSummeShort = value;
                NotifyPropertyChanged("LbSummeShort");
            }
        }
 
        /// <summary>
        /// Represents the notifier of changed object properties.
        /// </summary>
        public event global::System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// All setters pass their name explicitly, so CallerMemberName only matters if the argument
        /// is omitted; the null-conditional invoke does nothing when no handler is attached.
        /// </summary>
        private void NotifyPropertyChanged([global::System.Runtime.CompilerServices.CallerMemberNameAttribute()]string name = "")
        {
            this.PropertyChanged?.Invoke(this, new global::System.ComponentModel.PropertyChangedEventArgs(name));
        }

        /// <summary>
        /// Names of the Quote properties whose values appear in captions; a change to any other
        /// property of the data object does not rebuild, so a Quote newly used in a caption must be
        /// listed here too.
        /// </summary>
        private readonly string[] _propertiesToUpdateLabels = new string[]
        {
            nameof(AnwaltskostenDaten.QuoteVerfahrensgebuehr), 
            nameof(AnwaltskostenDaten.QuoteDifferenzVerfahrensgebuehr), 
            nameof(AnwaltskostenDaten.QuoteTerminsgebuehr), 
            nameof(AnwaltskostenDaten.QuoteEinigungsgebuehr),
            nameof(AnwaltskostenDaten.QuoteDifferenzEinigungsgebuehr), 
            nameof(AnwaltskostenDaten.QuoteZusatzgebuehr),
        };

        /// <summary>
        /// Values are assigned through the setters, which raise PropertyChanged, but no handler can
        /// be attached yet, so these events reach nobody.
        /// </summary>
        public AnwaltskostenViewModel(AnwaltskostenDaten anwaltskosten, int instanzstufe, Rechtsform rechtsform)
        {
            // Validation of constructor parameters
            Anwaltskosten = anwaltskosten ?? throw new System.ArgumentNullException(nameof(anwaltskosten));
            // Accepts 0 to 3; any other value throws ArgumentException, whose message is the
            // parameter name.
            if (instanzstufe < 0 || instanzstufe > 3)
            {
                throw new System.ArgumentException(nameof(instanzstufe));
            }
            Instanzstufe = instanzstufe;
            Rechtsform = rechtsform;
            // Stage 1 gets the Long captions, every other accepted stage the Short ones.
            Labels = Instanzstufe == 1 ? LabelStyle.Long : LabelStyle.Short;
            // From here on every Quote change in the data object reaches
            // Anwaltskosten_PropertyChanged; nothing in this class detaches the handler.
            Anwaltskosten.PropertyChanged += Anwaltskosten_PropertyChanged;
            // Attached only after Instanzstufe, Rechtsform and Labels hold their final values, so
            // their first assignments start no rebuild; because the handler ignores every other
            // name, including the Lb properties UpdateLabelTexts sets, the rebuild does not call
            // itself again.
            this.PropertyChanged += (object o, PropertyChangedEventArgs e) =>
            {
                if (e.PropertyName == nameof(Instanzstufe) || e.PropertyName == nameof(Rechtsform))
                {
                    UpdateLabelTexts();
                }
            };
            // Explicit first rebuild, since no handler ran during the assignments above; with
            // Labels Long or Short this fills every Lb property.
            UpdateLabelTexts();
        }

        private void Anwaltskosten_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // We check if *any* of a number of properties changed. If so, the label texts have to be
            // updated.
            if (_propertiesToUpdateLabels.Contains(e.PropertyName))
            {
                // Rebuilds all 33 caption properties, not only the changed row; unchanged strings
                // raise no event because of the setters' equality check.
                UpdateLabelTexts();
            }
        }

        /// <summary>
        /// The Long and Short sets are written first because the switch copies them back through
        /// their getters. Example at stage 2 with Labels Short: LbTerminsgebuehrShort becomes
        /// "3202", "VV", "RVG" and the QuoteTerminsgebuehr value joined by non-breaking spaces, and
        /// LbTerminsgebuehr then receives that same string.
        /// </summary>
        private void UpdateLabelTexts()
        {
            LbVerfahrensgebuehrLong = $"Verfahrensgebühr {VerfahrensgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteVerfahrensgebuehr}";
            LbDifferenzVerfahrensgebuehrLong = $"Verfahrensgebühr {DifferenzVerfahrensgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteDifferenzVerfahrensgebuehr}";
            // The anrechenbare, Auslagen, sonstige Kosten and Umsatzsteuer rows carry only the
            // citation and no Quote value.
            LbAnrechenbareGebuehrLong = $"anrechenbare {AnrechenbareGebuehrPara()}";
            LbTerminsgebuehrLong = $"Terminsgebühr {TerminsgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteTerminsgebuehr}";
            LbZusatzgebuehrLong = $"Zusatzgebühr {ZusatzgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteZusatzgebuehr}";
            LbEinigungsgebuehrLong = $"Einigungsgebühr {EinigungsgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteEinigungsgebuehr}";
            LbDifferenzEinigungsgebuehrLong = $"Einigungsgebühr {DifferenzEinigungsgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteDifferenzEinigungsgebuehr}";
            LbAuslagenLong = $"Auslagen {AuslagenPara()}";
            LbSonstigeKostenLong = $"sonstige Kosten {SonstigeKostenPara()}";
            LbUmsatzsteuerLong = $"Umsatzsteuer {UmsatzsteuerPara()}";
            // Summe has no citation, so its Long and Short texts are both the plain word.
            LbSummeLong = "Summe";
            LbVerfahrensgebuehrShort = $"{VerfahrensgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteVerfahrensgebuehr}";
            LbDifferenzVerfahrensgebuehrShort = $"{DifferenzVerfahrensgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteDifferenzVerfahrensgebuehr}";
            LbAnrechenbareGebuehrShort = $"{AnrechenbareGebuehrPara()}";
            LbTerminsgebuehrShort = $"{TerminsgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteTerminsgebuehr}";
            LbZusatzgebuehrShort = $"{ZusatzgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteZusatzgebuehr}";
            LbEinigungsgebuehrShort = $"{EinigungsgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteEinigungsgebuehr}";
            LbDifferenzEinigungsgebuehrShort = $"{DifferenzEinigungsgebuehrPara()}{_nonBreakingWS}{Anwaltskosten.QuoteDifferenzEinigungsgebuehr}";
            LbAuslagenShort = $"{AuslagenPara()}";
            LbSonstigeKostenShort = $"{SonstigeKostenPara()}";
            LbUmsatzsteuerShort = $"{UmsatzsteuerPara()}";
            LbSummeShort = "Summe";
            // Only the displayed set depends on Labels; both variants stay filled for bindings
            // that want a fixed style.
            switch (Labels)
            {
                // Any LabelStyle value not named below leaves the plain Lb texts as they were,
                // while the Long and Short variants above still change.
                default:
                    break;
                // None blanks every displayed caption with empty strings rather than null.
                case LabelStyle.None:
                    LbVerfahrensgebuehr = "";
                    LbDifferenzVerfahrensgebuehr = "";
                    LbAnrechenbareGebuehr = "";
                    LbTerminsgebuehr = "";
                    LbZusatzgebuehr = "";
                    LbEinigungsgebuehr = "";
                    LbDifferenzEinigungsgebuehr = "";
                    LbAuslagen = "";
                    LbSonstigeKosten = "";
                    LbUmsatzsteuer = "";
                    LbSumme = "";
                    break;
                case LabelStyle.Long:
                    LbVerfahrensgebuehr = LbVerfahrensgebuehrLong;
                    LbDifferenzVerfahrensgebuehr = LbDifferenzVerfahrensgebuehrLong;
                    LbAnrechenbareGebuehr = LbAnrechenbareGebuehrLong;
                    LbTerminsgebuehr = LbTerminsgebuehrLong;
                    LbZusatzgebuehr = LbZusatzgebuehrLong;
                    LbEinigungsgebuehr = LbEinigungsgebuehrLong;
                    LbDifferenzEinigungsgebuehr = LbDifferenzEinigungsgebuehrLong;
                    LbAuslagen = LbAuslagenLong;
                    LbSonstigeKosten = LbSonstigeKostenLong;
                    LbUmsatzsteuer = LbUmsatzsteuerLong;
                    LbSumme = LbSummeLong;
                    break;
                case LabelStyle.Short:
                    LbVerfahrensgebuehr = LbVerfahrensgebuehrShort;
                    LbDifferenzVerfahrensgebuehr = LbDifferenzVerfahrensgebuehrShort;
                    LbAnrechenbareGebuehr = LbAnrechenbareGebuehrShort;
                    LbTerminsgebuehr = LbTerminsgebuehrShort;
                    LbZusatzgebuehr = LbZusatzgebuehrShort;
                    LbEinigungsgebuehr = LbEinigungsgebuehrShort;
                    LbDifferenzEinigungsgebuehr = LbDifferenzEinigungsgebuehrShort;
                    LbAuslagen = LbAuslagenShort;
                    LbSonstigeKosten = LbSonstigeKostenShort;
                    LbUmsatzsteuer = LbUmsatzsteuerShort;
                    LbSumme = LbSummeShort;
                    break;
            }
        }

        /// <summary>
        /// Fixed citation that does not depend on stage or Rechtsform; the string is returned as
        /// object, and interpolation formats it through ToString to the same text.
        /// </summary>
        private object AnrechenbareGebuehrPara()
        {
            return $"gem. Vorbem.{_nonBreakingWS}3{_nonBreakingWS}IV{_nonBreakingWS}VV{_nonBreakingWS}RVG";
        }

        /// <summary>
        /// This and the following fixed citations do not vary with Instanzstufe or Rechtsform, so
        /// their texts change only if the code changes.
        /// </summary>
        private string UmsatzsteuerPara()
        {
            return $"7008{_nonBreakingWS}VV{_nonBreakingWS}RVG";
        }

        private string SonstigeKostenPara()
        {
            return $"7000,{_nonBreakingWS}7003{_nonBreakingWS}ff{_nonBreakingWS}VV{_nonBreakingWS}RVG";
        }

        private string AuslagenPara()
        {
            return $"7001,{_nonBreakingWS}7002{_nonBreakingWS}VV{_nonBreakingWS}RVG";
        }

        private string DifferenzEinigungsgebuehrPara()
        {
            return $"1000{_nonBreakingWS}VV{_nonBreakingWS}RVG";
        }

        /// <summary>
        /// Stage 1 yields the 1003 form, stages 2 and 3 share the 1004 form, and both end with 1000
        /// VV RVG.
        /// </summary>
        private string EinigungsgebuehrPara()
        {
            // Any other stage throws InvalidOperationException naming the value, which propagates
            // out of UpdateLabelTexts to the constructor, setter or data-change handler that
            // started the rebuild.
            return Instanzstufe switch
            {
                1 => $"1003,{_nonBreakingWS}1000{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                2 or 3 => $"1004,{_nonBreakingWS}1000{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                _ => throw new System.InvalidOperationException($"Invalid {nameof(Instanzstufe)}({Instanzstufe})"),
            };
        }

        private string ZusatzgebuehrPara()
        {
            return $"1010{_nonBreakingWS}VV{_nonBreakingWS}RVG";
        }

        /// <summary>
        /// One citation per stage: 1 gives 3104, 2 gives 3202, 3 gives 3210; any other stage throws
        /// InvalidOperationException.
        /// </summary>
        private string TerminsgebuehrPara()
        {
            return Instanzstufe switch
            {
                1 => $"3104{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                2 => $"3202{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                3 => $"3210{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                _ => throw new System.InvalidOperationException($"Invalid {nameof(Instanzstufe)}({Instanzstufe})"),
            };
        }

        /// <summary>
        /// Stages 1 and 2 append "Nr. 2" joined by non-breaking spaces; stage 3 uses a different
        /// number without it.
        /// </summary>
        private string DifferenzVerfahrensgebuehrPara()
        {
            return Instanzstufe switch
            {
                1 => $"3101{_nonBreakingWS}Nr.{_nonBreakingWS}2{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                2 => $"3201{_nonBreakingWS}Nr.{_nonBreakingWS}2{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                3 => $"3209{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                _ => throw new System.InvalidOperationException($"Invalid {nameof(Instanzstufe)}({Instanzstufe})"),
            };
        }

        private string VerfahrensgebuehrPara()
        {
            // At stage 3 the text depends on Rechtsform: Rechtsform.None gives "3208, 3206 VV RVG"
            // and any other value "3206 VV RVG", which is why Rechtsform changes trigger a
            // rebuild.
            return Instanzstufe switch
            {
                1 => $"3100{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                2 => $"3200{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                3 => Rechtsform == Rechtsform.None ? $"3208,{_nonBreakingWS}3206{_nonBreakingWS}VV{_nonBreakingWS}RVG" : $"3206{_nonBreakingWS}VV{_nonBreakingWS}RVG",
                _ => throw new System.InvalidOperationException($"Invalid {nameof(Instanzstufe)}({Instanzstufe})"),
            };
        }

    }
}
