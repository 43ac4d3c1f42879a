/*
 * A WPF templated control for a document footer bar that offers first, previous, next and last
 * page buttons, zoom in and out with a slider, left and right rotation, a current-page text box
 * and a page-count text. Most of its surface is dependency properties, eight of each kind, one per
 * footer button, holding enabled state, visibility, command, parameter, caption, tooltip, brushes,
 * images and image size. OnApplyTemplate looks up the named template parts, tags each footer
 * button with its ButtonType and turns its Click into the matching CLR event. It also mirrors
 * slider moves into ZoomSliderValue and ZoomChange, lets only digits into the page box and commits
 * that box on Return. Elements given as XAML content go into Children, and GetChildAtPosition
 * hit-tests under a point for a footer button. The part fields stay null until OnApplyTemplate has
 * run, and also when the template lacks a part or supplies one of another type, so every use of
 * them must be null-checked.
 */
namespace Selvolio.Shared.View.Controls
{
    using Extensions;
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Markup;
    using System.Windows.Media;

    /// <summary>
    /// These attributes only tell designers and template authors which part names and types to
    /// supply. WPF does not enforce them at runtime. The actual lookups in OnApplyTemplate use the
    /// string constants below with as-casts or is-checks, so a part of another type is treated
    /// exactly like a missing part.
    /// </summary>
    [TemplatePart(Name = PartNavBeginning, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartNavLeft, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartNavRight, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartNavEnd, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartCurrentPageTextBox, Type = typeof(RaTextBox))]
    [TemplatePart(Name = PartPagesTextBlock, Type = typeof(RaTextBlock))]
    [TemplatePart(Name = PartZoomIn, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartRotateLeft, Type = typeof(Slider))]
    [TemplatePart(Name = PartRotateRight, Type = typeof(RaButtonFooterEx))]
    [ContentProperty("Children")]
    public class RaDocumentNavigator : Control, IAddChild
    {
        #region Constants

        /// <summary>
        /// Each name must equal an x:Name in the control template, letter for letter.
        /// GetTemplateChild returns null for a name the applied template does not contain, and the
        /// matching field or handler is then skipped.
        /// </summary>
        private const string PartNavBeginning = "PART_NavBeginning";
        private const string PartNavLeft = "PART_NavLeft";
        private const string PartNavRight = "PART_NavRight";
        private const string PartNavEnd = "PART_NavEnd";
        private const string PartCurrentPageTextBox = "PART_CurrentPageTextBox";
        private const string PartPagesTextBlock = "PART_PagesTextBlock";
        private const string PartZoomIn = "PART_ZoomIn";
        /// <summary>
        /// Looked up only through the templatePart helper for ButtonType.ZoomOut, so the element
        /// carrying this name must be an RaButtonFooterEx to be wired.
        /// </summary>
        private const string PartZoomOut = "PART_ZoomOut";
        /// <summary>
        /// Looked up with an as-cast to Slider. Only when that cast succeeds does the control get
        /// the ValueChanged handler that feeds ZoomSliderValue and ZoomChange.
        /// </summary>
        private const string PartZoomSlider = "PART_ZoomSlider";
        /// <summary>
        /// Paired with ButtonType.RotateLeft in the templatePart helper, so the element with this
        /// name is wired only if it is an RaButtonFooterEx.
        /// </summary>
        private const string PartRotateLeft = "PART_RotateLeft";
        private const string PartRotateRight = "PART_RotateRight";

        /// <summary>
        /// This constant and the next one are declared as double on purpose. A double dependency
        /// property needs a boxed double as its PropertyMetadata default, or Register throws
        /// because the default value type does not match. They give every button image a 20 by 20
        /// starting size.
        /// </summary>
        private const double DefaultImageWidth = 20;
        private const double DefaultImageHeight = 20;

        #endregion Constants

        #region Fields

        /// <summary>
        /// This scratch list is replaced with a new list at the start of each GetChildAtPosition
        /// call. Both hit-test callbacks append to it, and the first entry becomes the return
        /// value, so it only holds meaningful data during and right after that call.
        /// </summary>
        private IList<System.Windows.DependencyObject> _hitTestResults;
        /// <summary>
        /// Every footer button that the templatePart helper finds is appended here. Entries are
        /// only ever added, and each OnApplyTemplate run appends the buttons it finds again.
        /// </summary>
        private readonly IList<UIElement> _ownButtons;
        /// <summary>
        /// Holds the result of the ancestor lookup done in OnApplyTemplate. It stays null before
        /// the template is applied and when no RaWindow is found above this control.
        /// </summary>
        private RaWindow _raWindow;
        /// <summary>
        /// The eight button fields are filled by the templatePart helper. Each one is null if its
        /// part is missing or is not an RaButtonFooterEx, so code that touches them must check for
        /// null first.
        /// </summary>
        private RaButtonFooterEx _raButtonNavBeginning;
        private RaButtonFooterEx _raButtonNavLeft;
        private RaButtonFooterEx _raButtonNavRight;
        private RaButtonFooterEx _raButtonNavEnd;
        private RaButtonFooterEx _raButtonZoomIn;
        private RaButtonFooterEx _raButtonZoomOut;
        private RaButtonFooterEx _raButtonRotateLeft;
        private RaButtonFooterEx _raButtonRotateRight;
        /// <summary>
        /// This is the page-number input box. The digit filter and the Return handler are attached
        /// only when the part exists and is an RaTextBox.
        /// </summary>
        private RaTextBox _raCurrentPageTextBox;
        /// <summary>
        /// This is the slider part. The control writes ZoomSliderValue from it but never pushes the
        /// Zoom properties onto it in code.
        /// </summary>
        private Slider _zoomSlider;
        /// <summary>
        /// Result of the PART_PagesTextBlock lookup. It is null if that part is missing or is not
        /// an RaTextBlock.
        /// </summary>
        private RaTextBlock _textBlock;
        /// <summary>
        /// Backing store for Children. It is created once in the constructor and never replaced, so
        /// the Children getter never returns null after construction.
        /// </summary>
        private UIElementCollection _internalChildren;

        #endregion Fields

        #region DependencyProperties

