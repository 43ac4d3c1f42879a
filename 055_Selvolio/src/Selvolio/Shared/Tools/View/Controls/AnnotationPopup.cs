namespace Selvolio.Shared.Tools.View.Controls
{
    using Selvolio.Shared.Tools.EventArgs;
    using pdftron.PDF;
    using pdftron.PDF.Annots;
    using pdftron.PDF.Tools;
    using pdftron.PDF.Tools.Utilities;
    using System;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Media;
    using Size = System.Windows.Size;
    using Point = System.Windows.Point;
    
    /// <summary>
    /// An AnnotationPopup can be seen as the UI equivalent of a Popup annotation. It 
    /// is rendered on top of other markup and is positioned and sized according to the
    /// Popup annotation's Rect. It serves as a basic Popup which displays text that is 
    /// linked to the Popup annotation's parent markup. Note that a Popup can be a child
    /// of only one markup.
    /// </summary>
    [TemplatePart(Name = PartMainBorder, Type = typeof(Border))]
    [TemplatePart(Name = PartMinimizeBorder, Type = typeof(Border))]
    [TemplatePart(Name = PartMainTextBox, Type = typeof(TextBox))]
    [TemplatePart(Name = PartTitleTextBlock, Type = typeof(TextBlock))]
    [TemplatePart(Name = PartDateTextBlock, Type = typeof(TextBlock))]
    public class AnnotationPopup : Control
    {
        #region Template Parts Names

        /// <summary>
        /// The name of a template part that represents a <see cref="MainBorder"/>.
        /// </summary>
        /// <returns>
        /// The name of a template part that represents a <see cref="MainBorder"/>.
        /// </returns>
        public const string PartMainBorder = "PART_MainBorder";

        /// <summary>
        /// The name of a template part that represents a <see cref="MinimizeBorder"/>.
        /// </summary>
        /// <returns>
        /// The name of a template part that represents a <see cref="MinimizeBorder"/>.
        /// </returns>
        public const string PartMinimizeBorder = "PART_MinimizeBorder";

        /// <summary>
        /// The name of a template part that represents a <see cref="MainTextBox"/>.
        /// </summary>
        /// <returns>
        /// The name of a template part that represents a <see cref="MainTextBox"/>.
        /// </returns>
        public const string PartMainTextBox = "PART_MainTextBox";

        /// <summary>
        /// The name of a template part that represents a <see cref="TitleTextBlock"/>.
        /// </summary>
        /// <returns>
        /// The name of a template part that represents a <see cref="TitleTextBlock"/>.
        /// </returns>
        public const string PartTitleTextBlock = "PART_TitleTextBlock";

        /// <summary>
        /// The name of a template part that represents a <see cref="DateTextBlock"/>.
        /// </summary>
        /// <returns>
        /// The name of a template part that represents a <see cref="DateTextBlock"/>.
        /// </returns>
        public const string PartDateTextBlock = "PART_DateTextBlock";

        #endregion

        #region Static Fields

        /// <summary>
        /// Constant specifying the default width of an AnnotationPopup
        /// </summary>
        protected const int DefaultWidth = 200;

        /// <summary>
        /// Constant specifying the default height of an AnnotationPopup
        /// </summary>
        protected const int DefaultHeight = 193;

        /// <summary>
        /// Constant specifying the default offset from the bottom left cornder of parentMarkup
        /// </summary>
        protected const int DefaultOffset = 50;

        /// <summary>
        /// Constant specifying the base width of the lead line arrow
        /// </summary>
        protected const int DefaultArrowBaseWidth = 20;

        /// <summary>
        /// The default layout for the datetime
        /// </summary>
        public const string DateTimeFormat = "dd.MM.yyyy HH:mm";

        #endregion

        #region Fields

        /// <summary>
        /// Holds the reference to the Template Part
        /// </summary>
        private Border _mainBorder;

        /// <summary>
        /// Holds the reference to the Template Part
        /// </summary>
        private Border _minimizeBorder;

        /// <summary>
        /// Holds the reference to the Template Part
        /// </summary>
        private TextBox _mainTextBox;

        /// <summary>
        /// Holds the reference to the Template Part
        /// </summary>
        private TextBlock _titleTextBlock;

        /// <summary>
        /// Holds the reference to the Template Part
        /// </summary>
        private TextBlock _dateTextBlock;

        /// <summary>
        /// Specifies if the user is dragging the popup. This would be triggered with a mouse event, a single stylus event
        /// or a single manipulation event.
        /// </summary>
        protected bool IsDragging;

        /// <summary>
        /// Specifies if the user clicked the minimize AnnotationPopup.
        /// </summary>
        protected bool IsMinimizeClick;

        /// <summary>
        /// Specifies if the current operation involves more than 1 stylus manipulation; that is two or more fingers together
        /// or a single finger and a stylus.
        /// </summary>
        protected bool IsMultiTouch;

        /// <summary>
        /// Holds the point of the initial touch or mouse down.
        /// </summary>
        protected Point MousePoint;

        #endregion

        #region Dependency Properties

        /// <summary>
        /// Backing store for Text dependency property
        /// </summary>
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(
            "Text",
            typeof(string),
            typeof(AnnotationPopup),
            new PropertyMetadata(string.Empty));

        /// <summary>
        /// Backing store for Headline dependency property
        /// </summary>
        public static readonly DependencyProperty HeadlineProperty = DependencyProperty.Register(
            "Headline",
            typeof(string),
            typeof(AnnotationPopup),
            new PropertyMetadata(string.Empty));

        /// <summary>
        /// Backing store for ModificationDate dependency property
        /// </summary>
        public static readonly DependencyProperty ModificationDateProperty = DependencyProperty.Register(
            "ModificationDate",
            typeof(string),
            typeof(AnnotationPopup),
            new PropertyMetadata(string.Empty));

        /// <summary>
        /// Backing store for IsReadOnly dependency property
        /// </summary>
        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register(
            "IsReadOnly",
            typeof(bool),
            typeof(AnnotationPopup),
            new PropertyMetadata(false));

        #endregion

        #region Custom Events

        /// <summary>
        /// Occurs when an annotation popup changes its contents.
        /// </summary>
        public event EventHandler<AnnotationChangedEventArgs> AnnotationChanged;

        /// <summary>
        /// Occurs when an annotation popup is brought to the front.
        /// </summary>
        public event EventHandler BringToFront;

        /// <summary>
        /// Occurs when an annotation popup moves.
        /// </summary>
        public event EventHandlerGeneric<InputEventArgs, Point> PopupMoved;

        /// <summary>
        /// Occurs when the annotation popup requests for the annotation to be closed.
        /// </summary>
        public event EventHandler RequestCloseAnnotation;

        /// <summary>
        /// Occurs when the dynamically generated annotation popup is moved and it requests the tool that
        /// created it to update its stored Rect.
        /// </summary>
        public event EventHandler RequestUpdatePageCoordinates;

        #endregion

        #region Public Properties

        /// <summary>
        /// The text contained in the annotation popup.
        /// </summary>
        public string Text
        {
            get { return (string)GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        /// <summary>
        /// The specific title of an annotation popup.
        /// </summary>
        public string Headline
        {
            get { return (string)GetValue(HeadlineProperty); }
            set { SetValue(HeadlineProperty, value); }
        }

        /// <summary>
        /// The modification date of the used annotation.
        /// </summary>
        public string ModificationDate
        {
            get { return (string)GetValue(ModificationDateProperty); }
            set { SetValue(ModificationDateProperty, value); }
        }

        /// <summary>
        /// If true the text of the annotation popup is readonly.
        /// </summary>
        public bool IsReadOnly
        {
            get { return (bool)GetValue(IsReadOnlyProperty); }
            set { SetValue(IsReadOnlyProperty, value); }
        }

        /// <summary>
        /// Determines if the data displayed within the popoup is initialized.
        /// </summary>
        public bool IsDataInitialized { get; set; }

        #endregion

        #region Protected Properties

        /// <summary>
        /// Gets the reference to the MainBorder Template Part. This Part is the area of the
        /// AnnotationPopup for the titlebar.
        /// </summary>
        protected Border MainBorder 
        { 
            get { return _mainBorder; }

            private set
            {
                // Unchanged assignments return early; this border has no handlers, so replacing it
                // only swaps the reference.
                if (Equals(value, _mainBorder)) return;
                _mainBorder = value;
            }
        }

        /// <summary>
        /// Gets the reference to the MinimizeBorder Template Part. This Part is the area of the
        /// AnnotationPopup for the maximize button.
        /// </summary>
        protected Border MinimizeBorder
        {
            get { return _minimizeBorder; }

            private set
            {
                // Returning early on the same instance keeps the handlers below from being
                // subscribed twice.
                if (Equals(value, _minimizeBorder))
                    return;

                // Handlers are detached from the old border before the swap, so a replaced
                // template part stops driving this popup.
                if (_minimizeBorder != null)
                {
                    _minimizeBorder.MouseEnter -= MinimizeBorder_OnMouseEnter;
                    _minimizeBorder.MouseLeave -= MinimizeBorder_OnMouseLeave;
                    _minimizeBorder.StylusEnter -= MinimizeBorder_OnStylusEnter;
                    _minimizeBorder.StylusLeave -= MinimizeBorder_OnStylusLeave;
                }

                _minimizeBorder = value;

                // A template without a minimise border is allowed; input enter and leave then
                // simply never fire.
                if (_minimizeBorder == null)
                    return;

                _minimizeBorder.MouseEnter += MinimizeBorder_OnMouseEnter;
                _minimizeBorder.MouseLeave += MinimizeBorder_OnMouseLeave;
                _minimizeBorder.StylusEnter += MinimizeBorder_OnStylusEnter;
                _minimizeBorder.StylusLeave += MinimizeBorder_OnStylusLeave;
            }
        }

        /// <summary>
        /// Gets the reference to the MainTextBox Template Part. This Part is the text area of an AnnotationPopup.
        /// </summary>
        /// <exception cref="MissingFieldException">MissingFieldException cannot be set to null.</exception>
        protected TextBox MainTextBox
        {
            get { return _mainTextBox; }

            private set
            {
                // Unlike the borders, the text box is required; a template lacking
                // PART_MainTextBox or of another type fails here.
                if (value == null)
                    throw new MissingFieldException();
                if (Equals(value, _mainTextBox))
                    return;

                if (_mainTextBox != null)
                {
                    // The removed delegate must match the one added below, including the method,
                    // for RemoveHandler to find it.
                    _mainTextBox.RemoveHandler(ScrollViewer.ScrollChangedEvent, new ScrollChangedEventHandler(MainTextBox_OnScrollChanged));
                    _mainTextBox.TextChanged -= MainTextBox_OnTextChanged;
                    _mainTextBox.GotFocus -= MainTextBox_OnGotFocus;
                    _mainTextBox.Loaded -= MainTextBox_OnLoaded;
                    _mainTextBox.PreviewMouseWheel -= MainTextBox_OnPreviewMouseWheel;
                    _mainTextBox.StylusDown -= MainTextBox_OnStylusDown;
                    _mainTextBox.KeyUp -= MainTextBox_OnKeyUp;
                }

                _mainTextBox = value;

                if (_mainTextBox == null)
                    return;

                // The final true also receives scroll events already marked handled, so scrolling
                // inside the text box is always swallowed here.
                _mainTextBox.AddHandler(ScrollViewer.ScrollChangedEvent, new ScrollChangedEventHandler(MainTextBox_OnScrollChanged), true);
                _mainTextBox.TextChanged += MainTextBox_OnTextChanged;
                _mainTextBox.GotFocus += MainTextBox_OnGotFocus;
                _mainTextBox.Loaded += MainTextBox_OnLoaded;
                _mainTextBox.PreviewMouseWheel += MainTextBox_OnPreviewMouseWheel;
                _mainTextBox.StylusDown += MainTextBox_OnStylusDown;
                _mainTextBox.KeyUp += MainTextBox_OnKeyUp;
            }
        }

        /// <summary>
        /// Key releases are marked handled so they do not bubble past the popup to the viewer while
        /// the user is typing.
        /// </summary>
        private void MainTextBox_OnKeyUp(object sender, KeyEventArgs e)
        {
            e.Handled = true;
        }

        /// <summary>
        /// Gets the reference to the TitleTextBlock Template Part. This Part is the header which contains
        /// the title of the annotation popup.
        /// </summary>
        /// <exception cref="MissingFieldException">MissingFieldException cannot be set to null.</exception>
        protected TextBlock TitleTextBlock
        {
            get { return _titleTextBlock; }

            private set
            {
                // A missing or wrongly typed title part throws during OnApplyTemplate, so
                // templates must supply it.
                if (value == null)
                    throw new MissingFieldException();
                if (Equals(value, _titleTextBlock))
                    return;
                _titleTextBlock = value;
            }
        }

        /// <summary>
        /// Gets the reference to the DateTextBlock Template Part. This Part is the area of the AnnotationPopup 
        /// which contains the date information.
        /// </summary>
        /// <exception cref="MissingFieldException">MissingFieldException cannot be set to null.</exception>
        protected TextBlock DateTextBlock
        {
            get { return _dateTextBlock; }

            private set
            {
                // A missing or wrongly typed date part throws during OnApplyTemplate, so templates
                // must supply it.
                if (value == null)
                    throw new MissingFieldException();
                if (Equals(value, _dateTextBlock))
                    return;
                _dateTextBlock = value;
            }
        }

        #endregion

        #region Constructors

        static AnnotationPopup()
        {
            // Points the default style at the AnnotationPopup key, so the control takes its
            // template from a theme style for this type.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(AnnotationPopup), new FrameworkPropertyMetadata(typeof(AnnotationPopup)));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AnnotationPopup"/> class.
        /// </summary>
        public AnnotationPopup()
            : this(null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AnnotationPopup"/> class.
        /// </summary>
        public AnnotationPopup(Markup markup)
        {
            // Stays false for an empty popup, which keeps text edits from raising
            // AnnotationChanged until data is set.
            IsDataInitialized = false;

            Background = Brushes.Yellow;
            BorderBrush = new SolidColorBrush(Colors.Black);
            BorderThickness = new Thickness(2);
            Height = DefaultHeight;
            MinHeight = DefaultHeight;
            MinWidth = DefaultWidth;
            Width = DefaultWidth;
            Headline = string.Empty;
            // The default date is the local creation time, formatted like "05.03.2024 14:07", and
            // is kept when the markup has no date.
            DateTime modificationDate = DateTime.UtcNow;
            modificationDate = modificationDate.ToLocalTime();
            ModificationDate = modificationDate.ToString(DateTimeFormat);
            Text = string.Empty;

            if (markup != null)
            {
                // Headline was just set to empty, so this takes the markup title whenever it has
                // one.
                if (string.IsNullOrEmpty(Headline) && !string.IsNullOrEmpty(markup.GetTitle()))
                {
                    Headline = markup.GetTitle();
                }

                Text = markup.GetContents();

                Date date = markup.GetDate();

                // The markup date replaces the default only when present; a null date keeps the
                // creation time.
                if (date != null)
                {
                    modificationDate = Utils.GetLocalDate(date);

                    ModificationDate = modificationDate.ToString(DateTimeFormat);
                }

                // Set only after Text is assigned, so loading the contents is not reported back as
                // a user change.
                IsDataInitialized = true;
            }

            GotFocus += (sender, args) =>
            {
                // Put the focus back on the text box if it is edit mode. Do not put keyboard focus on popup itself.
                if (this.MainTextBox != null)
                {
                    this.MainTextBox.Focus();
                }
            };
            ManipulationCompleted += OnManipulationCompleted;
            ManipulationDelta += OnManipulationDelta;
            MouseLeftButtonDown += OnMouseLeftButtonDown;
            MouseLeftButtonUp += OnMouseLeftButtonUp;
            MouseMove += OnMouseMove;
            StylusDown += OnStylusDown;
            StylusMove += OnStylusMove;
            StylusUp += OnStylusUp;
        }

        #endregion

        #region Event Handlers

        #region Mouse Event Handlers

        /// <summary>
        /// Handles the single mouse down event for the AnnotationPopup.
        /// </summary>
        /// <param name="sender">The originator of the event.</param>
        /// <param name="e">The arguments that are passed to the <see cref="MouseButtonEventHandler"/>.</param>
        private void OnMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            ProcessInputDown(e);
        }

        /// <summary>
        /// Handles the single mouse up event for the AnnotationPopup.
        /// </summary>
        /// <param name="sender">The originator of the event.</param>
        /// <param name="e">The arguments that are passed to the <see cref="MouseButtonEventHandler"/>.</param>
        private void OnMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            ProcessInputUp(e);
        }

        /// <summary>
        /// Handles the mouse move event for the AnnotationPopup.
        /// </summary>
        /// <param name="sender">The originator of the event.</param>
        /// <param name="e">The arguments that are passed to the <see cref="MouseEventHandler"/>.</param>
        private void OnMouseMove(object sender, MouseEventArgs e)
        {
            ProcessInputMove(e);
        }

        #endregion

        #region Stylus Event Handlers

        /// <summary>
        /// Handles the single stylus down event for the AnnotationPopup.
        /// </summary>
        /// <param name="sender">The originator of the event.</param>
        /// <param name="e">The arguments that are passed to the <see cref="StylusEventHandler"/>.</param>
        private void OnStylusDown(object sender, StylusDownEventArgs e)
        {
            // During a minimise press the stylus down is not treated as a new drag start.
            if (IsMinimizeClick)
                return;

            ProcessInputDown(e);
        }

        /// <summary>
        /// Handles the single stylus move event for the AnnotationPopup.
        /// </summary>
        /// <param name="sender">The originator of the event.</param>
        /// <param name="e">The arguments that are passed to the <see cref="StylusEventHandler"/>.</param>
        private void OnStylusMove(object sender, StylusEventArgs e)
        {
            // With two or more contacts the drag is skipped so the system panning and flicking can
            // act instead.
            if (IsMultiTouch)
                return;

            ProcessInputMove(e);
        }

        /// <summary>
        /// Handles the single stylus up event for the AnnotationPopup.
        /// </summary>
        /// <param name="sender">The originator of the event.</param>
        /// <param name="e">The arguments that are passed to the <see cref="StylusEventHandler"/>.</param>
        private void OnStylusUp(object sender, StylusEventArgs e)
        {
            ProcessInputUp(e);
        }

        #endregion

        #region Manipulation Event Handlers

        /// <summary>
        /// Handles the manipulation complete event for the AnnotationPopup
        /// </summary>
        /// <param name="sender">The originator of the event.</param>
        /// <param name="e">The arguments that are passed to the <see cref="ManipulationCompletedEventHandler"/>.</param>
        private void OnManipulationCompleted(object sender, ManipulationCompletedEventArgs e)
        {
            // Clearing both flags here ends multi-touch suppression and any pending minimise once
            // the gesture is over.
            e.Handled = true;
            IsMultiTouch = false;
            IsMinimizeClick = false;
        }

        private void OnManipulationDelta(object sender, ManipulationDeltaEventArgs e)
        {
            e.Handled = true;

            // Count() enumerates the manipulator set; more than one contact means multi-touch.
            if (e.Manipulators.Count() > 1)
            {
                //This will allow the TabletPC Settings Panning and Flicking to handle the manipulation
                IsMultiTouch = true;
            }
        }

        #endregion

        #region Minimizeborder Event Handlers

        private void MinimizeBorder_OnMouseEnter(object sender, MouseEventArgs e)
        {
            ProcessInputEnter(e);
        }

        private void MinimizeBorder_OnMouseLeave(object sender, MouseEventArgs e)
        {
            ProcessInputLeave(e);
        }

        private void MinimizeBorder_OnStylusEnter(object sender, StylusEventArgs e)
        {
            ProcessInputEnter(e);
        }

        private void MinimizeBorder_OnStylusLeave(object sender, StylusEventArgs e)
        {
            ProcessInputLeave(e);
        }

        #endregion

        #region MainTextbox Event Handlers
        private void MainTextBox_OnScrollChanged(object sender, ScrollChangedEventArgs e)
        {
            // Scroll changes are stopped here so scrolling the text does not reach scroll viewers
            // around the popup.
            e.Handled = true;
        }

        /// <summary>
        /// Handles the event raised when the text of the main text box has changed.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">Event data for the event.</param>
        protected virtual void MainTextBox_OnTextChanged(object sender, TextChangedEventArgs e)
        {
            // Skips changes while the popup is still being filled, so only real edits stamp a new
            // date.
            if (!IsDataInitialized)
                return;

            // Update the datetime upon entering changed mode.
            DateTime modificationDate = DateTime.UtcNow;
            // The displayed date shows local time while the event carries the same moment
            // converted to a PDF UTC date.
            ModificationDate = modificationDate.ToLocalTime().ToString(DateTimeFormat);

            RaiseAnnotationChanged(e, MainTextBox.Text, Utils.GetUtcDate(modificationDate));
        }

        /// <summary>
        /// Handles the event raised when the this AnnotationPopup gets the input focus.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">Event data for the event.</param>
        private void MainTextBox_OnGotFocus(object sender, RoutedEventArgs e)
        {
            PutOnTop();
        }

        /// <summary>
        /// Handles the event raised when this AnnotationPopup is loaded into visual tree.
        /// </summary>
        /// <param name="sender">Source of the event.</param>
        /// <param name="e">Event data for the event.</param>
        private void MainTextBox_OnLoaded(object sender, RoutedEventArgs e)
        {
            MainTextBox.Focus();
        }

        private void MainTextBox_OnPreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            // When the last line is visible the wheel event is eaten, keeping the document behind
            // from scrolling under the popup.
            if (MainTextBox.GetLastVisibleLineIndex() == (MainTextBox.LineCount))
            {
                e.Handled = true;
            }
        }

        private void MainTextBox_OnStylusDown(object sender, StylusDownEventArgs e)
        {
            MainTextBox.Focus();
            // Marked handled so the stylus press in the text box does not also start a drag of the
            // popup.
            e.Handled = true;
        }

        #endregion //MainTextbox Event Handlers

        #endregion // Event Handlers

        #region Methods

        #region Public Methods

        /// <summary>
        /// Handles the application of the Template to the actual AnnotationPopup object.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // With no template there are no parts to find, and the required-part setters are not
            // run.
            if (Template == null)
                return;

            // The order matters only for failure: the first required part that is missing throws
            // and later parts stay unset.
            MainBorder = Template.FindName(PartMainBorder, this) as Border;
            MinimizeBorder = Template.FindName(PartMinimizeBorder, this) as Border;
            MainTextBox = Template.FindName(PartMainTextBox, this) as TextBox;
            TitleTextBlock = Template.FindName(PartTitleTextBlock, this) as TextBlock;
            DateTextBlock = Template.FindName(PartDateTextBlock, this) as TextBlock;
        }

        #endregion

        #region Protected Methods

        #region ProcessInput Methods

        /// <summary>
        /// Handles the single mouse, stylus or manipulation down events from the AnnotationPopup.
        /// Updates the dragging info and brings popup to front.
        /// </summary>
        /// <param name="e">The arguments that are passed to the <see cref="InputEventArgs"/>.</param>
        private void ProcessInputDown(InputEventArgs e)
        {
            // Only presses that land on the title border or the minimise border start an
            // interaction; presses in the text go to the text box.
            if (!Equals(e.OriginalSource, MainBorder) && !Equals(e.OriginalSource, MinimizeBorder))
                return;

            PutOnTop();

            e.Handled = true;
            IsDragging = true;
            // The press point relative to the popup is kept as the drag anchor passed with every
            // PopupMoved.
            MousePoint = Tool.GetPosition(e, this);

            // A minimise press is not captured, so its release is taken as a close only if it ends
            // over the minimise border.
            if (Equals( e.OriginalSource, MinimizeBorder ))
            {
                IsMinimizeClick = true;
            }
            else
            {
                CaptureInput(this, e);
                IsMinimizeClick = false;
            }
        }

        /// <summary>
        /// Processes the InputEvent that occurs when a user input device enters an element.
        /// </summary>
        /// <param name="e">The arguments that are passed to the <see cref="InputEventHandler"/>.</param>
        protected virtual void ProcessInputEnter(InputEventArgs e)
        {
        }

        /// <summary>
        /// Processes the InputEvent that occurs when a user input device leaves an element.
        /// </summary>
        /// <param name="e">The arguments that are passed to the <see cref="InputEventHandler"/>.</param>
        protected virtual void ProcessInputLeave(InputEventArgs e)
        {
        }

        /// <summary>
        /// Handles the single mouse, stylus or manipulation move events for the AnnotationPopup.
        /// Used to drag the AnnotationPopup by calling the PopupMoved event.
        /// </summary>
        /// <param name="e">The arguments that are passed to the <see cref="InputEventHandler"/>.</param>
        protected virtual void ProcessInputMove(InputEventArgs e)
        {
            // Moves are always handled, even when not dragging, so they do not reach the viewer
            // below.
            e.Handled = true;

            if (!IsDragging || IsMinimizeClick)
                return;

            // Raises the original anchor, not the current point; subscribers compute the new
            // position from the event and this offset.
            RaisePopupMoved(e, MousePoint);
        }

        /// <summary>
        /// Handles the single mouse, stylus or manipulation up events for the AnnotationPopup.
        /// </summary>
        /// <param name="e">The arguments that are passed to the <see cref="InputEventHandler"/>.</param>
        private void ProcessInputUp(InputEventArgs e)
        {
            e.Handled = true;

            if (IsDragging)
            {
                // A minimise press that ends outside the minimise border cancels the close.
                if (IsMinimizeClick)
                {
                    if (Equals(e.OriginalSource, MinimizeBorder))
                    {
                        RaiseRequestCloseAnnotation();
                    }

                    ReleaseInputCapture(this, e);
                }
                else
                {
                    // Only a finished title drag asks the owner to store the new page position.
                    UpdatePageCoordinates();
                    ReleaseInputCapture(this, e);
                }
            }

            // Clear the remaining drag information
            IsDragging = false;
            // Reset on every release, so a release without a press leaves no stale drag state.
            IsMinimizeClick = false;
        }

        #endregion

        #region Input Capture Methods

        /// <summary>
        /// Puts this AnnotationPopup on top of markup and other annotation popups.
        /// </summary>
        protected virtual void PutOnTop()
        {
            RaiseBringToFront();
        }

        /// <summary>
        /// Captures the mouse, stylus or touch event depending on the InputEventArgs.
        /// </summary>
        /// <param name="capturingElement">The element that captures the InputEvents.</param>
        /// <param name="e">The arguments that are passed to the <see cref="InputEventHandler"/>.</param>
        protected void CaptureInput(UIElement capturingElement, InputEventArgs e)
        {
            // Touch is checked before stylus; any other input type throws, so callers must pass
            // one of the three.
            if (e is MouseEventArgs)
                capturingElement.CaptureMouse();
            else if (e is TouchEventArgs)
                capturingElement.CaptureTouch(((TouchEventArgs)e).TouchDevice);
            else if (e is StylusEventArgs)
                capturingElement.CaptureStylus();
            else
                throw new ArgumentException("Parameter must be of type MouseEventArgs, TouchEventArgs or StylusEventArgs but is " + e.GetType());
        }

        /// <summary>
        /// Releases InputCapture of the captured mouse, stylus or touch event depending on the InputEventArgs.
        /// </summary>
        /// <param name="capturingElement">The element that captures the InputEvents.</param>
        /// <param name="e">The arguments that are passed to the <see cref="InputEventHandler"/>.</param>
        protected void ReleaseInputCapture(UIElement capturingElement, InputEventArgs e)
        {
            // Must mirror CaptureInput; another input type throws here as well.
            if (e is MouseEventArgs)
                capturingElement.ReleaseMouseCapture();
            else if (e is TouchEventArgs)
                capturingElement.ReleaseTouchCapture(((TouchEventArgs)e).TouchDevice);
            else if (e is StylusEventArgs)
                capturingElement.ReleaseStylusCapture();
            else
                throw new ArgumentException("Parameter must be of type MouseEventArgs, TouchEventArgs or StylusEventArgs but is " + e.GetType());
        }

        #endregion

        /// <summary>
        /// Updates the markup coordinates.
        /// </summary>
        protected virtual void UpdatePageCoordinates()
        {
            RaiseRequestUpdatePageCoordinates();
        }

        #endregion

        #region Raise Event Methods

        /// <summary>
        /// Raises the BringToFront event
        /// </summary>
        protected void RaiseBringToFront()
        {
            if (BringToFront != null)
            {
                BringToFront(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Raises the RequestCloseAnnotation event
        /// </summary>
        protected void RaiseRequestCloseAnnotation()
        {
            if (RequestCloseAnnotation != null)
            {
                RequestCloseAnnotation(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Raises the RequestUpdatePageCoordinates event
        /// </summary>
        protected void RaiseRequestUpdatePageCoordinates()
        {
            if (RequestUpdatePageCoordinates != null)
            {
                RequestUpdatePageCoordinates(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Raises the PopupMoved event
        /// </summary>
        protected void RaisePopupMoved(InputEventArgs e, Point point)
        {
            if (PopupMoved != null)
            {
                PopupMoved(this, e, point);
            }
        }

        /// <summary>
        /// Raises the AnnotationChanged event
        /// </summary>
        protected void RaiseAnnotationChanged(AnnotationChangedEventArgs e)
        {
            if (AnnotationChanged != null)
            {
                AnnotationChanged(this, e);
            }
        }

        /// <summary>
        /// Raises the AnnotationChanged event
        /// </summary>
        protected void RaiseAnnotationChanged(RoutedEventArgs e, string text, Date date)
        {
            // Wraps the routed args with the new text and UTC date for AnnotationChanged
            // subscribers.
            RaiseAnnotationChanged(new AnnotationChangedEventArgs(e, text, date));
        }

        #endregion

        #endregion //Methods
    }
}
