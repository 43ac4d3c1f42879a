/*
 * Provides a templated window footer that shows OK, Cancel, Protocol and Save buttons, a minimize
 * part, a maximize toggle and a panel for caller-supplied elements. Each footer button's text,
 * image, image size, visibility, tooltip, command and touch styling are stored as dependency
 * properties, and the class itself reads none of them. OnApplyTemplate looks up the named template
 * parts and tells each button its role. It forwards button clicks to the footer's own events,
 * keeps the maximize toggle in step with the ancestor RaWindow, and moves elements added before
 * the template existed into the template's panel. GetChildAtPosition hit-tests a point and reports
 * the footer button found there.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using galvolin.common.ramain;
using Selvolio.Shared.View.Extensions;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>Window footer with buttons.</summary>
    [ContentProperty("Children")]
    [TemplatePart(Name = PartRaNewButtonFooterOk, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartRaNewButtonFooterCancel, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartRaButtonMinimize, Type = typeof(RaButton))]
    [TemplatePart(Name = PartRaNewToggleButtonMaximize, Type = typeof(RaToggleButtonEx))]
    [TemplatePart(Name = PartRaNewButtonFooterProtocol, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartRaNewButtonFooterSave, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartStackPanelChildren, Type = typeof(StackPanel))]
    public class RaWindowFooterEx : Control, IAddChild, IRAButtonFooterContainer
    {
        #region Constants

        /// <summary>
        /// Names of the template parts that OnApplyTemplate looks up. They must match the element
        /// names in the control template; a part that is absent, or has a different type, is
        /// skipped.
        /// </summary>
        private const string PartRaNewButtonFooterOk = "PART_RaNewButtonFooterOk";
        private const string PartRaNewButtonFooterCancel = "PART_RaNewButtonFooterCancel";
        private const string PartRaButtonMinimize = "PART_RaButtonMinimize";
        private const string PartRaNewToggleButtonMaximize = "PART_RaNewToggleButtonMaximize";
        private const string PartRaNewButtonFooterProtocol = "PART_RaNewButtonFooterProtocol";
        private const string PartRaNewButtonFooterSave = "PART_RaNewButtonFooterSave";
        private const string PartStackPanelChildren = "PART_StackPanelChildren";
        /// <summary>
        /// Default image width in device-independent units, used as the metadata default of the Ok,
        /// Cancel, Save and Protocol image width properties.
        /// </summary>
        private const double DefaultImageWidth = 20.0;
        /// <summary>
        /// Default image height, shared the same way by the four image height properties.
        /// </summary>
        private const double DefaultImageHeight = 20.0;

        #endregion

        #region Events

        /// <summary>Event called when Ok button was clicked.</summary>
        public event EventHandler ButtonOkClick;

        /// <summary>Raises the OkClick event.</summary>
        private void RaiseButtonOkClick()
        {
            // With no subscribers the click is simply dropped. The sender is the footer, not the
            // button that was clicked, so handlers cannot tell the buttons apart by sender and
            // need the separate events.
            ButtonOkClick?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Event called when Cancel button was clicked.</summary>
        public event EventHandler ButtonCancelClick;

        /// <summary>Raises the CancelClick event.</summary>
        private void RaiseButtonCancelClick()
        {
            ButtonCancelClick?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Event called when Protocol button was clicked.</summary>
        public event EventHandler ButtonProtocolClick;

        /// <summary>Raises the ProtocolClick event.</summary>
        private void RaiseButtonProtocolClick()
        {
            ButtonProtocolClick?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Event called when Save button was clicked.</summary>
        public event EventHandler ButtonSaveClick;

        /// <summary>Raises the SaveClick event.</summary>
        private void RaiseButtonSaveClick()
        {
            ButtonSaveClick?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Event called when template is applied.</summary>
        public event EventHandler TemplateApplied;

        #endregion

        #region Properties

        /// <summary>
        /// Queries the runtime on every access and caches nothing. The result is true when the
        /// string from get_RADat(249) contains a capital "I", and string.Contains compares
        /// case-sensitively. This is a plain CLR property with no change notification, so a binding
        /// to it does not update if the runtime value changes later.
        /// </summary>
        public bool IsUsingTextMode
        {
            get { return RARuntime.Instance.get_RADat(249).Contains("I"); }
        }

        /// <summary>
        /// Visibility for the minimize part. Like every dependency property here, it has no change
        /// callback, so setting it has no effect inside this class's code.
        /// </summary>
        public Visibility ButtonMinimizeVisibility
        {
            get => (Visibility)GetValue(ButtonMinimizeVisibilityProperty);
            set => SetValue(ButtonMinimizeVisibilityProperty, value);
        }

        public static readonly DependencyProperty ButtonMinimizeVisibilityProperty =
            DependencyProperty.Register("ButtonMinimizeVisibility", typeof(Visibility), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(Visibility.Visible));

        /// <summary>
        /// Visibility for the maximize toggle. It defaults to Visible, the same as the minimize
        /// part.
        /// </summary>
        public Visibility ButtonMaximizeVisibility
        {
            get => (Visibility)GetValue(ButtonMaximizeVisibilityProperty);
            set => SetValue(ButtonMaximizeVisibilityProperty, value);
        }

        public static readonly DependencyProperty ButtonMaximizeVisibilityProperty =
            DependencyProperty.Register("ButtonMaximizeVisibility", typeof(Visibility), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(Visibility.Visible));

        /// <summary>
        /// Command for the OK button. The class never executes it. It is independent of
        /// ButtonOkClick, which OnApplyTemplate raises from the button's Click event.
        /// </summary>
        public ICommand ButtonOkCommand
        {
            get => (ICommand)GetValue(ButtonOkCommandProperty);
            set => SetValue(ButtonOkCommandProperty, value);
        }

        public static readonly DependencyProperty ButtonOkCommandProperty =
            DependencyProperty.Register("ButtonOkCommand", typeof(ICommand), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// Parameter passed with ButtonOkCommand. It defaults to null and is typed object, so any
        /// value is accepted.
        /// </summary>
        public object ButtonOkCommandParameter
        {
            get => GetValue(ButtonOkCommandParameterProperty);
            set => SetValue(ButtonOkCommandParameterProperty, value);
        }

        public static readonly DependencyProperty ButtonOkCommandParameterProperty =
            DependencyProperty.Register("ButtonOkCommandParameter", typeof(object), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// Image for the OK button. It defaults to null, meaning no image is set.
        /// </summary>
        public ImageSource ButtonOkImageSource
        {
            get => (ImageSource)GetValue(ButtonOkImageSourceProperty);
            set => SetValue(ButtonOkImageSourceProperty, value);
        }

        public static readonly DependencyProperty ButtonOkImageSourceProperty =
            DependencyProperty.Register("ButtonOkImageSource", typeof(ImageSource), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// OK image width, defaulting to 20. No validation callback is registered, so any double,
        /// including a negative value or NaN, is stored as given.
        /// </summary>
        public double ButtonOkImageWidth
        {
            get => (double)GetValue(ButtonOkImageWidthProperty);
            set => SetValue(ButtonOkImageWidthProperty, value);
        }

        public static readonly DependencyProperty ButtonOkImageWidthProperty =
            DependencyProperty.Register("ButtonOkImageWidth", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageWidth));

        public double ButtonOkImageHeight
        {
            get => (double)GetValue(ButtonOkImageHeightProperty);
            set => SetValue(ButtonOkImageHeightProperty, value);
        }

        public static readonly DependencyProperty ButtonOkImageHeightProperty =
            DependencyProperty.Register("ButtonOkImageHeight", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageHeight));

        /// <summary>
        /// Label text for the OK button. It defaults to the string literal registered below.
        /// </summary>
        public string ButtonOkText
        {
            get => (string)GetValue(ButtonOkTextProperty);
            set => SetValue(ButtonOkTextProperty, value);
        }

        public static readonly DependencyProperty ButtonOkTextProperty =
            DependencyProperty.Register("ButtonOkText", typeof(string), typeof(RaWindowFooterEx), new PropertyMetadata("OK"));

        /// <summary>
        /// OK and Cancel default to Visible, while Save and Protocol default to Collapsed and must
        /// be switched on explicitly.
        /// </summary>
        public Visibility ButtonOkVisibility
        {
            get => (Visibility)GetValue(ButtonOkVisibilityProperty);
            set => SetValue(ButtonOkVisibilityProperty, value);
        }

        public static readonly DependencyProperty ButtonOkVisibilityProperty =
            DependencyProperty.Register("ButtonOkVisibility", typeof(Visibility), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(Visibility.Visible));

        /// <summary>
        /// The tooltip is typed object, so it can hold plain text or any tooltip content. The
        /// default is a string.
        /// </summary>
        public object ButtonOkToolTip
        {
            get => GetValue(ButtonOkToolTipProperty);
            set => SetValue(ButtonOkToolTipProperty, value);
        }

        public static readonly DependencyProperty ButtonOkToolTipProperty =
            DependencyProperty.Register("ButtonOkToolTip", typeof(object), typeof(RaWindowFooterEx), new PropertyMetadata("OK + Schließen"));

        /// <summary>
        /// Background brush for touch presentation of the OK button. It defaults to null and is not
        /// read by this class.
        /// </summary>
        public Brush ButtonOkBackgroundTouch
        {
            get => (Brush)GetValue(ButtonOkBackgroundTouchProperty);
            set => SetValue(ButtonOkBackgroundTouchProperty, value);
        }

        public static readonly DependencyProperty ButtonOkBackgroundTouchProperty =
            DependencyProperty.Register("ButtonOkBackgroundTouch", typeof(Brush), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// Image for touch presentation of the OK button. It is kept separate from
        /// ButtonOkImageSource.
        /// </summary>
        public ImageSource ButtonOkImageSourceTouch
        {
            get => (ImageSource)GetValue(ButtonOkImageSourceTouchProperty);
            set => SetValue(ButtonOkImageSourceTouchProperty, value);
        }

        public static readonly DependencyProperty ButtonOkImageSourceTouchProperty =
            DependencyProperty.Register("ButtonOkImageSourceTouch", typeof(ImageSource), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// The Cancel properties mirror the OK group: command, parameter, image, image size, text,
        /// visibility, tooltip and touch styling, each with its own default.
        /// </summary>
        public ICommand ButtonCancelCommand
        {
            get => (ICommand)GetValue(ButtonCancelCommandProperty);
            set => SetValue(ButtonCancelCommandProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelCommandProperty =
            DependencyProperty.Register("ButtonCancelCommand", typeof(ICommand), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        public object ButtonCancelCommandParameter
        {
            get => GetValue(ButtonCancelCommandParameterProperty);
            set => SetValue(ButtonCancelCommandParameterProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelCommandParameterProperty =
            DependencyProperty.Register("ButtonCancelCommandParameter", typeof(object), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        public ImageSource ButtonCancelImageSource
        {
            get => (ImageSource)GetValue(ButtonCancelImageSourceProperty);
            set => SetValue(ButtonCancelImageSourceProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelImageSourceProperty =
            DependencyProperty.Register("ButtonCancelImageSource", typeof(ImageSource), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// Cancel image width, defaulting to 20 like the other buttons.
        /// </summary>
        public double ButtonCancelImageWidth
        {
            get => (double)GetValue(ButtonCancelImageWidthProperty);
            set => SetValue(ButtonCancelImageWidthProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelImageWidthProperty =
            DependencyProperty.Register("ButtonCancelImageWidth", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageWidth));

        public double ButtonCancelImageHeight
        {
            get => (double)GetValue(ButtonCancelImageHeightProperty);
            set => SetValue(ButtonCancelImageHeightProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelImageHeightProperty =
            DependencyProperty.Register("ButtonCancelImageHeight", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageHeight));

        public string ButtonCancelText
        {
            get => (string)GetValue(ButtonCancelTextProperty);
            set => SetValue(ButtonCancelTextProperty, value);
        }

        /// <summary>
        /// Cancel differs from OK only in its default text and tooltip.
        /// </summary>
        public static readonly DependencyProperty ButtonCancelTextProperty =
            DependencyProperty.Register("ButtonCancelText", typeof(string), typeof(RaWindowFooterEx), new PropertyMetadata("Abbruch"));

        public Visibility ButtonCancelVisibility
        {
            get => (Visibility)GetValue(ButtonCancelVisibilityProperty);
            set => SetValue(ButtonCancelVisibilityProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelVisibilityProperty =
            DependencyProperty.Register("ButtonCancelVisibility", typeof(Visibility), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(Visibility.Visible));

        public object ButtonCancelToolTip
        {
            get => GetValue(ButtonCancelToolTipProperty);
            set => SetValue(ButtonCancelToolTipProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelToolTipProperty =
            DependencyProperty.Register("ButtonCancelToolTip", typeof(object), typeof(RaWindowFooterEx),
                                        new PropertyMetadata("Abbruch + Schließen"));

        /// <summary>
        /// Touch background for the Cancel button, defaulting to null.
        /// </summary>
        public Brush ButtonCancelBackgroundTouch
        {
            get => (Brush)GetValue(ButtonCancelBackgroundTouchProperty);
            set => SetValue(ButtonCancelBackgroundTouchProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelBackgroundTouchProperty =
            DependencyProperty.Register("ButtonCancelBackgroundTouch", typeof(Brush), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        public ImageSource ButtonCancelImageSourceTouch
        {
            get => (ImageSource)GetValue(ButtonCancelImageSourceTouchProperty);
            set => SetValue(ButtonCancelImageSourceTouchProperty, value);
        }

        public static readonly DependencyProperty ButtonCancelImageSourceTouchProperty =
            DependencyProperty.Register("ButtonCancelImageSourceTouch", typeof(ImageSource), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// The Save group has no touch brush or touch image properties, unlike OK and Cancel.
        /// </summary>
        public ICommand ButtonSaveCommand
        {
            get => (ICommand)GetValue(ButtonSaveCommandProperty);
            set => SetValue(ButtonSaveCommandProperty, value);
        }

        public static readonly DependencyProperty ButtonSaveCommandProperty =
            DependencyProperty.Register("ButtonSaveCommand", typeof(ICommand), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        public object ButtonSaveCommandParameter
        {
            get => GetValue(ButtonSaveCommandParameterProperty);
            set => SetValue(ButtonSaveCommandParameterProperty, value);
        }

        public static readonly DependencyProperty ButtonSaveCommandParameterProperty =
            DependencyProperty.Register("ButtonSaveCommandParameter", typeof(object), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        public ImageSource ButtonSaveImageSource
        {
            get => (ImageSource)GetValue(ButtonSaveImageSourceProperty);
            set => SetValue(ButtonSaveImageSourceProperty, value);
        }

        public static readonly DependencyProperty ButtonSaveImageSourceProperty =
            DependencyProperty.Register("ButtonSaveImageSource", typeof(ImageSource), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// Save image height. It is declared before the width but uses the same 20-unit default.
        /// </summary>
        public double ButtonSaveImageHeight
        {
            get => (double)GetValue(ButtonSaveImageHeightProperty);
            set => SetValue(ButtonSaveImageHeightProperty, value);
        }

        public static readonly DependencyProperty ButtonSaveImageHeightProperty =
            DependencyProperty.Register("ButtonSaveImageHeight", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageHeight));

        public double ButtonSaveImageWidth
        {
            get => (double)GetValue(ButtonSaveImageWidthProperty);
            set => SetValue(ButtonSaveImageWidthProperty, value);
        }

        public static readonly DependencyProperty ButtonSaveImageWidthProperty =
            DependencyProperty.Register("ButtonSaveImageWidth", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageWidth));

        public string ButtonSaveText
        {
            get => (string)GetValue(ButtonSaveTextProperty);
            set => SetValue(ButtonSaveTextProperty, value);
        }

        /// <summary>
        /// Default label text for the Save button.
        /// </summary>
        public static readonly DependencyProperty ButtonSaveTextProperty =
            DependencyProperty.Register("ButtonSaveText", typeof(string), typeof(RaWindowFooterEx), new PropertyMetadata("Senden an"));

        public Visibility ButtonSaveVisibility
        {
            get => (Visibility)GetValue(ButtonSaveVisibilityProperty);
            set => SetValue(ButtonSaveVisibilityProperty, value);
        }

        /// <summary>
        /// Collapsed by default, so the Save button takes no layout space unless a caller makes it
        /// visible.
        /// </summary>
        public static readonly DependencyProperty ButtonSaveVisibilityProperty =
            DependencyProperty.Register("ButtonSaveVisibility", typeof(Visibility), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(Visibility.Collapsed));

        public object ButtonSaveToolTip
        {
            get => GetValue(ButtonSaveToolTipProperty);
            set => SetValue(ButtonSaveToolTipProperty, value);
        }

        public static readonly DependencyProperty ButtonSaveToolTipProperty =
            DependencyProperty.Register("ButtonSaveToolTip", typeof(object), typeof(RaWindowFooterEx), new PropertyMetadata("Speichern"));

        /// <summary>
        /// The Protocol group has the same shape as the Save group and also has no touch
        /// properties.
        /// </summary>
        public ICommand ButtonProtocolCommand
        {
            get => (ICommand)GetValue(ButtonProtocolCommandProperty);
            set => SetValue(ButtonProtocolCommandProperty, value);
        }

        public static readonly DependencyProperty ButtonProtocolCommandProperty =
            DependencyProperty.Register("ButtonProtocolCommand", typeof(ICommand), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        public object ButtonProtocolCommandParameter
        {
            get => GetValue(ButtonProtocolCommandParameterProperty);
            set => SetValue(ButtonProtocolCommandParameterProperty, value);
        }

        public static readonly DependencyProperty ButtonProtocolCommandParameterProperty =
            DependencyProperty.Register("ButtonProtocolCommandParameter", typeof(object), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        public ImageSource ButtonProtocolImageSource
        {
            get => (ImageSource)GetValue(ButtonProtocolImageSourceProperty);
            set => SetValue(ButtonProtocolImageSourceProperty, value);
        }

        public static readonly DependencyProperty ButtonProtocolImageSourceProperty =
            DependencyProperty.Register("ButtonProtocolImageSource", typeof(ImageSource), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// Protocol image height, defaulting to 20.
        /// </summary>
        public double ButtonProtocolImageHeight
        {
            get => (double)GetValue(ButtonProtocolImageHeightProperty);
            set => SetValue(ButtonProtocolImageHeightProperty, value);
        }

        public static readonly DependencyProperty ButtonProtocolImageHeightProperty =
            DependencyProperty.Register("ButtonProtocolImageHeight", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageHeight));

        public double ButtonProtocolImageWidth
        {
            get => (double)GetValue(ButtonProtocolImageWidthProperty);
            set => SetValue(ButtonProtocolImageWidthProperty, value);
        }

        public static readonly DependencyProperty ButtonProtocolImageWidthProperty =
            DependencyProperty.Register("ButtonProtocolImageWidth", typeof(double), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(DefaultImageWidth));

        public string ButtonProtocolText
        {
            get => (string)GetValue(ButtonProtocolTextProperty);
            set => SetValue(ButtonProtocolTextProperty, value);
        }

        public static readonly DependencyProperty ButtonProtocolTextProperty =
            DependencyProperty.Register("ButtonProtocolText", typeof(string), typeof(RaWindowFooterEx), new PropertyMetadata("Protokoll"));

        public Visibility ButtonProtocolVisibility
        {
            get => (Visibility)GetValue(ButtonProtocolVisibilityProperty);
            set => SetValue(ButtonProtocolVisibilityProperty, value);
        }

        /// <summary>
        /// Collapsed by default, like Save.
        /// </summary>
        public static readonly DependencyProperty ButtonProtocolVisibilityProperty =
            DependencyProperty.Register("ButtonProtocolVisibility", typeof(Visibility), typeof(RaWindowFooterEx),
                                        new PropertyMetadata(Visibility.Collapsed));

        /// <summary>
        /// Protocol tooltip, with its own default string.
        /// </summary>
        public object ButtonProtocolToolTip
        {
            get => GetValue(ButtonProtocolToolTipProperty);
            set => SetValue(ButtonProtocolToolTipProperty, value);
        }

        public static readonly DependencyProperty ButtonProtocolToolTipProperty =
            DependencyProperty.Register("ButtonProtocolToolTip", typeof(object), typeof(RaWindowFooterEx),
                                        new PropertyMetadata("Protokoll anzeigen"));

        /// <summary>
        /// Holds children added before the template is applied. It is replaced by the template
        /// panel's collection once that panel is found, and set to null at that point.
        /// </summary>
        UIElementCollection _internalChildren;
        /// <summary>
        /// Resolves to whichever collection currently owns the children. Before the template is
        /// applied, or when the template has no panel part, that is the internal collection. After
        /// the panel is found, it is the panel's Children, so later additions go straight into the
        /// visible panel.
        /// </summary>
        public UIElementCollection Children
        {
            get
            {
                return _stackPanelChildren != null ? _stackPanelChildren.Children : _internalChildren;
            }
        }

        /// <summary>
        /// Generic content slot. It is registered with a null default and is not read by this
        /// class.
        /// </summary>
        public object Content
        {
            get => GetValue(ContentProperty);
            set => SetValue(ContentProperty, value);
        }

        public static readonly DependencyProperty ContentProperty =
            DependencyProperty.Register("Content", typeof(object), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        /// <summary>
        /// The ancestor window found during OnApplyTemplate. It is null before the template is
        /// applied and when the footer is not inside a RaWindow.
        /// </summary>
        public RaWindow RaWindow
        {
            get
            {
                return _raWindow;
            }
            private set
            {
                _raWindow = value;
            }
        }

        /// <summary>
        /// Border brush for the buttons, defaulting to null. It is exposed here but not read in
        /// code.
        /// </summary>
        public Brush BorderBrushButton
        {
            get => (Brush)GetValue(BorderBrushButtonProperty);
            set => SetValue(BorderBrushButtonProperty, value);
        }

        public static readonly DependencyProperty BorderBrushButtonProperty =
            DependencyProperty.Register("BorderBrushButton", typeof(Brush), typeof(RaWindowFooterEx), new PropertyMetadata(null));

        #endregion

        #region Variables

        /// <summary>
        /// References to template parts, reassigned on every OnApplyTemplate call. A field stays
        /// null when its part is missing.
        /// </summary>
        RaWindow _raWindow;
        RaButtonFooterEx _raButtonFooterExOk;
        RaButtonFooterEx _raButtonFooterExCancel;
        RaButtonFooterEx _raButtonFooterExProtocol;
        RaButtonFooterEx _raButtonFooterExSave;
        RaToggleButtonEx _raToggleButtonMaximize;
        StackPanel _stackPanelChildren;

        /// <summary>
        /// Collects the footer parts found in the template. The class only appends to this list.
        /// </summary>
        IList<UIElement> _ownButtons;
        /// <summary>
        /// Recreated on each GetChildAtPosition call and filled by the two hit-test callbacks.
        /// </summary>
        IList<DependencyObject> _hitTestResults;

        #endregion

        #region Constructor

        /// <summary>
        /// The internal collection uses this control as both visual and logical parent, so children
        /// declared in XAML through the Children content property have an owner before any template
        /// exists. _ownButtons is created here because OnApplyTemplate adds to it without checking
        /// for null.
        /// </summary>
        public RaWindowFooterEx()
        {
            _internalChildren = new UIElementCollection(this, this);
            _ownButtons = new List<UIElement>();
        }

        #endregion

        #region Methods

        /// <summary>
        /// Overrides the default style key so WPF looks up the theme style keyed by this type,
        /// which supplies the template parts. Without it, the Control base style would apply and no
        /// parts would be found.
        /// </summary>
        static RaWindowFooterEx()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaWindowFooterEx), new FrameworkPropertyMetadata(typeof(RaWindowFooterEx)));
        }

        /// <summary>
        /// Values that are not UIElements are ignored silently. Accepted elements go to whichever
        /// collection Children currently returns.
        /// </summary>
        public void AddChild(object value)
        {
            if (value is UIElement v)
            {
                Children.Add(v);
            }
        }

        /// <summary>
        /// Text content is rejected, so loose text placed as content in XAML throws
        /// NotSupportedException.
        /// </summary>
        public void AddText(string text)
        {
            throw new NotSupportedException();
        }

        public override void OnApplyTemplate()
        {
            // The base implementation runs first, before the template children are queried.
            base.OnApplyTemplate();

            // Finds the ancestor RaWindow and subscribes to its StateChanged event so the maximize
            // toggle can follow later state changes.
            _raWindow = this.GetParent<RaWindow>();
            if (_raWindow != null)
            {
                _raWindow.StateChanged += window_StateChanged;
            }

            // Each footer button follows the same pattern. It is looked up by name and cast with
            // "as", so a missing or differently typed part gives null and is skipped. Found
            // buttons are recorded, told their role through Type, and have Click forwarded to the
            // matching footer event.
            _raButtonFooterExOk = this.GetTemplateChild(PartRaNewButtonFooterOk) as RaButtonFooterEx;
            if (_raButtonFooterExOk != null)
            {
                _ownButtons.Add(_raButtonFooterExOk);
                _raButtonFooterExOk.Type = RaButtonFooterEx.ButtonType.OK;
                _raButtonFooterExOk.Click += (o, e) =>
                {
                    RaiseButtonOkClick();
                };
            }
            _raButtonFooterExCancel = this.GetTemplateChild(PartRaNewButtonFooterCancel) as RaButtonFooterEx;
            if (_raButtonFooterExCancel != null)
            {
                _ownButtons.Add(_raButtonFooterExCancel);
                _raButtonFooterExCancel.Type = RaButtonFooterEx.ButtonType.Cancel;
                _raButtonFooterExCancel.Click += (o, e) =>
                {
                    RaiseButtonCancelClick();
                };
            }
            _raButtonFooterExProtocol = this.GetTemplateChild(PartRaNewButtonFooterProtocol) as RaButtonFooterEx;
            if (_raButtonFooterExProtocol != null)
            {
                _ownButtons.Add(_raButtonFooterExProtocol);
                _raButtonFooterExProtocol.Type = RaButtonFooterEx.ButtonType.Protocol;
                _raButtonFooterExProtocol.Click += (o, e) =>
                {
                    RaiseButtonProtocolClick();
                };
            }
            _raButtonFooterExSave = this.GetTemplateChild(PartRaNewButtonFooterSave) as RaButtonFooterEx;
            if (_raButtonFooterExSave != null)
            {
                _ownButtons.Add(_raButtonFooterExSave);
                _raButtonFooterExSave.Type = RaButtonFooterEx.ButtonType.Save;
                _raButtonFooterExSave.Click += (o, e) =>
                {
                    RaiseButtonSaveClick();
                };
            }
            // The minimize part is kept only in a local variable and gets its role, but no click
            // forwarding is set up here.
            var raButtonFooterExMinimize = this.GetTemplateChild(PartRaButtonMinimize) as RaButtonFooterEx;
            if (raButtonFooterExMinimize != null)
            {
                _ownButtons.Add(raButtonFooterExMinimize);
                raButtonFooterExMinimize.Type = RaButtonFooterEx.ButtonType.Minimize;
            }
            // The toggle is recorded only when a parent window exists as well. It is set to
            // checked if the window is already maximized; otherwise its template state is left
            // unchanged.
            _raToggleButtonMaximize = this.GetTemplateChild(PartRaNewToggleButtonMaximize) as RaToggleButtonEx;
            if (_raToggleButtonMaximize != null && _raWindow != null)
            {
                _ownButtons.Add(_raToggleButtonMaximize);
                if (_raWindow.WindowState == WindowState.Maximized)
                {
                    _raToggleButtonMaximize.IsChecked = true;
                }
            }

            // Each element must be removed from the internal collection before being added to the
            // panel, because a WPF element can have only one visual parent. Taking index 0 until
            // the collection is empty keeps the order: children A, B and C end up in the panel as
            // A, B, C. Setting the field to null then switches Children over to the panel.
            _stackPanelChildren = this.GetTemplateChild(PartStackPanelChildren) as StackPanel;
            if (_stackPanelChildren != null)
            {
                while (_internalChildren.Count > 0)
                {
                    var v = _internalChildren[0];
                    _internalChildren.Remove(v);
                    _stackPanelChildren.Children.Add(v);
                }
                _internalChildren = null;
            }

            // Raised last, so handlers see every part looked up and every early child already
            // inside the panel.
            TemplateApplied?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Minimized states are ignored, so the toggle keeps the state the window had before
        /// minimizing. For example, Maximized then Minimized leaves it checked; a later change to
        /// Maximized sets it to true, and a change to Normal sets it to false.
        /// </summary>
        void window_StateChanged(object sender, EventArgs e)
        {
            if (_raToggleButtonMaximize != null)
            {
                var raWindow = (RaWindow)sender;
                if (raWindow.WindowState == WindowState.Minimized)
                {
                    return;
                }
                _raToggleButtonMaximize.IsChecked = raWindow.WindowState == WindowState.Maximized;
            }
        }

        /// <summary>
        /// Matches only the exact type through GetType(), so subclasses of RaButtonFooterEx are not
        /// matched. A match is recorded and Stop ends the whole hit test. Other elements return
        /// ContinueSkipSelf, which keeps testing their descendants but does not report the element
        /// itself.
        /// </summary>
        HitTestFilterBehavior MyHitTestFilter(DependencyObject o)
        {
            if (o.GetType() == typeof(RaButtonFooterEx))
            {
                _hitTestResults.Add(o);
                return HitTestFilterBehavior.Stop;
            }
            return HitTestFilterBehavior.ContinueSkipSelf;
        }

        /// <summary>
        /// The point is in this control's coordinates, since the footer is the reference visual.
        /// The method returns the first entry recorded by either callback, or null when nothing was
        /// recorded. A fresh list is made on each call, so results from an earlier call never leak
        /// into this one.
        /// </summary>
        public DependencyObject GetChildAtPosition(Point pt)
        {
            _hitTestResults = new List<DependencyObject>();
            VisualTreeHelper.HitTest(this, MyHitTestFilter, MyHitTestResult, new PointHitTestParameters(pt));
            if (_hitTestResults.Count > 0)
                return _hitTestResults[0];
            return null;
        }

        /// <summary>
        /// Records the reported visual and stops at the first one, which is the topmost hit.
        /// </summary>
        private HitTestResultBehavior MyHitTestResult(HitTestResult result)
        {
            _hitTestResults.Add(result.VisualHit);
            return HitTestResultBehavior.Stop;
        }

        #endregion
    }
}
