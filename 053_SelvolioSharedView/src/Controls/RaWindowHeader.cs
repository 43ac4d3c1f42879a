/*
 * Defines a templated title-bar control for RaWindow and a button whose input mode follows that
 * window. RaWindowHeader collects content children before its template exists. OnApplyTemplate
 * then finds the named parts, wires the minimize, settings and interaction-type buttons, finds the
 * enclosing RaWindow and moves the early children into the template's stack panel.
 * ConnectToRaWindow binds title, icon and interaction type between header and window, and hooks a
 * window procedure that keeps the maximize toggle in step with size messages. Left presses on the
 * center grid drive window dragging, including a restore-then-drag sequence from a maximized
 * window.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Markup;
using System.Windows.Media;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// The TemplatePart attributes tell tools which named parts the style supplies; ContentProperty
    /// sends XAML content placed inside the header to Children.
    /// </summary>
    [TemplatePart(Name = "PART_GridLeft", Type = typeof(Grid))]
    [TemplatePart(Name = "PART_RaButtonMinimize", Type = typeof(RaButton))]
    [TemplatePart(Name = "PART_RaToggleButtonMaximize", Type = typeof(RaToggleButton))]
    [TemplatePart(Name = "PART_RaButtonClose", Type = typeof(RaButton))]
    [TemplatePart(Name = "PART_RaSplitButtonInteractionType", Type = typeof(RaSplitButton))]
    [ContentProperty("Children")]
    public class RaWindowHeader : Control, IAddChild
    {
        #region Class member
        #region Child objects in template
        /// <summary>
        /// Names passed to GetTemplateChild; they must match the x:Name values in the control
        /// template, or the lookup yields null and that part's wiring is skipped.
        /// </summary>
        private const string PartGridLeft = "PART_GridLeft";
        private const string PartGridCenter = "PART_GridCenter";
        private const string PartGridRight = "PART_GridRight";

        private const string PartRaButtonInfo = "PART_RaButtonInfo";
        private const string PartRaButtonHelp = "PART_RaButtonHelp";
        private const string PartRaButtonSettings = "PART_RaButtonSettings";
        private const string PartRaButtonMinimize = "PART_RaButtonMinimize";
        private const string PartRaToggleButtonMaximize = "PART_RaToggleButtonMaximize";
        private const string PartRaButtonClose = "PART_RaButtonClose";
        private const string PartRaSplitButtonInteractionType = "PART_RaSplitButtonInteractionType";

        private const string PartStackPanelChildren = "PART_StackPanelChildren";

        /// <summary>
        /// The enclosing RaWindow found in OnApplyTemplate; it stays null when the header is not
        /// inside one, and the mouse-down, interaction and connect paths check it before use.
        /// </summary>
        private RaWindow _raWindow;

        private Grid _gridLeft;
        private Grid _gridCenter;

        private RaButton _raButtonMinimize;
        private RaToggleButton _raToggleButtonMaximize;
        private RaButton _raButtonClose;
        private RaSplitButton _raSplitButtonInteractionType;
        private StackPanel _stackPanelChildren;
        /// <summary>
        /// Holds elements added before the template exists; it is set to null once its elements
        /// move into the template's stack panel.
        /// </summary>
        private UIElementCollection _internalChildren;
        /// <summary>
        /// The header's own template buttons, kept so GetChildAtPosition can hit-test them ahead of
        /// user children.
        /// </summary>
        private IList<UIElement> _ownButtons;
        #endregion

        #region Commands
        public static readonly RoutedCommand InfoCommand = new RoutedCommand("Info", typeof (RaWindowHeader));

        /// <summary>
        /// OnApplyTemplate binds the settings button's Command to this property, so a command set
        /// here runs when that button is clicked.
        /// </summary>
        public static readonly DependencyProperty SettingsCommandProperty =
            DependencyProperty.Register("SettingsCommand", typeof(ICommand), typeof(RaWindowHeader), new PropertyMetadata(null));
        #endregion
        #endregion
        #region Class constructor
        static RaWindowHeader()
        {
            // Makes WPF look up the default style keyed by this type, which is where the template
            // with the PART_ elements comes from.
            DefaultStyleKeyProperty.OverrideMetadata(typeof (RaWindowHeader),
                                                     new FrameworkPropertyMetadata(typeof (RaWindowHeader)));
        }

        public RaWindowHeader()
        {
            // Passing this as both visual and logical parent makes early children part of the
            // header's trees until they are moved.
            _internalChildren = new UIElementCollection(this, this);
            _ownButtons = new List<UIElement>();
        }
        #endregion
        #region Interface IAddChild
        public void AddChild(object value)
        {
            // Content that is not a UIElement is ignored, as is text passed to AddText.
            var uiElement = value as UIElement;
            if (uiElement != null)
            {
                Children.Add(uiElement);
            }
        }

        public void AddText(string text)
        {
        }
        #endregion

        #region Event ButtonHelpClick
        public event HandledEventHandler ButtonHelpClick;

        private void RaiseButtonHelpClick()
        {
            // Copies the delegate to a local so a handler removed between the null check and the
            // call cannot cause a null invocation.
            var handler = ButtonHelpClick;
            if (handler != null)
            {
                var hargs = new HandledEventArgs();

                handler(this, hargs);
            }
        }
        #endregion
        #region Event ButtonInfoClick
        public event EventHandler ButtonInfoClick;

        private void RaiseButtonInfoClick()
        {
            var handler = ButtonInfoClick;
            if (handler != null)
            {
                // HandledEventArgs derives from EventArgs, so it fits the EventHandler signature;
                // handlers can cast the argument to read or set Handled.
                var hargs = new HandledEventArgs();

                handler(this, hargs);
            }
        }
        #endregion
        #region Event ButtonSettingsClick
        public event EventHandler ButtonSettingsClick;

        private void RaiseButtonSettingsClick()
        {
            // The null-conditional call does the same snapshot-and-check as the longer raise
            // methods above.
            ButtonSettingsClick?.Invoke(this, new HandledEventArgs());
        }

        public ICommand SettingsCommand
        {
            get { return (ICommand) GetValue(SettingsCommandProperty); }
            set { SetValue(SettingsCommandProperty, value); }
        }

        public String HelpfilePath { get; set; }
        public String HelpTopicId { get; set; }
        #endregion

        #region Property RaWindow
        public RaWindow RaWindow
        {
            get { return this._raWindow; }
            // Only this class assigns it; OnApplyTemplate writes the backing field directly.
            private set { this._raWindow = value; }
        }
        #endregion

        #region Property Icon
        #region Dependency Property Icon
        public static readonly DependencyProperty IconProperty =
            DependencyProperty.Register("Icon", typeof(ImageSource), typeof(RaWindowHeader), new PropertyMetadata(null));
        #endregion

        /// <summary>
        /// When this is non-null at template time, ConnectToRaWindow binds the window's Icon to it
        /// two-way.
        /// </summary>
        [Obsolete("Use Icon property of RaWindow instead.")]
        public ImageSource Icon
        {
            get { return (ImageSource)GetValue(IconProperty); }
            set { SetValue(IconProperty, value); }
        }
        #endregion
        #region Property IconVisibility
        #region Dependency Property IconVisibility
        public static readonly DependencyProperty IconVisibilityProperty =
            DependencyProperty.Register("IconVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Visible));
        #endregion

        public Visibility IconVisibility
        {
            get { return (Visibility)GetValue(IconVisibilityProperty); }
            set { SetValue(IconVisibilityProperty, value); }
        }
        #endregion

        #region Property ImageHeight
        #region Dependency Property ImageHeight
        /// <summary>
        /// The default is written as 21.0 because a Double property registered with an int default
        /// throws when the type initializes.
        /// </summary>
        public static readonly DependencyProperty ImageHeightProperty =
            DependencyProperty.Register("ImageHeight", typeof(Double), typeof(RaWindowHeader), new PropertyMetadata(21.0));
        #endregion

        public Double ImageHeight
        {
            get { return (Double)GetValue(ImageHeightProperty); }
            set { SetValue(ImageHeightProperty, value); }
        }
        #endregion

        #region Property HorizontalCaptionAlignment
        #region Dependency Property HorizontalCaptionAlignment
        public static readonly DependencyProperty HorizontalCaptionAlignmentProperty =
            DependencyProperty.Register("HorizontalCaptionAlignment", typeof(HorizontalAlignment), typeof(RaWindowHeader), new PropertyMetadata(HorizontalAlignment.Left));
        #endregion

        public HorizontalAlignment HorizontalCaptionAlignment
        {
            get { return (HorizontalAlignment)GetValue(HorizontalCaptionAlignmentProperty); }
            set { SetValue(HorizontalCaptionAlignmentProperty, value); }
        }
        #endregion

        #region Property Title
        #region Dependency Property Title
        /// <summary>
        /// The default text works as a marker: ConnectToRaWindow binds the window title only when
        /// Title differs from this registered default.
        /// </summary>
        public static readonly DependencyProperty TitleProperty =
            DependencyProperty.Register("Title", typeof(string), typeof(RaWindowHeader), new PropertyMetadata("SelvoLio Anwendung"));
        #endregion

        [Obsolete("Use Title property of RaWindow instead.")]
        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }
        #endregion

        #region Property InteractionType
        #region Dependency Property InteractionType
        /// <summary>
        /// Receives the window's InteractionType through a one-way binding made in
        /// ConnectToRaWindow; the split button writes the choice to the window, not to this
        /// property.
        /// </summary>
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register("InteractionType", typeof(InteractionType), typeof(RaWindowHeader), new PropertyMetadata(InteractionType.Mouse));
        #endregion

        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }
        #endregion

        #region Property ButtonHelpVisibility
        #region Dependency Property ButtonHelpVisibility
        /// <summary>
        /// Of the button visibilities, help, info and close start visible; minimize, maximize,
        /// interaction type and settings start collapsed until set.
        /// </summary>
        public static readonly DependencyProperty ButtonHelpVisibilityProperty =
            DependencyProperty.Register("ButtonHelpVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Visible));
        #endregion

        public Visibility ButtonHelpVisibility
        {
            get { return (Visibility)GetValue(ButtonHelpVisibilityProperty); }
            set { SetValue(ButtonHelpVisibilityProperty, value); }
        }
        #endregion

        #region Property ButtonInfoVisibility
        #region Dependency Property ButtonInfoVisibility
        public static readonly DependencyProperty ButtonInfoVisibilityProperty =
            DependencyProperty.Register("ButtonInfoVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Visible));
        #endregion

        public Visibility ButtonInfoVisibility
        {
            get { return (Visibility)GetValue(ButtonInfoVisibilityProperty); }
            set { SetValue(ButtonInfoVisibilityProperty, value); }
        }
        #endregion

        #region Property ButtonMinimizeVisibility
        #region Dependency Property ButtonMinimizeVisibility
        public static readonly DependencyProperty ButtonMinimizeVisibilityProperty =
            DependencyProperty.Register("ButtonMinimizeVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Collapsed));
        #endregion

        public Visibility ButtonMinimizeVisibility
        {
            get { return (Visibility)GetValue(ButtonMinimizeVisibilityProperty); }
            set { SetValue(ButtonMinimizeVisibilityProperty, value); }
        }
        #endregion

        #region Property ButtonMaximizeVisibility
        #region Dependency Property ButtonMaximizeVisibility
        public static readonly DependencyProperty ButtonMaximizeVisibilityProperty =
            DependencyProperty.Register("ButtonMaximizeVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Collapsed));
        #endregion

        public Visibility ButtonMaximizeVisibility
        {
            get { return (Visibility)GetValue(ButtonMaximizeVisibilityProperty); }
            set { SetValue(ButtonMaximizeVisibilityProperty, value); }
        }
        #endregion

        #region Property ButtonCloseVisibility
        #region Dependency Property ButtonCloseVisibility
        public static readonly DependencyProperty ButtonCloseVisibilityProperty =
            DependencyProperty.Register("ButtonCloseVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Visible));
        #endregion

        public Visibility ButtonCloseVisibility
        {
            get { return (Visibility)GetValue(ButtonCloseVisibilityProperty); }
            set { SetValue(ButtonCloseVisibilityProperty, value); }
        }
        #endregion

        #region Property ButtonInteractionTypeVisibility
        #region Dependency Property ButtonInteractionTypeVisibility
        public static readonly DependencyProperty ButtonInteractionTypeVisibilityProperty =
            DependencyProperty.Register("ButtonInteractionTypeVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Collapsed));
        #endregion

        public Visibility ButtonInteractionTypeVisibility
        {
            get { return (Visibility)GetValue(ButtonInteractionTypeVisibilityProperty); }
            set { SetValue(ButtonInteractionTypeVisibilityProperty, value); }
        }
        #endregion

        #region Property ButtonSettingsVisibility
        #region Dependency Property ButtonSettingsVisibility
        public static readonly DependencyProperty ButtonSettingsVisibilityProperty =
            DependencyProperty.Register("ButtonSettingsVisibility", typeof(Visibility), typeof(RaWindowHeader), new PropertyMetadata(Visibility.Collapsed));
        #endregion

        public Visibility ButtonSettingsVisibility
        {
            get { return (Visibility)GetValue(ButtonSettingsVisibilityProperty); }
            set { SetValue(ButtonSettingsVisibilityProperty, value); }
        }
        #endregion

        #region Property Children
        public UIElementCollection Children
        {
            get
            {
                // Returns the template's stack panel children once it has been found, otherwise
                // the holding collection, so AddChild works both before and after OnApplyTemplate.
                return _stackPanelChildren != null ? _stackPanelChildren.Children : _internalChildren;
            }
        }
        #endregion

        #region Template methods and helpers
        /// <summary>
        /// Fixed at 11 with a private setter, so templates can bind to these sizes but callers
        /// cannot change them.
        /// </summary>
        public double FunctionButtonsImageHeight { get; private set; } = 11;
        public double FunctionButtonsImageWidth { get; private set; } = 11;

        /// <summary>
        /// Each part is optional: a missing one leaves its field null and its wiring is skipped.
        /// The window is found and connected before the children move, and the settings wiring
        /// comes last inside its own try block.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _gridLeft = GetTemplateChild(PartGridLeft) as Grid;

            // create the dragable Part
            _gridCenter = GetTemplateChild(PartGridCenter) as Grid;

            // PreviewMouseLeftButtonDown sees the press before child elements in the center grid
            // can handle it, so drag and double-click maximize work over them too.
            if (_gridCenter != null)
                _gridCenter.PreviewMouseLeftButtonDown += _gridCenter_PreviewMouseLeftButtonDown;

            _raButtonMinimize = GetTemplateChild(PartRaButtonMinimize) as RaButton;

            if (_raButtonMinimize != null)
            {
                // Registered for hit-testing and wired to minimize the window.
                _ownButtons.Add(_raButtonMinimize);
                _raButtonMinimize.Click += _raButtonMinimize_Click;
            }

            _raToggleButtonMaximize = GetTemplateChild(PartRaToggleButtonMaximize) as RaToggleButton;
            if (_raToggleButtonMaximize != null)
            {
                _ownButtons.Add(_raToggleButtonMaximize);
            }

            _raButtonClose = GetTemplateChild(PartRaButtonClose) as RaButton;
            if (_raButtonClose != null)
            {
                _ownButtons.Add(_raButtonClose);
            }

            _raSplitButtonInteractionType = GetTemplateChild(PartRaSplitButtonInteractionType) as RaSplitButton;
            if (_raSplitButtonInteractionType != null)
            {
                _ownButtons.Add(_raSplitButtonInteractionType);

                //Interaction selection
                var raWindowInteractionVms = new ObservableCollection<RaWindowInteractionVm>(new List<RaWindowInteractionVm>
                {
                    new RaWindowInteractionVm(InteractionType.Mouse, "Mauseingabe"),
                    new RaWindowInteractionVm(InteractionType.Touch, "Fingereingabe")
                });

                _raSplitButtonInteractionType.ItemsSource = raWindowInteractionVms;
                // Mouse is preselected before SelectedItemChanged is subscribed, so this initial
                // choice does not write Mouse to the window.
                _raSplitButtonInteractionType.SelectedItem = raWindowInteractionVms.First();

                _raSplitButtonInteractionType.SelectedItemChanged += _raSplitButtonInteractionType_SelectedItemChanged;
            }

            // GetParent comes from this project's Extensions namespace; a null result leaves the
            // header detached and ConnectToRaWindow returns at once.
            _raWindow = this.GetParent<RaWindow>();
            ConnectToRaWindow();

            //One Children to Pane and Remove his children               
            _stackPanelChildren = GetTemplateChild(PartStackPanelChildren) as StackPanel;
            if (_stackPanelChildren != null)
            {
                // Takes index 0 until the collection is empty; removing first detaches the element
                // from the header so the stack panel can adopt it, since an element can have only
                // one visual parent.
                while (_internalChildren.Count > 0)
                {
                    var uIElement = _internalChildren[0];
                    _internalChildren.Remove(uIElement);
                    _stackPanelChildren.Children.Add(uIElement);
                }
                // From here Children resolves to the stack panel's collection.
                _internalChildren = null;
            }


            // Any failure while wiring the settings button is swallowed so the rest of the applied
            // template stays usable.
            try
            {
                // create the settings command
                if (GetTemplateChild(PartRaButtonSettings) is Button settingsButton)
                {
                    // A click raises ButtonSettingsClick and, through the binding below, also
                    // executes SettingsCommand if one is set.
                    settingsButton.Click += delegate
                    {
                        RaiseButtonSettingsClick();
                    };

                    // bind the button command to the the control
                    var binding = new Binding { Source = this, Path = new PropertyPath("SettingsCommand"), };
                    // The binding keeps the button's Command in step with later changes to
                    // SettingsCommand, not just its value at this moment.
                    BindingOperations.SetBinding(settingsButton, ButtonBase.CommandProperty, binding);
                }
            }
            catch (Exception)
            {
                // nothing to do here
            }
        }

        /// <summary>
        /// Runs after _raWindow is found and links the header to it: the window procedure hook,
        /// title and icon bindings, and the incoming interaction type.
        /// </summary>
        private void ConnectToRaWindow()
        {
            if (_raWindow == null)
                return;

            // Handle the SourceInitialized event to add hook
            _raWindow.Initialized += delegate (object o, EventArgs e)
            {
                // The hook needs the window's HwndSource, so it is added from the window's
                // Initialized event rather than at once.
                _raWindow.HwndSource.AddHook(WndProc);
            };

            // bind the title if it is not changed by the caption control itself
            if (!Title.Equals(TitleProperty.DefaultMetadata.DefaultValue.ToString()))
            {
                // A header whose Title was set to its own text drives the window title two-way; a
                // header left at the default text leaves the window's title alone.
                _raWindow.SetBinding(Window.TitleProperty, new Binding { Source = this, Path = new PropertyPath("Title"), Mode = BindingMode.TwoWay });
            }

            // bind the icon if it is not changed by the caption control itself
            if (Icon != null)
            {
                // Same rule as the title: only an icon set on the header is pushed to the window.
                _raWindow.SetBinding(Window.IconProperty, new Binding { Source = this, Path = new PropertyPath("Icon"), Mode = BindingMode.TwoWay });
            }

            // bind interaction-type
            SetBinding(InteractionTypeProperty, new Binding { Source = _raWindow, Path = new PropertyPath("InteractionType"), Mode = BindingMode.OneWay });
        }
        #endregion

        #region Event handler

        #region Drag window methods
        /// <summary>
        /// Covers three cases: a double click executes the window's maximize command; a press on a
        /// maximized window only arms the drag-from-maximized handlers; any other press starts
        /// DragMove at once.
        /// </summary>
        private void _gridCenter_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (_raWindow != null)
            {
                // when the mouse is on the left canvas
                if (e.ClickCount == 2)
                {
                    RaWindow.CommandMaximize.Execute(null, _raWindow);
                }
                else if (_raWindow.WindowState == WindowState.Maximized)
                {
                    // Removing before adding keeps each handler subscribed once, even if an
                    // earlier press never produced a move or button-up.
                    RemoveDragFromMaximizedWindowHandlers();
                    AddDragFromMaximizedWindowHandlers();
                }
                else
                    _raWindow.DragMove();    // the start of the window is allowed
            }
        }

        private void DragFromMaximizedWindow_MouseMove(object sender, MouseEventArgs e)
        {
            // Disarms on the first move after arming, so the restore happens at most once per
            // press.
            RemoveDragFromMaximizedWindowHandlers();

            if (_raWindow.WindowState == WindowState.Maximized && e.LeftButton == MouseButtonState.Pressed)
            {
                // Reads the maximized window's current rectangle so the restored window keeps the
                // same top edge.
                var actualWindowRect = _raWindow.GetActualWindowRect();

                _raWindow.Top = actualWindowRect.Top;
                _raWindow.Left = GetHorizontalWindowPositionAfterDragRestore(actualWindowRect);
                // Top and Left are set before leaving Maximized so the restored window appears
                // under the cursor; DragMove then continues the drag while the button is still
                // held.
                _raWindow.WindowState = WindowState.Normal;

                _raWindow.DragMove();
            }
        }

        /// <summary>
        /// Keeps the cursor at the same relative spot across the title bar. Example: cursor X 600,
        /// Width 1200 gives factor 0.5; with actual Left 0 and restored width 800 the result is 0 +
        /// 600 - 400 = 200, so the cursor sits halfway across the restored window.
        /// </summary>
        private double GetHorizontalWindowPositionAfterDragRestore(Rect actualWindowRect)
        {
            var cursorPosition = Mouse.GetPosition(_raWindow).X;

            // A zero Width gives factor 0 instead of dividing by zero.
            var offsetFactor = _raWindow.Width != 0 ? cursorPosition / _raWindow.Width : 0;
            var offset = actualWindowRect.Left + cursorPosition -
                         (_raWindow.RestoreBounds.Width * offsetFactor);

            // Within 150 pixels of the left edge the restored window keeps the maximized window's
            // left edge instead of being shifted by the formula.
            const double handleOffset = 150;

            return cursorPosition <= handleOffset ? actualWindowRect.Left : offset;
        }

        private void DragFromMaximizedWindow_MouseLeftButtonUp(object sender, MouseButtonEventArgs mouseButtonEventArgs)
        {
            // Releasing the button before any move cancels the armed restore.
            RemoveDragFromMaximizedWindowHandlers();
        }

        private void DragFromMaximizedWindow_StateChanged(object sender, EventArgs eventArgs)
        {
            // Any window state change before the first move also cancels it, since the window is
            // then no longer in the maximized state the restore expects.
            RemoveDragFromMaximizedWindowHandlers();
        }

        private void AddDragFromMaximizedWindowHandlers()
        {
            _raWindow.MouseMove += DragFromMaximizedWindow_MouseMove;
            _raWindow.MouseLeftButtonUp += DragFromMaximizedWindow_MouseLeftButtonUp;
            _raWindow.StateChanged += DragFromMaximizedWindow_StateChanged;
        }

        private void RemoveDragFromMaximizedWindowHandlers()
        {
            _raWindow.MouseMove -= DragFromMaximizedWindow_MouseMove;
            _raWindow.MouseLeftButtonUp -= DragFromMaximizedWindow_MouseLeftButtonUp;
            _raWindow.StateChanged -= DragFromMaximizedWindow_StateChanged;
        }
        #endregion

        #region Click button methods
        private void _raButtonMinimize_Click(object sender, RoutedEventArgs e)
        {
            _raWindow.WindowState = WindowState.Minimized;
        }

        private void _raSplitButtonInteractionType_SelectedItemChanged(object sender, EventArgs e)
        {
            // Pushes the chosen mode to the window; the header's own InteractionType then follows
            // through its one-way binding.
            if (_raWindow != null)
                _raWindow.InteractionType = ((RaWindowInteractionVm)_raSplitButtonInteractionType.SelectedItem).Type;
        }
        #endregion

        #region helper methods to find child objects
        /// <summary>
        /// Hit-tests each element in its own coordinate space, so pt is read relative to the
        /// element being tested. The header's buttons take precedence over user children, and null
        /// means nothing was hit.
        /// </summary>
        public UIElement GetChildAtPosition(Point pt)
        {
            // search in the string content presenter buttons of the window
            foreach (var ownButton in _ownButtons)
            {
                if (VisualTreeHelper.HitTest(ownButton, pt) != null)
                {
                    return ownButton;
                }
            }

            // Look in every child of this control
            foreach (var child in Children)
            {
                // Children holds only UIElements, so this cast keeps each element as it is.
                var element = child as UIElement;
                if (VisualTreeHelper.HitTest(element, pt) != null)
                {
                    return element;
                }
            }
            return null;
        }
        #endregion

        #region helper class and methods to check and change the window state      
        IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            // Watches WM_SIZE so the maximize toggle matches maximize and restore however they
            // happen; wParam 0 is SIZE_RESTORED and 2 is SIZE_MAXIMIZED, and other values such as
            // minimize leave the toggle unchanged.
            if (msg == 0x0005)
            {  // WM_SIZE
                switch (wParam.ToInt32())
                {
                    case 0:// WindowState.Normal:
                        _raToggleButtonMaximize.ToolTip = "Vergrößern";
                        _raToggleButtonMaximize.IsChecked = false;
                        break;
                    case 2:// WindowState.Maximized:
                        _raToggleButtonMaximize.ToolTip = "Verkleinern";
                        _raToggleButtonMaximize.IsChecked = true;
                        break;
                } // switch  
            } // if  
            // Returning zero with handled left false lets the window go on processing the message
            // normally.
            return IntPtr.Zero;
        }

        /// <summary>
        /// Opens the help site through the shell's default handler; any start failure, including a
        /// Win32Exception when no handler exists, is swallowed.
        /// </summary>
        public void StarteOnlineHilfe(Guid id)
        {
            string url = @"https://www.selvolio.de/hilfe/";

            try
            {
                Process.Start(url);
            }
            catch (System.ComponentModel.Win32Exception)
            {
            }
            catch (Exception)
            {
            }
        }
        #endregion
        #endregion

        /// <summary>
        /// Item in the interaction split button: selecting it writes Type to the window, and Text
        /// holds its label.
        /// </summary>
        private class RaWindowInteractionVm
        {
            public InteractionType Type { get; set; }

            public string Text { get; set; }

            public RaWindowInteractionVm(InteractionType type, string text)
            {
                Type = type;
                Text = text;
            }
        }
    }

    /// <summary>
    /// A button whose InteractionType follows the enclosing RaWindow so its style can react to the
    /// input mode.
    /// </summary>
    public class RaButton : Button
    {
        #region Class constructor
        static RaButton()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof (RaButton),
                                                     new FrameworkPropertyMetadata(typeof (RaButton)));
        }
        #endregion

        #region Property RaWindow
        private RaWindow RaWindow { get; set; }
        #endregion

        #region Property InteractionType
        #region Dependency Property InteractionType
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register("InteractionType", typeof(InteractionType), typeof(RaButton), new PropertyMetadata(InteractionType.Mouse));
        #endregion

        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }
        #endregion

        #region Override Methods
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // get the containing raWindow
            RaWindow = this.GetParent<RaWindow>();
            // Without an enclosing RaWindow the property keeps its Mouse default or any locally
            // set value.
            if (RaWindow != null)
            {
                // bind interaction-type
                SetBinding(InteractionTypeProperty, new Binding { Source = RaWindow, Path = new PropertyPath("InteractionType"), Mode = BindingMode.OneWay });
            }
        }
        #endregion
    }
}
