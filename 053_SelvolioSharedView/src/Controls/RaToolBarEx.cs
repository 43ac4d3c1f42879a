/*
 * Extends the overflow-aware toolbar with three footer buttons (info, help and settings) taken
 * from named template parts, and adds bindable properties for their visibility, tooltips, context
 * menus and commands, plus a right-hand content slot. OnApplyTemplate looks up the parts, wires
 * their Click events and then raises TemplateApplied. Help and settings clicks are re-raised with
 * the toolbar as sender. An info click builds a key from the hosting RaWindow's handle and passes
 * a Ctrl+Alt+F1 key event to RAclsRAKeys. GetChildAtPosition hit-tests the toolbar's visual tree
 * at a point and returns the first RaButtonFooterEx it records.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Selvolio.Shared.View.Extensions;
using galvolin.common.ramain; 

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// Declares the part names and types the style supplies for the three buttons. A part that is
    /// missing or has another type is left null by OnApplyTemplate and gets no handler.
    /// </summary>
    [TemplatePart(Name = PartRaInfoButton, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartRaHelpButton, Type = typeof(RaButtonFooterEx))]
    [TemplatePart(Name = PartRaSettingsButton, Type = typeof(RaButtonFooterEx))] 
    public class RaToolBarEx : RaToolBar, IRAButtonFooterContainer
    {
        #region ausführen Konstruktor
        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="RaToolBarEx"/> class.
        /// </summary>
        static RaToolBarEx()
        {
            // Gives this subclass its own default style key, so the theme style keyed to
            // RaToolBarEx is used rather than the one for RaToolBar.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaToolBarEx), new FrameworkPropertyMetadata(typeof(RaToolBarEx)));

        }
        #endregion

        #region Private Konstanten
        /// <summary>
        /// These strings must match the x:Name values in the control template exactly, because
        /// GetTemplateChild finds parts only by name.
        /// </summary>
        private const string PartRaInfoButton = "PART_PartRaInfoButton";
        private const string PartRaHelpButton = "PART_PartRaHelpButton";
        private const string PartRaSettingsButton = "PART_PartRaSettingsButton";
        #endregion

        #region Private Felder
        private RaButtonFooterEx _raInfoButton = null;
        private RaButtonFooterEx _raHelpButton = null;
        private RaButtonFooterEx _raSettingsButton = null;
        /// <summary>
        /// Holds the template buttons found in OnApplyTemplate. Each template application appends
        /// to it, and nothing here clears it.
        /// </summary>
        private IList<UIElement> _ownButtons;
        /// <summary>
        /// Set in OnApplyTemplate from GetParent&lt;RaWindow&gt;(). InfoDeskButtonClicked reads its
        /// window handle, so it has no value before the template is applied.
        /// </summary>
        private RaWindow _raWindow = null;
        /// <summary>
        /// Scratch list for a single hit-test run. GetChildAtPosition replaces it before each test,
        /// and both hit-test callbacks append to it.
        /// </summary>
        private IList<DependencyObject> _hitTestResults;

        #endregion

        /// <summary>
        /// Commando zum Klick Event des InfoDesk
        /// </summary>
        public ICommand InfoButtonClickCommand { get; private set; }

        #region Events
        /// <summary>
        /// Occurs when [InfoDesk button click].
        /// </summary>
        public event EventHandler InfoButtonClick;

        /// <summary>
        /// Raises the info desk button click.
        /// </summary>
        private void RaiseInfoButtonClick()
        {
            // Raises InfoButtonClick with the toolbar as sender and empty arguments. Nothing
            // happens when no handler is attached.
            if (InfoButtonClick != null)
                InfoButtonClick(this, EventArgs.Empty);
        }

        /// <summary>
        /// Occurs when [help button click].
        /// </summary>
        public event EventHandler<RoutedEventArgs> HelpButtonClick;

        /// <summary>
        /// Occurs when [settings button click].
        /// </summary>
        public event EventHandler<RoutedEventArgs> SettingsButtonClick;

        /// <summary>
        /// Occurs when [template applied].
        /// </summary>
        public event EventHandler TemplateApplied;
        #endregion

        #region Properties
        /// <summary>
        /// Gets the ra window.
        /// </summary>
        /// <value>The ra window.</value>
        public RaWindow RaWindow
        {
            get { return _raWindow; }
            private set { _raWindow = value; }
        }

        /// <summary>
        /// Accesses the Help button.
        /// </summary>
        public RaButtonFooterEx HelpButton
        {
            // Null until OnApplyTemplate finds the help part. It becomes null again if a later
            // template has no such part, because the field is reassigned on every application.
            get { return _raHelpButton; }
        }

        /// <summary>
        /// Accesses the Settings button.
        /// </summary>
        public RaButtonFooterEx SettingsButton
        {
            get { return _raSettingsButton; }
        }

        #endregion
        #region Dependency Properties

        /// <summary>
        /// All three button visibilities default to Collapsed, so each button stays hidden until a
        /// caller sets Visible.
        /// </summary>
        public static readonly DependencyProperty InfoDeskButtonVisibilityProperty =
                DependencyProperty.Register("InfoDeskButtonVisibility", typeof(Visibility), typeof(RaToolBarEx), new PropertyMetadata(Visibility.Collapsed));

        public static readonly DependencyProperty HelpButtonVisibilityProperty =
                DependencyProperty.Register("HelpButtonVisibility", typeof(Visibility), typeof(RaToolBarEx), new PropertyMetadata(Visibility.Collapsed));


        public static readonly DependencyProperty SettingsButtonVisibilityProperty =
                DependencyProperty.Register("SettingsButtonVisibility", typeof(Visibility), typeof(RaToolBarEx), new PropertyMetadata(Visibility.Collapsed));

        /// <summary>
        /// The context menus, tooltips, commands, command parameters and brush default to null.
        /// This class only stores them and reads none of them itself.
        /// </summary>
        public static readonly DependencyProperty HelpButtonContextMenuProperty =
                DependencyProperty.Register("HelpButtonContextMenu", typeof(ContextMenu), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty InfoButtonContextMenuProperty =
                DependencyProperty.Register("InfoButtonContextMenu", typeof(ContextMenu), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty HelpButtonToolTipProperty =
                DependencyProperty.Register("HelpButtonToolTip", typeof(object), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty InfoButtonToolTipProperty =
                DependencyProperty.Register("InfoButtonToolTip", typeof(object), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty SettingsButtonToolTipProperty =
                DependencyProperty.Register("SettingsButtonToolTip", typeof(object), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty ToolBarContentRightProperty =
                DependencyProperty.Register("ToolBarContentRight", typeof(object), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty HelpButtonClickCommandProperty =
                DependencyProperty.Register("HelpButtonClickCommand", typeof(ICommand), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty HelpButtonClickCommandParameterProperty =
                DependencyProperty.Register("HelpButtonClickCommandParameter", typeof(object), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty SettingsButtonClickCommandProperty =
                DependencyProperty.Register("SettingsButtonClickCommand", typeof(ICommand), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty SettingsButtonClickCommandParameterProperty =
                DependencyProperty.Register("SettingsButtonClickCommandParameter", typeof(object), typeof(RaToolBarEx), new PropertyMetadata(null));

        public static readonly DependencyProperty BorderBrushButtonProperty =
                DependencyProperty.Register("BorderBrushButton", typeof(Brush), typeof(RaToolBarEx), new PropertyMetadata(null));

        public Visibility InfoDeskButtonVisibility
        {
            get { return (Visibility)GetValue(InfoDeskButtonVisibilityProperty); }
            set { SetValue(InfoDeskButtonVisibilityProperty, value); }
        }

        public Visibility HelpButtonVisibility
        {
            get { return (Visibility)GetValue(HelpButtonVisibilityProperty); }
            set { SetValue(HelpButtonVisibilityProperty, value); }
        }

        public Visibility SettingsButtonVisibility
        {
            get { return (Visibility)GetValue(SettingsButtonVisibilityProperty); }
            set { SetValue(SettingsButtonVisibilityProperty, value); }
        }

        public ContextMenu HelpButtonContextMenu
        {
            get { return (ContextMenu)GetValue(HelpButtonContextMenuProperty); }
            set { SetValue(HelpButtonContextMenuProperty, value); }
        }

        public ContextMenu InfoButtonContextMenu
        {
            get { return (ContextMenu)GetValue(InfoButtonContextMenuProperty); }
            set { SetValue(InfoButtonContextMenuProperty, value); }
        }

        public object HelpButtonToolTip
        {
            get { return GetValue(HelpButtonToolTipProperty); }
            set { SetValue(HelpButtonToolTipProperty, value); }
        }

        public object InfoButtonToolTip
        {
            get { return GetValue(InfoButtonToolTipProperty); }
            set { SetValue(InfoButtonToolTipProperty, value); }
        }

        public object SettingsButtonToolTip
        {
            get { return GetValue(SettingsButtonToolTipProperty); }
            set { SetValue(SettingsButtonToolTipProperty, value); }
        }

        /// <summary>
        /// Gets or sets the tool bar content right.
        /// </summary>
        /// <value>The tool bar content right.</value>
        public object ToolBarContentRight
        {
            get { return GetValue(ToolBarContentRightProperty); }
            set { SetValue(ToolBarContentRightProperty, value); }
        }

        public ICommand HelpButtonClickCommand
        {
            get { return (ICommand)GetValue(HelpButtonClickCommandProperty); }
            set { SetValue(HelpButtonClickCommandProperty, value); }
        }

        public object HelpButtonClickCommandParameter
        {
            get { return GetValue(HelpButtonClickCommandParameterProperty); }
            set { SetValue(HelpButtonClickCommandParameterProperty, value); }
        }

        /// <summary>
        /// Gets or sets the settings button click command.
        /// </summary>
        /// <value>The settings button click command.</value>
        public ICommand SettingsButtonClickCommand
        {
            get { return (ICommand)GetValue(SettingsButtonClickCommandProperty); }
            set { SetValue(SettingsButtonClickCommandProperty, value); }
        }

        /// <summary>
        /// Gets or sets the settings button click command parameter.
        /// </summary>
        /// <value>The settings button click command parameter.</value>
        public object SettingsButtonClickCommandParameter
        {
            get { return GetValue(SettingsButtonClickCommandParameterProperty); }
            set { SetValue(SettingsButtonClickCommandParameterProperty, value); }
        }

        public Brush BorderBrushButton
        {
            get { return (Brush)GetValue(BorderBrushButtonProperty); }
            set { SetValue(BorderBrushButtonProperty, value); }
        }

        #endregion

        #region Konstruktoren
        /// <summary>
        /// Initialisiert eine neue Instanz der <see cref="RaToolBarEx"/> class.
        /// </summary>
        public RaToolBarEx()
        {
            // Created for each instance before any template is applied, so OnApplyTemplate can
            // append to it without checking for null.
            this._ownButtons = new List<UIElement>();
        }
        #endregion

        #region Methoden

        /// <summary>
        /// When overridden in a derived class, is invoked whenever application code or internal processes (such as a rebuilding layout pass) call <see cref="M:System.Windows.Controls.Control.ApplyTemplate"/>. In simplest terms, this means the method is called just before a UI element displays in an application. For more information, see Remarks.
        /// </summary>
        public override void OnApplyTemplate()
        {
            // The base call runs RaToolBar's own overflow refresh, which is private to that class,
            // before the refresh below. Both versions therefore run every time the template is
            // applied.
            base.OnApplyTemplate();

            this.RefreshVisibilityOverflow();
            // Reassigned on every template application with whatever GetParent<RaWindow>()
            // returns.
            _raWindow = this.GetParent<RaWindow>();

            // The as cast leaves the field null when the part is missing or is not a
            // RaButtonFooterEx. The help and settings lookups below follow the same pattern.
            this._raInfoButton = this.GetTemplateChild(PartRaInfoButton) as RaButtonFooterEx;
            if (this._raInfoButton != null)
            {
                this._ownButtons.Add(this._raInfoButton);
                // A lambda adapts the argument-free handler to the Click signature. Because it is
                // anonymous, this subscription cannot be removed later with -=.
                this._raInfoButton.Click += (o, e) => InfoDeskButtonClicked();
            }

            this._raHelpButton = this.GetTemplateChild(PartRaHelpButton) as RaButtonFooterEx;
            if (this._raHelpButton != null)
            {
                this._ownButtons.Add(this._raHelpButton);
                // Help and settings clicks go through RaiseHelpButtonClick and
                // RaiseSettingsButtonClick. These pass the original RoutedEventArgs on but put the
                // toolbar in place of the button as sender.
                this._raHelpButton.Click += RaiseHelpButtonClick;
            }

            this._raSettingsButton = this.GetTemplateChild(PartRaSettingsButton) as RaButtonFooterEx;
            if (this._raSettingsButton != null)
            {
                this._ownButtons.Add(this._raSettingsButton);
                this._raSettingsButton.Click += RaiseSettingsButtonClick;
            }

            // Raised last, after all three part fields are assigned, so subscribers can already
            // read HelpButton and SettingsButton.
            if (this.TemplateApplied != null)
                this.TemplateApplied(this, EventArgs.Empty);

        }

        /// <summary>
        /// RaToolBar's override also reacts to HasOverflowItems, so a change runs its refresh first
        /// (through the base call) and then this one.
        /// </summary>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property == HasOverflowItemsProperty)
                this.RefreshVisibilityOverflow();
        }

        /// <summary>
        /// This is separate from RaToolBar's private method of the same name. It only maps
        /// HasOverflowItems to VisibilityOverflow and never touches the items' overflow mode.
        /// </summary>
        private void RefreshVisibilityOverflow()
        {
            // Because it runs after the base refresh, this assignment sets the final value. For
            // example, it is Visible once one item has moved into the overflow panel and Collapsed
            // when none has.
            VisibilityOverflow = HasOverflowItems ? Visibility.Visible : Visibility.Collapsed;
        }

        
        /// <summary>
        /// Wird aufgerufen wenn der Help Button geklickt wurde
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void RaiseHelpButtonClick(object sender, RoutedEventArgs e)
        {
            // Passes the button's RoutedEventArgs through unchanged, so a handler can inspect
            // OriginalSource or mark the event handled.
            if (HelpButtonClick != null)
                HelpButtonClick(this, e);
        }

        /// <summary>
        /// Raises the settings button click.
        /// </summary>
        /// <param name="sender">Der Auslöser</param>
        /// <param name="e">The e.</param>
        private void RaiseSettingsButtonClick(object sender, RoutedEventArgs e)
        {
            // Same forwarding as for help: the toolbar becomes the sender and the RoutedEventArgs
            // are passed as they are. Nothing happens without a subscriber.
            if (SettingsButtonClick != null)
                SettingsButtonClick(this, e);
        }
        /// <summary>
        /// Bearbeitet das Click Event des InfoButtons
        /// </summary>
        private void InfoDeskButtonClicked()
        {
            // The value from GetHandle() is formatted with the "X" specifier, which gives
            // uppercase hexadecimal. A handle of 0x3A0F2 becomes "3A0F2", which is 5 characters
            // long.
            string handle = _raWindow.GetHandle().ToString("X");
            // The count passed to RALeft is 12 minus the hex length, so 7 for "3A0F2". The hex
            // digits are then appended after the RALeft result to form the key.
            string key = "HWND00000000".RALeft(12 - handle.Length) + handle;
            // The WinForms key data combines F1 with the Alt and Control modifiers, which is
            // Ctrl+Alt+F1.
            System.Windows.Forms.KeyEventArgs ee = new System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.F1 | System.Windows.Forms.Keys.Alt | System.Windows.Forms.Keys.Control);
            // A new RAclsRAKeys instance is created for every click. RA_Keys receives true, the
            // key event and the key built above.
            RAclsRAKeys handler = new RAclsRAKeys();
            handler.RA_Keys(true, ee, key);
        }

        /// <summary>
        /// Filtert auf die HitTest Types
        /// </summary>
        /// <param name="o"></param>
        /// <returns></returns>
        private HitTestFilterBehavior MyHitTestFilter(DependencyObject o)
        {
            // Compares the exact runtime type, so a class derived from RaButtonFooterEx does not
            // match here and falls through to ContinueSkipSelf.
            if (o.GetType() == typeof(RaButtonFooterEx))
            {
                _hitTestResults.Add(o);
                // Stop ends the whole hit test, so this filter records at most one button per run.
                return HitTestFilterBehavior.Stop;
            }

            // ContinueSkipSelf skips testing this visual itself but still visits its children, so
            // the walk keeps descending through panels and borders.
            return HitTestFilterBehavior.ContinueSkipSelf;
        }

        /// <summary>
        /// Bestimmt ob die Position des DependencyObjects identisch ist
        /// </summary>
        /// <param name="pt"></param>
        /// <returns></returns>
        public DependencyObject GetChildAtPosition(Point pt)
        {
            // A fresh list for each call, so objects recorded by an earlier query are not returned
            // by this one.
            this._hitTestResults = new List<DependencyObject>();
            VisualTreeHelper.HitTest(this, new HitTestFilterCallback(MyHitTestFilter), new HitTestResultCallback(MyHitTestResult), new PointHitTestParameters(pt));
            // Returns the first recorded object, or null when nothing was recorded during the
            // walk.
            return this._hitTestResults.Count == 0 ? null : this._hitTestResults[0]; ;
        }
        /// <summary>
        /// Fügt ein neues Hitestergebnisse hinzu
        /// </summary>
        /// <param name="result"></param>
        /// <returns></returns>
        private HitTestResultBehavior MyHitTestResult(HitTestResult result)
        {
            // Records the visual that was hit and returns Stop, which ends the test, so only the
            // first hit is kept.
            _hitTestResults.Add(result.VisualHit);
            return HitTestResultBehavior.Stop;
        }
        #endregion
    }
}
