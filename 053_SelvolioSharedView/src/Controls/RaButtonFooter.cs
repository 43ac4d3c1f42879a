/*
 * A WPF button that picks between mouse and touch versions of its background and image and
 * publishes the choice through the read-only BackgroundComputed and ImageSourceComputed
 * properties. After its template is applied, the button looks for an enclosing RaWindow through
 * GetParent and binds its own InteractionType one way to that window's InteractionType. From then
 * on, each mode switch on the window reaches OnPropertyChanged, which recomputes both outputs.
 * Separately, a ControlPresentation object is created in the constructor and updated with the
 * current PresentationMode and Text whenever either of them changes.
 */
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using Selvolio.Shared.View.ControlPresentation;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls {
    public class RaButtonFooter : System.Windows.Controls.Button {
        /// <summary>
        /// Kinds of footer button. Type starts at Unknown, the enum's zero value, until code in the
        /// same assembly sets it through the internal setter.
        /// </summary>
        public enum ButtonType {
            Unknown,
            OK,
            Cancel,
            Save,
            Protocol,
            Minimize
        }

        private const double DefaultImageWidth = 20.0;
        public ButtonType Type { get; internal set; }

        /// <summary>
        /// Window found in OnApplyTemplate. It stays null when GetParent finds no RaWindow, and in
        /// that case no binding is created.
        /// </summary>
        private RaWindow _raWindow;

        /// <summary>
        /// Label text. A change re-sends the text together with PresentationMode to Presentation.
        /// </summary>
        public static readonly DependencyProperty TextProperty = 
            DependencyProperty.Register("Text",
                typeof(string),
                typeof(RaButtonFooter),
                new PropertyMetadata(string.Empty, OnTextChanged));
        public string Text {
            get => (string)GetValue(TextProperty);
            set => SetValue(TextProperty, value);
        }
        private static void OnTextChanged(DependencyObject dependencyObject, 
                                            DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs) {
            UpdatePresentationVisibilities(dependencyObject); 
        }
        
        // image
        public static readonly DependencyProperty ImageWidthProperty =
            DependencyProperty.Register("ImageWidth",
                                        typeof(double),
                                        typeof(RaButtonFooter),
                                        new PropertyMetadata(DefaultImageWidth));
        public double ImageWidth {
            get => (double)GetValue(ImageWidthProperty);
            set => SetValue(ImageWidthProperty, value);
        }
        /// <summary>
        /// ImageHeight shares the 20.0 default with ImageWidth, so an image with neither value set
        /// is laid out as 20 by 20.
        /// </summary>
        public static readonly DependencyProperty ImageHeightProperty =
            DependencyProperty.Register("ImageHeight",
                                        typeof(double),
                                        typeof(RaButtonFooter),
                                        new PropertyMetadata(DefaultImageWidth));
        public double ImageHeight {
            get => (double)GetValue(ImageHeightProperty);
            set => SetValue(ImageHeightProperty, value);
        }
        public static readonly DependencyProperty ImageSourceProperty =
            DependencyProperty.Register("ImageSource",
                                        typeof(ImageSource),
                                        typeof(RaButtonFooter),
                                        new PropertyMetadata(null));
        public ImageSource ImageSource {
            get => (ImageSource)GetValue(ImageSourceProperty);
            set => SetValue(ImageSourceProperty, value);
        }

        public static readonly DependencyProperty ImageSourceTouchProperty =
            DependencyProperty.Register("ImageSourceTouch",
                                        typeof(ImageSource),
                                        typeof(RaButtonFooter),
                                        new PropertyMetadata(null));
        public ImageSource ImageSourceTouch {
            get => (ImageSource)GetValue(ImageSourceTouchProperty);
            set => SetValue(ImageSourceTouchProperty, value);
        }

        /// <summary>
        /// The key is private, so only this class can write ImageSourceComputed. Outside code and
        /// templates can only read or bind to it. It holds null until ImageSource, ImageSourceTouch
        /// or InteractionType changes.
        /// </summary>
        private static readonly DependencyPropertyKey ImageSourceComputedPropertyKey =
            DependencyProperty.RegisterReadOnly("ImageSourceComputed",
                                                typeof(ImageSource),
                                                typeof(RaButtonFooter),
                                                new PropertyMetadata(null));
        public static readonly DependencyProperty ImageSourceComputedProperty =
            ImageSourceComputedPropertyKey.DependencyProperty;
        public ImageSource ImageSourceComputed => (ImageSource)GetValue(ImageSourceComputedProperty);

        // background
        public static readonly DependencyProperty BackgroundTouchProperty =
            DependencyProperty.Register("BackgroundTouch",
                                        typeof(Brush),
                                        typeof(RaButtonFooter),
                                        new PropertyMetadata(null));
        public Brush BackgroundTouch {
            get => (Brush)GetValue(BackgroundTouchProperty);
            set => SetValue(BackgroundTouchProperty, value);
        }

        /// <summary>
        /// Like ImageSourceComputed, this is writable only through the private key. It stays null
        /// until Background, BackgroundTouch or InteractionType changes.
        /// </summary>
        private static readonly DependencyPropertyKey BackgroundComputedPropertyKey =
            DependencyProperty.RegisterReadOnly("BackgroundComputed",
                                                typeof(Brush),
                                                typeof(RaButtonFooter),
                                                new PropertyMetadata(null));
        public static readonly DependencyProperty BackgroundComputedProperty =
            BackgroundComputedPropertyKey.DependencyProperty;
        public Brush BackgroundComputed => (Brush)GetValue(BackgroundComputedProperty);
        
        // types of interaction (mouse, touch, ..)
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register("InteractionType",
                                        typeof(InteractionType),
                                        typeof(RaButtonFooter),
                                        new PropertyMetadata(InteractionType.Mouse));
        public InteractionType InteractionType {
            get => (InteractionType)GetValue(InteractionTypeProperty);
            set => SetValue(InteractionTypeProperty, value);
        }
        
        /// <summary>
        /// RaButtonFooter presentation modes
        /// </summary>
        public ControlPresentation.ControlPresentation Presentation { get; protected set; }
        
        /// <summary>
        /// Hide or show RaButtonFooter label
        /// </summary>
        public static readonly DependencyProperty PresentationModeProperty =
            DependencyProperty.Register("PresentationMode",
                typeof(ControlPresentationMode),
                typeof(RaButtonFooter),
                new PropertyMetadata(
                    ControlPresentation.ControlPresentation.GetControlPresentationModeSetting(), OnControlPresentationModeChanged));
        public ControlPresentationMode PresentationMode{
            get => (ControlPresentationMode) GetValue(PresentationModeProperty);
            set => SetValue(PresentationModeProperty, value);
        }

        private static void OnControlPresentationModeChanged(DependencyObject dependencyObject, 
                                                             DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs) {
            UpdatePresentationVisibilities(dependencyObject);
        }

        /// <summary>
        /// Skips the update when the object is not a RaButtonFooter or when Presentation has not
        /// been created yet. Otherwise it forwards both current values, so a change to either one
        /// always re-evaluates both.
        /// </summary>
        private static void UpdatePresentationVisibilities(DependencyObject dependencyObject) {
            var raButtonFooter = dependencyObject as RaButtonFooter;
            if(raButtonFooter == null || raButtonFooter.Presentation == null) {
                return;
            }
            raButtonFooter.Presentation.Update(raButtonFooter.PresentationMode, raButtonFooter.Text);
        }

        /// <summary>
        /// Overriding the default style key makes WPF look up a style keyed by RaButtonFooter
        /// instead of reusing the Button style.
        /// </summary>
        static RaButtonFooter() {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaButtonFooter), new FrameworkPropertyMetadata(typeof(RaButtonFooter)));
        }

        /// <summary>
        /// Presentation is synced by hand here because WPF does not raise the changed callbacks for
        /// default values. Without this call, a button whose Text and PresentationMode were never
        /// set would never reach Presentation.Update.
        /// </summary>
        public RaButtonFooter() {
            Presentation = new ControlPresentation.ControlPresentation();
            Presentation.Update(PresentationMode, Text);
        }

        public override void OnApplyTemplate() {
            base.OnApplyTemplate();

            // The binding replaces any locally set InteractionType. Without a RaWindow, the value
            // stays at Mouse or whatever was set directly.
            _raWindow = this.GetParent<RaWindow>();
            if (_raWindow != null) {
                this.SetBinding(InteractionTypeProperty, new Binding {
                    Source = this._raWindow,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
            }
        }

        
        /// <summary>
        /// InteractionType appears in both checks, so a mode switch refreshes the background and
        /// the image together. For example, changing to Touch with BackgroundTouch null sets
        /// BackgroundComputed to Background.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e) {
            base.OnPropertyChanged(e);

            if (e.Property == BackgroundProperty || 
                e.Property == BackgroundTouchProperty || 
                e.Property == InteractionTypeProperty) {
                RefreshBackgroundComputed();
            }
            if(e.Property == ImageSourceProperty || 
               e.Property == ImageSourceTouchProperty || 
               e.Property == InteractionTypeProperty) {
                RefreshImageSourceComputed();
            }
        }

        /// <summary>
        /// In Mouse mode, Background is used and BackgroundTouch is ignored. In Touch mode,
        /// BackgroundTouch is used, falling back to Background when it is null. For any other
        /// InteractionType value, the previous BackgroundComputed is kept.
        /// </summary>
        private void RefreshBackgroundComputed() {
            switch (InteractionType) {
                case InteractionType.Mouse:
                    this.SetValue(BackgroundComputedPropertyKey, Background);
                    break;

                case InteractionType.Touch:
                    this.SetValue(BackgroundComputedPropertyKey, BackgroundTouch ?? Background);
                    break;

                default:
                    return;
            }
        }

        /// <summary>
        /// This follows the same rule as RefreshBackgroundComputed. Mouse uses ImageSource, Touch
        /// uses ImageSourceTouch or else ImageSource, and any other mode leaves ImageSourceComputed
        /// as it was.
        /// </summary>
        private void RefreshImageSourceComputed() {
            switch (InteractionType) {
                case InteractionType.Mouse:
                    this.SetValue(ImageSourceComputedPropertyKey, ImageSource);
                    break;

                case InteractionType.Touch:
                    this.SetValue(ImageSourceComputedPropertyKey, ImageSourceTouch ?? ImageSource);
                    break;

                default:
                    return;
            }
        }
    }
}