        /// <summary>
        /// A free object slot with a null default, kept apart from Children. The class's own code
        /// neither reads it nor lays it out.
        /// </summary>
        public static readonly DependencyProperty ContentProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.Content),
                typeof(Object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// The zoom range defaults to 1 through 100, and the starting value below is 10. No
        /// coercion ties the three together, so a value outside the range can be stored here.
        /// </summary>
        public static readonly DependencyProperty ZoomSliderMinimumProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ZoomSliderMinimum),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(1.0));

        public static readonly DependencyProperty ZoomSliderMaximumProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ZoomSliderMaximum),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(100.0));

        /// <summary>
        /// The slider part's ValueChanged handler writes this property. While that part exists, the
        /// property follows the slider after every move, as well as holding any value set from
        /// outside.
        /// </summary>
        public static readonly DependencyProperty ZoomSliderValueProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ZoomSliderValue),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(10.0));

        /// <summary>
        /// Defaults to true. Nothing in this class reads it; it is only a settable flag.
        /// </summary>
        public static readonly DependencyProperty IsZoomSliderEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsZoomSliderEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        /// <summary>
        /// Defaults to null, so no tick positions are supplied unless a DoubleCollection is
        /// assigned.
        /// </summary>
        public static readonly DependencyProperty ZoomSliderTicksProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ZoomSliderTicks),
                typeof(DoubleCollection),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// This is the first of eight enabled flags, one per footer button, and all eight default
        /// to true. The class's code never reads them, so they affect the buttons only through
        /// whatever binds to them.
        /// </summary>
        public static readonly DependencyProperty IsButtonNavBeginningEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonNavBeginningEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty IsButtonNavLeftEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonNavLeftEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty IsButtonNavRightEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonNavRightEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty IsButtonNavEndEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonNavEndEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty IsButtonZoomInEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonZoomInEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty IsButtonZoomOutEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonZoomOutEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty IsButtonRotateLeftEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonRotateLeftEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty IsButtonRotateRightEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsButtonRotateRightEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        /// <summary>
        /// This is the first of eight per-button Visibility properties, all defaulting to Visible.
        /// Separate Visibility properties for the zoom slider and the current-page area follow with
        /// the same default.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        public static readonly DependencyProperty ButtonNavLeftVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        public static readonly DependencyProperty ButtonNavRightVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        public static readonly DependencyProperty ButtonNavEndVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        public static readonly DependencyProperty ButtonZoomInVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        public static readonly DependencyProperty ButtonZoomOutVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        public static readonly DependencyProperty ButtonRotateLeftVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        public static readonly DependencyProperty ButtonRotateRightVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        /// <summary>
        /// This flag is for the slider as a whole and is independent of the zoom button flags, so
        /// the slider can be hidden while the buttons stay visible.
        /// </summary>
        public static readonly DependencyProperty ZoomSliderVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ZoomSliderVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        /// <summary>
        /// CurrentPageVisibility and CurrentPageTextBoxVisibility further down are separate
        /// properties with the same default. Setting one does not change the other.
        /// </summary>
        public static readonly DependencyProperty CurrentPageVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.CurrentPageVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        /// <summary>
        /// Text intended for the page-count display, null by default. The class's code does not
        /// write it, so it holds only what callers assign or bind.
        /// </summary>
        public static readonly DependencyProperty PagesTextBlockTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.PagesTextBlockText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// This is the first of eight ICommand properties, one per footer button, all null by
        /// default. The class's code never executes them. Button clicks reach listeners through the
        /// CLR events wired in OnApplyTemplate, which fire whether or not a command is set.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty ButtonNavLeftCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty ButtonNavRightCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty ButtonNavEndCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty ButtonZoomInCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty ButtonZoomOutCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty ButtonRotateLeftCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty ButtonRotateRightCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        /// <summary>
        /// These parameters pair with the commands above, one per button. They are object-typed
        /// with a null default and are not read by the class's code.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavLeftCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavRightCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavEndCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomInCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomOutCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateLeftCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateRightCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// Per-button caption strings, null by default, so a button shows no caption text unless
        /// one is supplied.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavLeftTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavRightTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavEndTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomInTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomOutTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateLeftTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateRightTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// The tooltips are typed as object, so either a plain string or a UI element can serve as
        /// a tooltip. Each default is a fixed German text string, so assign these properties to
        /// show other wording.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Erste Seite"));

        public static readonly DependencyProperty ButtonNavLeftToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Eine Seite zurück"));

        public static readonly DependencyProperty ButtonNavRightToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Eine Seite vor"));

        public static readonly DependencyProperty ButtonNavEndToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Letzte Seite"));

        public static readonly DependencyProperty ButtonZoomInToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Zoom vergrößern"));

        public static readonly DependencyProperty ButtonZoomOutToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Zoom verkleinern"));

        public static readonly DependencyProperty ButtonRotateLeftToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Dokument 90° nach links drehen"));

        public static readonly DependencyProperty ButtonRotateRightToolTipProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightToolTip),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("Dokument 90° nach rechts drehen"));

        /// <summary>
        /// Per-button brushes, one for each of the eight footer buttons, all null by default and
        /// not read by the class's code.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavLeftBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavRightBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavEndBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomInBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomOutBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateLeftBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateRightBackgroundTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightBackgroundTouch),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// The first image for each button, null by default. These pair with the ImageSourceTouch
        /// set further down, which has the same eight entries.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavLeftImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavRightImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavEndImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomInImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomOutImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateLeftImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateRightImageSourceProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightImageSource),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// A second image per button, next to the plain ImageSource set. All eight are null by
        /// default.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavLeftImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavRightImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonNavEndImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomInImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonZoomOutImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateLeftImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonRotateRightImageSourceTouchProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightImageSourceTouch),
                typeof(ImageSource),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// All eight heights start at DefaultImageHeight, which is 20. Because the metadata default
        /// is a double, a button image that is never configured is 20 units high.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        public static readonly DependencyProperty ButtonNavLeftImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        public static readonly DependencyProperty ButtonNavRightImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        public static readonly DependencyProperty ButtonNavEndImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        public static readonly DependencyProperty ButtonZoomInImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        public static readonly DependencyProperty ButtonZoomOutImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        public static readonly DependencyProperty ButtonRotateLeftImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        public static readonly DependencyProperty ButtonRotateRightImageHeightProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightImageHeight),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageHeight));

        /// <summary>
        /// All eight widths start at DefaultImageWidth, which is 20, with the same double-typed
        /// default rule as the heights.
        /// </summary>
        public static readonly DependencyProperty ButtonNavBeginningImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavBeginningImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        public static readonly DependencyProperty ButtonNavLeftImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavLeftImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        public static readonly DependencyProperty ButtonNavRightImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavRightImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        public static readonly DependencyProperty ButtonNavEndImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonNavEndImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        public static readonly DependencyProperty ButtonZoomInImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomInImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        public static readonly DependencyProperty ButtonZoomOutImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonZoomOutImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        public static readonly DependencyProperty ButtonRotateLeftImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateLeftImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        public static readonly DependencyProperty ButtonRotateRightImageWidthProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.ButtonRotateRightImageWidth),
                typeof(double),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(DefaultImageWidth));

        /// <summary>
        /// One border brush for all buttons rather than one per button, null by default.
        /// </summary>
        public static readonly DependencyProperty BorderBrushButtonProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.BorderBrushButton),
                typeof(Brush),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// Defaults to true. The text box part's own handlers do not check this flag.
        /// </summary>
        public static readonly DependencyProperty IsCurrentPageTextBoxEnabledProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.IsCurrentPageTextBoxEnabled),
                typeof(bool),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty CurrentPageTextBoxVisibilityProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.CurrentPageTextBoxVisibility),
                typeof(Visibility),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(Visibility.Visible));

        /// <summary>
        /// Command slot for page jumps, null by default. The Return handler updates
        /// CurrentPageTextBoxText but does not execute this command itself.
        /// </summary>
        public static readonly DependencyProperty GotoPageCommandProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.GotoPageCommand),
                typeof(ICommand),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(default(ICommand)));

        public static readonly DependencyProperty CurrentPageCommandParameterProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.CurrentPageCommandParameter),
                typeof(object),
                typeof(RaDocumentNavigator),
                new PropertyMetadata(null));

        /// <summary>
        /// Starts as "1". On Return the box's current text is copied here unchanged, so it holds
        /// whatever digits were typed, including leading zeros such as "007". No range check
        /// against the page count happens in this class.
        /// </summary>
        public static readonly DependencyProperty CurrentPageTextBoxTextProperty =
            DependencyProperty.Register(
                nameof(RaDocumentNavigator.CurrentPageTextBoxText),
                typeof(string),
                typeof(RaDocumentNavigator),
                new PropertyMetadata("1"));

        #endregion DependencyProperties

        #region GetSet

        /// <summary>
        /// Returns the collection built in the constructor. With ContentProperty set to Children,
        /// elements written as XAML content of this control are added here.
        /// </summary>
        public UIElementCollection Children { get { return _internalChildren; } }

        /// <summary>
        /// Wrapper over ContentProperty. As with all wrappers here, bindings and styles call
        /// SetValue directly and bypass this setter.
        /// </summary>
        public Object Content
        {
            get { return (Object)GetValue(ContentProperty); }
            set { SetValue(ContentProperty, value); }
        }

        /// <summary>
        /// Exposes the field that OnApplyTemplate assigns directly. It reads null until the
        /// template has been applied, or when no RaWindow is found.
        /// </summary>
        public RaWindow RaWindow
        {
            get { return _raWindow; }
            private set { _raWindow = value; }
        }

        #region ZoomSlider

        /// <summary>
        /// The CLR wrappers in this class only call GetValue and SetValue. WPF bindings, styles and
        /// animations skip them, so logic added inside a wrapper would not run for bound changes
        /// and belongs in a property-changed callback instead.
        /// </summary>
        public double ZoomSliderMinimum
        {
            get { return (double)GetValue(ZoomSliderMinimumProperty); }
            set { SetValue(ZoomSliderMinimumProperty, value); }
        }

        public double ZoomSliderMaximum
        {
            get { return (double)GetValue(ZoomSliderMaximumProperty); }
            set { SetValue(ZoomSliderMaximumProperty, value); }
        }

        /// <summary>
        /// Reading this after a slider move returns the slider's new value, because the
        /// ValueChanged handler writes it before raising ZoomChange.
        /// </summary>
        public double ZoomSliderValue
        {
            get { return (double)GetValue(ZoomSliderValueProperty); }
            set { SetValue(ZoomSliderValueProperty, value); }
        }

        public bool IsZoomSliderEnabled
        {
            get { return (bool)GetValue(IsZoomSliderEnabledProperty); }
            set { SetValue(IsZoomSliderEnabledProperty, value); }
        }

        public DoubleCollection ZoomSliderTicks
        {
            get { return (DoubleCollection)GetValue(ZoomSliderTicksProperty); }
            set { SetValue(ZoomSliderTicksProperty, value); }
        }

        #endregion ZoomSlider

        /// <summary>
        /// One enabled flag per footer button. Each simply reads or writes its dependency property,
        /// with no coercion or side effects.
        /// </summary>
        public bool IsButtonNavBeginningEnabled { get { return (bool)GetValue(IsButtonNavBeginningEnabledProperty); } set { SetValue(IsButtonNavBeginningEnabledProperty, value); } }
        public bool IsButtonNavLeftEnabled { get { return (bool)GetValue(IsButtonNavLeftEnabledProperty); } set { SetValue(IsButtonNavLeftEnabledProperty, value); } }
        public bool IsButtonNavRightEnabled { get { return (bool)GetValue(IsButtonNavRightEnabledProperty); } set { SetValue(IsButtonNavRightEnabledProperty, value); } }
        public bool IsButtonNavEndEnabled { get { return (bool)GetValue(IsButtonNavEndEnabledProperty); } set { SetValue(IsButtonNavEndEnabledProperty, value); } }
        public bool IsButtonZoomInEnabled { get { return (bool)GetValue(IsButtonZoomInEnabledProperty); } set { SetValue(IsButtonZoomInEnabledProperty, value); } }
        public bool IsButtonZoomOutEnabled { get { return (bool)GetValue(IsButtonZoomOutEnabledProperty); } set { SetValue(IsButtonZoomOutEnabledProperty, value); } }
        public bool IsButtonRotateLeftEnabled { get { return (bool)GetValue(IsButtonRotateLeftEnabledProperty); } set { SetValue(IsButtonRotateLeftEnabledProperty, value); } }
        public bool IsButtonRotateRightEnabled { get { return (bool)GetValue(IsButtonRotateRightEnabledProperty); } set { SetValue(IsButtonRotateRightEnabledProperty, value); } }

        /// <summary>
        /// One Visibility per footer button, read and written straight through to the dependency
        /// properties.
        /// </summary>
        public Visibility ButtonNavBeginningVisibility { get { return (Visibility)GetValue(ButtonNavBeginningVisibilityProperty); } set { SetValue(ButtonNavBeginningVisibilityProperty, value); } }
        public Visibility ButtonNavLeftVisibility { get { return (Visibility)GetValue(ButtonNavLeftVisibilityProperty); } set { SetValue(ButtonNavLeftVisibilityProperty, value); } }
        public Visibility ButtonNavRightVisibility { get { return (Visibility)GetValue(ButtonNavRightVisibilityProperty); } set { SetValue(ButtonNavRightVisibilityProperty, value); } }
        public Visibility ButtonNavEndVisibility { get { return (Visibility)GetValue(ButtonNavEndVisibilityProperty); } set { SetValue(ButtonNavEndVisibilityProperty, value); } }
        public Visibility ButtonZoomInVisibility { get { return (Visibility)GetValue(ButtonZoomInVisibilityProperty); } set { SetValue(ButtonZoomInVisibilityProperty, value); } }
        public Visibility ButtonZoomOutVisibility { get { return (Visibility)GetValue(ButtonZoomOutVisibilityProperty); } set { SetValue(ButtonZoomOutVisibilityProperty, value); } }
        public Visibility ButtonRotateLeftVisibility { get { return (Visibility)GetValue(ButtonRotateLeftVisibilityProperty); } set { SetValue(ButtonRotateLeftVisibilityProperty, value); } }
        public Visibility ButtonRotateRightVisibility { get { return (Visibility)GetValue(ButtonRotateRightVisibilityProperty); } set { SetValue(ButtonRotateRightVisibilityProperty, value); } }

        public Visibility ZoomSliderVisibility { get { return (Visibility)GetValue(ZoomSliderVisibilityProperty); } set { SetValue(ZoomSliderVisibilityProperty, value); } }
        public Visibility CurrentPageVisibility { get { return (Visibility)GetValue(CurrentPageVisibilityProperty); } set { SetValue(CurrentPageVisibilityProperty, value); } }

        public string PagesTextBlockText { get { return (string)GetValue(PagesTextBlockTextProperty); } set { SetValue(PagesTextBlockTextProperty, value); } }

        /// <summary>
        /// The per-button commands, read and written straight through. The class's own click wiring
        /// does not call them.
        /// </summary>
        public ICommand ButtonNavBeginningCommand { get { return (ICommand)GetValue(ButtonNavBeginningCommandProperty); } set { SetValue(ButtonNavBeginningCommandProperty, value); } }
        public ICommand ButtonNavLeftCommand { get { return (ICommand)GetValue(ButtonNavLeftCommandProperty); } set { SetValue(ButtonNavLeftCommandProperty, value); } }
        public ICommand ButtonNavRightCommand { get { return (ICommand)GetValue(ButtonNavRightCommandProperty); } set { SetValue(ButtonNavRightCommandProperty, value); } }
        public ICommand ButtonNavEndCommand { get { return (ICommand)GetValue(ButtonNavEndCommandProperty); } set { SetValue(ButtonNavEndCommandProperty, value); } }
        public ICommand ButtonZoomInCommand { get { return (ICommand)GetValue(ButtonZoomInCommandProperty); } set { SetValue(ButtonZoomInCommandProperty, value); } }
        public ICommand ButtonZoomOutCommand { get { return (ICommand)GetValue(ButtonZoomOutCommandProperty); } set { SetValue(ButtonZoomOutCommandProperty, value); } }
        public ICommand ButtonRotateLeftCommand { get { return (ICommand)GetValue(ButtonRotateLeftCommandProperty); } set { SetValue(ButtonRotateLeftCommandProperty, value); } }
        public ICommand ButtonRotateRightCommand { get { return (ICommand)GetValue(ButtonRotateRightCommandProperty); } set { SetValue(ButtonRotateRightCommandProperty, value); } }

        public object ButtonNavBeginningCommandParameter { get { return GetValue(ButtonNavBeginningCommandParameterProperty); } set { SetValue(ButtonNavBeginningCommandParameterProperty, value); } }
        public object ButtonNavLeftCommandParameter { get { return GetValue(ButtonNavLeftCommandParameterProperty); } set { SetValue(ButtonNavLeftCommandParameterProperty, value); } }
        public object ButtonNavRightCommandParameter { get { return GetValue(ButtonNavRightCommandParameterProperty); } set { SetValue(ButtonNavRightCommandParameterProperty, value); } }
        public object ButtonNavEndCommandParameter { get { return GetValue(ButtonNavEndCommandParameterProperty); } set { SetValue(ButtonNavEndCommandParameterProperty, value); } }
        public object ButtonZoomInCommandParameter { get { return GetValue(ButtonZoomInCommandParameterProperty); } set { SetValue(ButtonZoomInCommandParameterProperty, value); } }
        public object ButtonZoomOutCommandParameter { get { return GetValue(ButtonZoomOutCommandParameterProperty); } set { SetValue(ButtonZoomOutCommandParameterProperty, value); } }
        public object ButtonRotateLeftCommandParameter { get { return GetValue(ButtonRotateLeftCommandParameterProperty); } set { SetValue(ButtonRotateLeftCommandParameterProperty, value); } }
        public object ButtonRotateRightCommandParameter { get { return GetValue(ButtonRotateRightCommandParameterProperty); } set { SetValue(ButtonRotateRightCommandParameterProperty, value); } }

        public string ButtonNavBeginningText { get { return (string)GetValue(ButtonNavBeginningTextProperty); } set { SetValue(ButtonNavBeginningTextProperty, value); } }
        public string ButtonNavLeftText { get { return (string)GetValue(ButtonNavLeftTextProperty); } set { SetValue(ButtonNavLeftTextProperty, value); } }
        public string ButtonNavRightText { get { return (string)GetValue(ButtonNavRightTextProperty); } set { SetValue(ButtonNavRightTextProperty, value); } }
        public string ButtonNavEndText { get { return (string)GetValue(ButtonNavEndTextProperty); } set { SetValue(ButtonNavEndTextProperty, value); } }
        public string ButtonZoomInText { get { return (string)GetValue(ButtonZoomInTextProperty); } set { SetValue(ButtonZoomInTextProperty, value); } }
        public string ButtonZoomOutText { get { return (string)GetValue(ButtonZoomOutTextProperty); } set { SetValue(ButtonZoomOutTextProperty, value); } }
        public string ButtonRotateLeftText { get { return (string)GetValue(ButtonRotateLeftTextProperty); } set { SetValue(ButtonRotateLeftTextProperty, value); } }
        public string ButtonRotateRightText { get { return (string)GetValue(ButtonRotateRightTextProperty); } set { SetValue(ButtonRotateRightTextProperty, value); } }

        /// <summary>
        /// Object-typed tooltip wrappers. The getters return the stored object uncast, so callers
        /// may receive a string or an element.
        /// </summary>
        public object ButtonNavBeginningToolTip { get { return GetValue(ButtonNavBeginningToolTipProperty); } set { SetValue(ButtonNavBeginningToolTipProperty, value); } }
        public object ButtonNavLeftToolTip { get { return GetValue(ButtonNavLeftToolTipProperty); } set { SetValue(ButtonNavLeftToolTipProperty, value); } }
        public object ButtonNavRightToolTip { get { return GetValue(ButtonNavRightToolTipProperty); } set { SetValue(ButtonNavRightToolTipProperty, value); } }
        public object ButtonNavEndToolTip { get { return GetValue(ButtonNavEndToolTipProperty); } set { SetValue(ButtonNavEndToolTipProperty, value); } }
        public object ButtonZoomInToolTip { get { return GetValue(ButtonZoomInToolTipProperty); } set { SetValue(ButtonZoomInToolTipProperty, value); } }
        public object ButtonZoomOutToolTip { get { return GetValue(ButtonZoomOutToolTipProperty); } set { SetValue(ButtonZoomOutToolTipProperty, value); } }
        public object ButtonRotateLeftToolTip { get { return GetValue(ButtonRotateLeftToolTipProperty); } set { SetValue(ButtonRotateLeftToolTipProperty, value); } }
        public object ButtonRotateRightToolTip { get { return GetValue(ButtonRotateRightToolTipProperty); } set { SetValue(ButtonRotateRightToolTipProperty, value); } }

        public Brush ButtonNavBeginningBackgroundTouch { get { return (Brush)GetValue(ButtonNavBeginningBackgroundTouchProperty); } set { SetValue(ButtonNavBeginningBackgroundTouchProperty, value); } }
        public Brush ButtonNavLeftBackgroundTouch { get { return (Brush)GetValue(ButtonNavLeftBackgroundTouchProperty); } set { SetValue(ButtonNavLeftBackgroundTouchProperty, value); } }
        public Brush ButtonNavRightBackgroundTouch { get { return (Brush)GetValue(ButtonNavRightBackgroundTouchProperty); } set { SetValue(ButtonNavRightBackgroundTouchProperty, value); } }
        public Brush ButtonNavEndBackgroundTouch { get { return (Brush)GetValue(ButtonNavEndBackgroundTouchProperty); } set { SetValue(ButtonNavEndBackgroundTouchProperty, value); } }
        public Brush ButtonZoomInBackgroundTouch { get { return (Brush)GetValue(ButtonZoomInBackgroundTouchProperty); } set { SetValue(ButtonZoomInBackgroundTouchProperty, value); } }
        public Brush ButtonZoomOutBackgroundTouch { get { return (Brush)GetValue(ButtonZoomOutBackgroundTouchProperty); } set { SetValue(ButtonZoomOutBackgroundTouchProperty, value); } }
        public Brush ButtonRotateLeftBackgroundTouch { get { return (Brush)GetValue(ButtonRotateLeftBackgroundTouchProperty); } set { SetValue(ButtonRotateLeftBackgroundTouchProperty, value); } }
        public Brush ButtonRotateRightBackgroundTouch { get { return (Brush)GetValue(ButtonRotateRightBackgroundTouchProperty); } set { SetValue(ButtonRotateRightBackgroundTouchProperty, value); } }

        public ImageSource ButtonNavBeginningImageSource { get { return (ImageSource)GetValue(ButtonNavBeginningImageSourceProperty); } set { SetValue(ButtonNavBeginningImageSourceProperty, value); } }
        public ImageSource ButtonNavLeftImageSource { get { return (ImageSource)GetValue(ButtonNavLeftImageSourceProperty); } set { SetValue(ButtonNavLeftImageSourceProperty, value); } }
        public ImageSource ButtonNavRightImageSource { get { return (ImageSource)GetValue(ButtonNavRightImageSourceProperty); } set { SetValue(ButtonNavRightImageSourceProperty, value); } }
        public ImageSource ButtonNavEndImageSource { get { return (ImageSource)GetValue(ButtonNavEndImageSourceProperty); } set { SetValue(ButtonNavEndImageSourceProperty, value); } }
        public ImageSource ButtonZoomInImageSource { get { return (ImageSource)GetValue(ButtonZoomInImageSourceProperty); } set { SetValue(ButtonZoomInImageSourceProperty, value); } }
        public ImageSource ButtonZoomOutImageSource { get { return (ImageSource)GetValue(ButtonZoomOutImageSourceProperty); } set { SetValue(ButtonZoomOutImageSourceProperty, value); } }
        public ImageSource ButtonRotateLeftImageSource { get { return (ImageSource)GetValue(ButtonRotateLeftImageSourceProperty); } set { SetValue(ButtonRotateLeftImageSourceProperty, value); } }
        public ImageSource ButtonRotateRightImageSource { get { return (ImageSource)GetValue(ButtonRotateRightImageSourceProperty); } set { SetValue(ButtonRotateRightImageSourceProperty, value); } }

        public ImageSource ButtonNavBeginningImageSourceTouch { get { return (ImageSource)GetValue(ButtonNavBeginningImageSourceTouchProperty); } set { SetValue(ButtonNavBeginningImageSourceTouchProperty, value); } }
        public ImageSource ButtonNavLeftImageSourceTouch { get { return (ImageSource)GetValue(ButtonNavLeftImageSourceTouchProperty); } set { SetValue(ButtonNavLeftImageSourceTouchProperty, value); } }
        public ImageSource ButtonNavRightImageSourceTouch { get { return (ImageSource)GetValue(ButtonNavRightImageSourceTouchProperty); } set { SetValue(ButtonNavRightImageSourceTouchProperty, value); } }
        public ImageSource ButtonNavEndImageSourceTouch { get { return (ImageSource)GetValue(ButtonNavEndImageSourceTouchProperty); } set { SetValue(ButtonNavEndImageSourceTouchProperty, value); } }
        public ImageSource ButtonZoomInImageSourceTouch { get { return (ImageSource)GetValue(ButtonZoomInImageSourceTouchProperty); } set { SetValue(ButtonZoomInImageSourceTouchProperty, value); } }
        public ImageSource ButtonZoomOutImageSourceTouch { get { return (ImageSource)GetValue(ButtonZoomOutImageSourceTouchProperty); } set { SetValue(ButtonZoomOutImageSourceTouchProperty, value); } }
        public ImageSource ButtonRotateLeftImageSourceTouch { get { return (ImageSource)GetValue(ButtonRotateLeftImageSourceTouchProperty); } set { SetValue(ButtonRotateLeftImageSourceTouchProperty, value); } }
        public ImageSource ButtonRotateRightImageSourceTouch { get { return (ImageSource)GetValue(ButtonRotateRightImageSourceTouchProperty); } set { SetValue(ButtonRotateRightImageSourceTouchProperty, value); } }

        /// <summary>
        /// Height and width wrappers return doubles with no clamping, so negative or NaN values
        /// pass through unchanged.
        /// </summary>
        public double ButtonNavBeginningImageHeight { get { return (double)GetValue(ButtonNavBeginningImageHeightProperty); } set { SetValue(ButtonNavBeginningImageHeightProperty, value); } }
        public double ButtonNavLeftImageHeight { get { return (double)GetValue(ButtonNavLeftImageHeightProperty); } set { SetValue(ButtonNavLeftImageHeightProperty, value); } }
        public double ButtonNavRightImageHeight { get { return (double)GetValue(ButtonNavRightImageHeightProperty); } set { SetValue(ButtonNavRightImageHeightProperty, value); } }
        public double ButtonNavEndImageHeight { get { return (double)GetValue(ButtonNavEndImageHeightProperty); } set { SetValue(ButtonNavEndImageHeightProperty, value); } }
        public double ButtonZoomInImageHeight { get { return (double)GetValue(ButtonZoomInImageHeightProperty); } set { SetValue(ButtonZoomInImageHeightProperty, value); } }
        public double ButtonZoomOutImageHeight { get { return (double)GetValue(ButtonZoomOutImageHeightProperty); } set { SetValue(ButtonZoomOutImageHeightProperty, value); } }
        public double ButtonRotateLeftImageHeight { get { return (double)GetValue(ButtonRotateLeftImageHeightProperty); } set { SetValue(ButtonRotateLeftImageHeightProperty, value); } }
        public double ButtonRotateRightImageHeight { get { return (double)GetValue(ButtonRotateRightImageHeightProperty); } set { SetValue(ButtonRotateRightImageHeightProperty, value); } }

        public double ButtonNavBeginningImageWidth { get { return (double)GetValue(ButtonNavBeginningImageWidthProperty); } set { SetValue(ButtonNavBeginningImageWidthProperty, value); } }
        public double ButtonNavLeftImageWidth { get { return (double)GetValue(ButtonNavLeftImageWidthProperty); } set { SetValue(ButtonNavLeftImageWidthProperty, value); } }
        public double ButtonNavRightImageWidth { get { return (double)GetValue(ButtonNavRightImageWidthProperty); } set { SetValue(ButtonNavRightImageWidthProperty, value); } }
        public double ButtonNavEndImageWidth { get { return (double)GetValue(ButtonNavEndImageWidthProperty); } set { SetValue(ButtonNavEndImageWidthProperty, value); } }
        public double ButtonZoomInImageWidth { get { return (double)GetValue(ButtonZoomInImageWidthProperty); } set { SetValue(ButtonZoomInImageWidthProperty, value); } }
        public double ButtonZoomOutImageWidth { get { return (double)GetValue(ButtonZoomOutImageWidthProperty); } set { SetValue(ButtonZoomOutImageWidthProperty, value); } }
        public double ButtonRotateLeftImageWidth { get { return (double)GetValue(ButtonRotateLeftImageWidthProperty); } set { SetValue(ButtonRotateLeftImageWidthProperty, value); } }
        public double ButtonRotateRightImageWidth { get { return (double)GetValue(ButtonRotateRightImageWidthProperty); } set { SetValue(ButtonRotateRightImageWidthProperty, value); } }

        public Brush BorderBrushButton { get { return (Brush)GetValue(BorderBrushButtonProperty); } set { SetValue(BorderBrushButtonProperty, value); } }

        public bool IsCurrentPageTextBoxEnabled { get { return (bool)GetValue(IsCurrentPageTextBoxEnabledProperty); } set { SetValue(IsCurrentPageTextBoxEnabledProperty, value); } }
        public Visibility CurrentPageTextBoxVisibility { get { return (Visibility)GetValue(CurrentPageTextBoxVisibilityProperty); } set { SetValue(CurrentPageTextBoxVisibilityProperty, value); } }

        public ICommand GotoPageCommand { get { return (ICommand)GetValue(GotoPageCommandProperty); } set { SetValue(GotoPageCommandProperty, value); } }
        public object CurrentPageCommandParameter { get { return GetValue(CurrentPageCommandParameterProperty); } set { SetValue(CurrentPageCommandParameterProperty, value); } }
        /// <summary>
        /// Written by the Return handler in OnApplyTemplate. Code that listens for page commits can
        /// observe changes to this property.
        /// </summary>
        public string CurrentPageTextBoxText { get { return (string)GetValue(CurrentPageTextBoxTextProperty); } set { SetValue(CurrentPageTextBoxTextProperty, value); } }

        #endregion GetSet

        #region Events

        /// <summary>
        /// These plain events are raised from the matching footer button's Click. The sender is
        /// this navigator, not the button, and the args are EventArgs.Empty. An event never fires
        /// if its button part was missing when the template was applied.
        /// </summary>
        public event EventHandler ButtonNavBeginningClick;
        public event EventHandler ButtonNavLeftClick;
        public event EventHandler ButtonNavRightClick;
        public event EventHandler ButtonNavEndClick;
        public event EventHandler ButtonRotateLeftClick;
        public event EventHandler ButtonRotateRightClick;
        public event EventHandler ButtonZoomInClick;
        public event EventHandler ButtonZoomOutClick;
        /// <summary>
        /// Forwards the slider's own RoutedPropertyChangedEventArgs unchanged. For a move from 10
        /// to 25, handlers get OldValue 10 and NewValue 25, with the navigator as sender.
        /// </summary>
        public event RoutedPropertyChangedEventHandler<double> ZoomChange;

        #endregion Events

        #region Initialization

        /// <summary>
        /// Overriding the default style key makes WPF look up the theme style keyed by this type.
        /// That style supplies the template that OnApplyTemplate searches for its parts.
        /// </summary>
        static RaDocumentNavigator()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaDocumentNavigator),
               new FrameworkPropertyMetadata(typeof(RaDocumentNavigator)));
        }

        /// <summary>
        /// Both collections must exist before any XAML content is added or any template is applied,
        /// since AddChild writes to Children and OnApplyTemplate writes to _ownButtons.
        /// </summary>
        public RaDocumentNavigator()
        {
            // Passing this control as both visual parent and logical parent means every element
            // added to Children is attached to this control in both the visual and the logical
            // tree.
            this._internalChildren = new UIElementCollection(this, this);
            this._ownButtons = new List<UIElement>();
        }

        /// <summary>
        /// The pattern check drops any value that is not a UIElement, such as a string or a data
        /// object, without an error. Only UIElements reach Children.
        /// </summary>
        public void AddChild(Object value)
        {
            if (!(value is UIElement uiElement))
                return;

            Children.Add(uiElement);
        }

        public void AddText(string text)
        {
        }

        /// <summary>
        /// The base call comes first, after which the template's named parts can be found. The
        /// method defines two local helpers, resolves the parent window, wires the eight footer
        /// buttons in a fixed order, then the slider, the pages text block and the page text box.
        /// Each part is optional, and a missing one only leaves its field null. A new template or
        /// another call attaches fresh handlers to whatever parts are found.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Maps a ButtonType to the event raised for it. The Click handlers of all eight
            // buttons share this one helper, each passing its own type.
            Action<RaButtonFooterEx.ButtonType> raiseButtonClick = (RaButtonFooterEx.ButtonType type) =>
            {
                // The event's current delegate is copied into a local, so the null check and the
                // invoke further down act on the same snapshot even if a handler is removed in
                // between.
                EventHandler handledEvent = null;

                switch (type)
                {
                    case RaButtonFooterEx.ButtonType.NavBeginning:
                        handledEvent = ButtonNavBeginningClick;
                        break;

                    case RaButtonFooterEx.ButtonType.NavLeft:
                        handledEvent = ButtonNavLeftClick;
                        break;

                    case RaButtonFooterEx.ButtonType.NavRight:
                        handledEvent = ButtonNavRightClick;
                        break;

                    case RaButtonFooterEx.ButtonType.NavEnd:
                        handledEvent = ButtonNavEndClick;
                        break;

                    case RaButtonFooterEx.ButtonType.RotateLeft:
                        handledEvent = ButtonRotateLeftClick;
                        break;

                    case RaButtonFooterEx.ButtonType.RotateRight:
                        handledEvent = ButtonRotateRightClick;
                        break;

                    case RaButtonFooterEx.ButtonType.ZoomIn:
                        handledEvent = ButtonZoomInClick;
                        break;

                    case RaButtonFooterEx.ButtonType.ZoomOut:
                        handledEvent = ButtonZoomOutClick;
                        break;

                    // An enum value without a case leaves the local null, so nothing is raised for
                    // it.
                    default:
                        break;
                }

                // With no subscribers the delegate is null and the call does nothing, so clicking
                // a wired button with no listener is harmless.
                handledEvent?.Invoke(this, EventArgs.Empty);
            };

            // Resolves the template part for a ButtonType, records it, tags it with that type and
            // hooks its Click to raiseButtonClick. It returns null when the part is absent or not
            // an RaButtonFooterEx.
            Func<RaButtonFooterEx.ButtonType, RaButtonFooterEx> templatePart = (RaButtonFooterEx.ButtonType type) =>
            {
                string name = string.Empty;

                switch (type)
                {
                    case RaButtonFooterEx.ButtonType.NavBeginning:
                        name = PartNavBeginning;
                        break;

                    case RaButtonFooterEx.ButtonType.NavLeft:
                        name = PartNavLeft;
                        break;

                    case RaButtonFooterEx.ButtonType.NavRight:
                        name = PartNavRight;
                        break;

                    case RaButtonFooterEx.ButtonType.NavEnd:
                        name = PartNavEnd;
                        break;

                    case RaButtonFooterEx.ButtonType.RotateLeft:
                        name = PartRotateLeft;
                        break;

                    case RaButtonFooterEx.ButtonType.RotateRight:
                        name = PartRotateRight;
                        break;

                    case RaButtonFooterEx.ButtonType.ZoomIn:
                        name = PartZoomIn;
                        break;

                    case RaButtonFooterEx.ButtonType.ZoomOut:
                        name = PartZoomOut;
                        break;

                    default:
                        break;
                }

                // Looks up the part by name in the applied template. It can only succeed after
                // base.OnApplyTemplate has run.
                DependencyObject child = GetTemplateChild(name);

                // The is-check rejects both null and elements of another type. In either case the
                // caller's field becomes null, nothing is added to _ownButtons and no Click
                // handler is attached.
                if (!(child is RaButtonFooterEx))
                    return null;

                RaButtonFooterEx raButton = (child as RaButtonFooterEx);
                // The button is added to _ownButtons before its Type is set and its handler
                // attached, so _ownButtons lists every found button in the order the calls below
                // are made.
                _ownButtons.Add(raButton);

                // Tags the button with the same ButtonType that was used to find it, so its Type
                // and its part name always agree. For example, PART_NavEnd gets ButtonType.NavEnd.
                raButton.Type = type;

                // The lambda captures this call's type argument, so each button raises its own
                // event. Clicking the PART_NavRight button calls raiseButtonClick with NavRight,
                // which invokes ButtonNavRightClick.
                raButton.Click += (o, e) =>
                {
                    raiseButtonClick(type);
                };

                return raButton;
            };

            // Resolves an RaWindow above this control through the extension helper. The result is
            // null-checked right after, so a navigator hosted outside an RaWindow still works.
            _raWindow = FrameworkElementExtension.GetParent<RaWindow>(this);

            if (_raWindow != null)
            {
                _raWindow.StateChanged += (o, e) =>
                {
                };
            }

            // The call order fixes the order of _ownButtons: NavBeginning, NavLeft, NavRight,
            // NavEnd, RotateLeft, RotateRight, ZoomIn, ZoomOut, skipping any missing part.
            _raButtonNavBeginning = templatePart(RaButtonFooterEx.ButtonType.NavBeginning);
            _raButtonNavLeft = templatePart(RaButtonFooterEx.ButtonType.NavLeft);
            _raButtonNavRight = templatePart(RaButtonFooterEx.ButtonType.NavRight);
            _raButtonNavEnd = templatePart(RaButtonFooterEx.ButtonType.NavEnd);
            _raButtonRotateLeft = templatePart(RaButtonFooterEx.ButtonType.RotateLeft);
            _raButtonRotateRight = templatePart(RaButtonFooterEx.ButtonType.RotateRight);
            _raButtonZoomIn = templatePart(RaButtonFooterEx.ButtonType.ZoomIn);
            _raButtonZoomOut = templatePart(RaButtonFooterEx.ButtonType.ZoomOut);

            // The as-cast gives null both for a missing part and for a non-Slider element. In
            // either case ZoomSliderValue and ZoomChange are never updated from a slider.
            _zoomSlider = GetTemplateChild(PartZoomSlider) as Slider;

            if (_zoomSlider != null)
            {
                // Runs on every value change of the slider, whether the user dragged it or code
                // set its value, and each change triggers both the property write and the event.
                _zoomSlider.ValueChanged += (o, e) =>
                {
                    // The property is written before the event is raised, so ZoomChange handlers
                    // that read ZoomSliderValue already see the new value. For a move from 10 to
                    // 25, the property holds 25 when ZoomChange fires.
                    ZoomSliderValue = e.NewValue;
                    ZoomChange?.Invoke(this, e);
                };
            }

            // The as-cast stores null if the part is missing or is not an RaTextBlock.
            _textBlock = GetTemplateChild(PartPagesTextBlock) as RaTextBlock;

            // Both input handlers below attach only when the part is an RaTextBox. Without it,
            // CurrentPageTextBoxText changes only when set from outside.
            _raCurrentPageTextBox = GetTemplateChild(PartCurrentPageTextBox) as RaTextBox;
            if (_raCurrentPageTextBox != null)
            {
                // PreviewTextInput fires before the typed text reaches the box, and setting
                // Handled to true cancels the insertion.
                _raCurrentPageTextBox.PreviewTextInput += (o, e) =>
                {
                    // The pattern matches any run of characters outside 0 to 9. Typing "7" finds
                    // no match, so Handled is false and the digit is inserted. Typing "a" matches
                    // and is blocked. A composed chunk like "1a" also matches, so the whole chunk
                    // is blocked, digit included.
                    e.Handled = new Regex("[^0-9]+").IsMatch(e.Text);
                };

                // Only Return commits the box's text. Other keys just edit the box, so
                // CurrentPageTextBoxText keeps its last committed value until the next Return.
                _raCurrentPageTextBox.KeyDown += (o, e) =>
                {
                    if(e.Key == Key.Return)
                    {
                        // Copies the box's text as it stands, with no parsing or trimming. Typing
                        // 12 and pressing Return stores "12".
                        CurrentPageTextBoxText = _raCurrentPageTextBox.Text;
                    }
                };
            }

        }

        /// <summary>
        /// Returns the first element recorded while hit-testing this control at pt, or null if
        /// nothing was recorded. The point is taken in this control's own coordinate space, because
        /// this control is the reference visual of the hit test.
        /// </summary>
        public DependencyObject GetChildAtPosition(Point pt)
        {
            // A fresh list per call keeps results from an earlier call from leaking into this one.
            _hitTestResults = new List<DependencyObject>();

            // The filter callback decides per visual whether to test it, skip it or stop. The
            // result callback receives visuals that were actually hit, and both callbacks can
            // append to the shared list.
            VisualTreeHelper.HitTest(this,
                                     MyHitTestFilter,
                                     MyHitTestResult,
                                     new PointHitTestParameters(pt));

            // Only the first recorded entry counts. Any later entries, from whichever callback
            // added them, are ignored.
            return _hitTestResults.Count == 0 ? null : _hitTestResults[0];
        }

        /// <summary>
        /// Filters the walk so that only RaButtonFooterEx elements are recorded; every other visual
        /// is passed over while its children are still searched.
        /// </summary>
        private HitTestFilterBehavior MyHitTestFilter(DependencyObject o)
        {
            // Compares exact runtime types, so an instance of a class derived from
            // RaButtonFooterEx does not match and is walked through like any other visual.
            if (o.GetType() != typeof(RaButtonFooterEx))
            {
                // ContinueSkipSelf leaves this visual out of the result but still descends into
                // its children, so the search goes down through panels and borders to nested
                // buttons.
                return HitTestFilterBehavior.ContinueSkipSelf;
            }
            else
            {
                // Records the first matching button the filter reaches, then Stop ends the whole
                // hit test, so the filter records at most one button per call.
                _hitTestResults.Add(o);
                return HitTestFilterBehavior.Stop;
            }
        }

        /// <summary>
        /// Records the visual reported as hit and returns Stop, so at most one result comes from
        /// this callback per call.
        /// </summary>
        private HitTestResultBehavior MyHitTestResult(HitTestResult result)
        {
            _hitTestResults.Add(result.VisualHit);
            return HitTestResultBehavior.Stop;
        }

        #endregion Initialization
    }
}
