/*
 * Extends the Infragistics multi-column combo editor with three additions: a Text property kept in
 * step with the inner text box, a contains filter on the display member, and auto-selection of the
 * single item that matches what is typed. OnApplyTemplate registers the filter and binds
 * InteractionType to the enclosing RaWindow. It also finds the inner text box, which later
 * handlers use. Edits in the text box flow into Text and out through TextChanged, and setting Text
 * from outside writes back into the text box; the _updating flag keeps the two directions from
 * feeding each other. The Loaded handler wires the auto-select, popup and Space handlers.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Infragistics;
using Infragistics.Collections;
using Infragistics.Controls.Editors;
using Infragistics.Controls.Editors.Primitives;
using Infragistics.Windows.DataPresenter;
using Infragistics.Windows.DataPresenter.Internal;
using Infragistics.Windows.Helpers;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public partial class RaMultiColumnComboBoxEx : XamMultiColumnComboEditor
    {
        #region Constructor

        /// <summary>
        /// Points the default style key at this type, so the control takes its own theme style
        /// rather than the base editor's.
        /// </summary>
        static RaMultiColumnComboBoxEx()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaMultiColumnComboBoxEx), new FrameworkPropertyMetadata(typeof(RaMultiColumnComboBoxEx)));
        }

        /// <summary>
        /// Loaded attaches the text box, popup and timer handlers defined in the partial file;
        /// Unloaded detaches the two text box handlers again.
        /// </summary>
        public RaMultiColumnComboBoxEx()
        {
            Loaded += RaMultiColumnComboBoxEx_Loaded;
            Unloaded += RaMultiColumnComboBoxEx_Unloaded;
        }
        #endregion

        #region Private members

        /// <summary>
        /// Inner text box found by GetTextPresenter in OnApplyTemplate; OnTextPropertyChanged,
        /// RaiseTextChanged and the select timer's tick all use it.
        /// </summary>
        private Infragistics.Controls.Editors.Primitives.SpecializedTextBox _textPresenter;
        private System.Windows.Controls.Primitives.Popup _popup;
        private RaScrollViewer _scrollViewer;
        private Border _popupBorder;
        private Infragistics.Controls.Primitives.PopupResizer _resizer;

        #endregion

        #region Event definitions

        /// <summary>
        /// invoked when the cells panel was opened.
        /// </summary>
        public event RoutedEventHandler ComboCellsPanelOpened;

        #endregion

        #region Dependency properties

        /// <summary>
        /// Identifies the <see cref="InteractionType"/> property.
        /// </summary>
        public static readonly DependencyProperty InteractionTypeProperty = DependencyProperty.Register(nameof(InteractionType), typeof(InteractionType), typeof(RaMultiColumnComboBoxEx), new PropertyMetadata(InteractionType.Mouse));

        /// <summary>
        /// Identifies the <see cref="Text"/> property.
        /// </summary>
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(nameof(Text), typeof(string), typeof(RaMultiColumnComboBoxEx), new PropertyMetadata("", OnTextPropertyChanged));

        /// <summary>
        /// Identifies the <see cref="DropDownGridBorderThickness"/> property.
        /// </summary>
        public static readonly DependencyProperty DropDownGridBorderThicknessProperty = DependencyProperty.Register(nameof(DropDownGridBorderThickness), typeof(Thickness), typeof(RaMultiColumnComboBoxEx), new PropertyMetadata(new Thickness(0, 0, 0, 0)));

        #endregion

        #region Public Fields

        /// <summary>
        /// TextChanged changed event definitions
        /// </summary>
        public event TextChangedEventHandler TextChanged;

        #endregion

        #region Public Properties

        /// <summary>
        /// Flag to detect cursor, keyboard or both action.
        /// </summary>
        public InteractionType InteractionType
        {
            // When OnApplyTemplate finds an enclosing RaWindow, this is bound one-way to that
            // window's InteractionType; otherwise it keeps its default of Mouse.
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }

        /// <summary>
        /// The filter text.
        /// </summary>
        public string Text
        {
            get { return (string)GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        /// <summary>
        /// Pushes Text set from outside into the inner text box. When the change came from the text
        /// box itself, _textPresenter_TextChanged has raised _updating, and the write-back is
        /// skipped so the same text is not written into the box it came from.
        /// </summary>
        private static void OnTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (RaMultiColumnComboBoxEx)d;
            if (c._updating)
                return;
            c._textPresenter.Text = e.NewValue as string;
        }
        
        /// <summary>
        /// Set or get border thickness of DropDownGrid
        /// </summary>
        public Thickness DropDownGridBorderThickness
        {
            get { return (Thickness)GetValue(DropDownGridBorderThicknessProperty); }
            set { SetValue(DropDownGridBorderThicknessProperty, value); }
        }

        #endregion

        #region Template

        /// <summary>
        /// Contruct control.
        /// </summary>
        public override void OnApplyTemplate()
        {
            // The base call comes first so that the template children exist before
            // GetTemplateChild and the visual-tree walk in GetTextPresenter.
            base.OnApplyTemplate();

            KeyUp += RaMultiColumnComboBoxEx_KeyUp;

            // Registers an item filter that matches items whose DisplayMemberPath value contains
            // the condition's value; AutoSelect_TextChanged also walks ItemFilters and uses each
            // FieldName.
            var filterContidion = new ComparisonCondition
            {
                Operator = ComparisonOperator.Contains
            };

            var filterItem = new ComboItemFilter
            {
                FieldName = DisplayMemberPath
            };

            filterItem.Conditions.Add(filterContidion);
            ItemFilters.Add(filterItem);

            // InteractionType is bound only when this lookup returns a window; without one the
            // property stays at its own value.
            RaWindow = this.GetParent<RaWindow>();

            if (RaWindow != null)
            {
                SetBinding(InteractionTypeProperty, new Binding()
                {
                    Source = RaWindow,
                    Path = new PropertyPath(nameof(InteractionType)),
                    Mode = BindingMode.OneWay
                });
            }

            // Subscribing here makes Text and TextChanged follow every edit made in the inner box.
            _textPresenter = GetTextPresenter();
            _textPresenter.TextChanged += _textPresenter_TextChanged;

            // The part names must match the control template; a missing part, or one of another
            // type, leaves its field null because of the as-casts.
            _resizer = GetTemplateChild("Resizer") as Infragistics.Controls.Primitives.PopupResizer;
            _popupBorder = GetTemplateChild("RootPopupElement") as Border;
            _popup = GetTemplateChild("Popup") as System.Windows.Controls.Primitives.Popup;
            _scrollViewer = GetTemplateChild("scrollViewer") as RaScrollViewer;

        }

        /// <summary>
        /// Item will be created programmaticlay or reset
        /// </summary>
        /// <returns></returns>
        protected override ComboRow CreateItem()
        {
            // With any CustomValueEnteredAction other than Add, no new row is created for custom
            // text; only Add falls through to the base implementation.
            if (CustomValueEnteredAction != CustomValueEnteredActions.Add)
                return null;

            return base.CreateItem();
        }

        #endregion

        #region Events

        /// <summary>
        /// Raiser when text was changed
        /// </summary>
        /// <param name="e"></param>
        private void RaiseTextChanged(TextChangedEventArgs e)
        {
            // Copying the delegate to a local keeps a concurrent unsubscribe from nulling it
            // between the check and the call. The sender passed on is the inner text box, not this
            // control.
            var handle = TextChanged;

            handle?.Invoke(_textPresenter, e);
        }

        /// <summary>
        /// One-shot timer started in Loaded; selectTimer_Tick unsubscribes and stops it on its
        /// first tick.
        /// </summary>
        private System.Windows.Threading.DispatcherTimer _selectTimer = new System.Windows.Threading.DispatcherTimer();

        RaWindow RaWindow { get; set; }

        /// <summary>
        /// True while text flows from the inner box into Text, so OnTextPropertyChanged does not
        /// write it back.
        /// </summary>
        bool _updating = false;
        private bool _selectionCompleted;

        private void _textPresenter_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {
            // The finally block clears the flag even when a TextChanged subscriber throws;
            // otherwise later outside writes to Text would stay ignored.
            _updating = true;
            try
            {
                Text = _textPresenter.Text;
                RaiseTextChanged(e);
            }
            finally
            {
                _updating = false;
            }
        }
        private void RaMultiColumnComboBoxEx_KeyUp(object sender, KeyEventArgs e)
        {
            // Space clears Text and opens the drop-down when Text is empty, or when it is exactly
            // one space and custom values are not ignored. Example: in an empty box with
            // CustomValueEnteredAction Add, typing a space leaves " ", so KeyUp sets "" and opens
            // the list. With Ignore, only the empty case applies.
            if (e.Key == Key.Space)
            {
                if (string.IsNullOrEmpty(Text) ||
                    (Text == " " && CustomValueEnteredAction != CustomValueEnteredActions.Ignore))
                {
                    // Setting Text also pushes "" into the inner box through
                    // OnTextPropertyChanged, removing the typed space.
                    Text = "";
                    IsDropDownOpen = true;
                }
            }
        }
        #endregion

        #region help methods

        private Infragistics.Controls.Editors.Primitives.SpecializedTextBox GetTextPresenter()
        {
            // Walks the first child three levels down to a Grid and takes its child at index 4, so
            // the result depends on the exact structure of the control template. It returns null
            // when the third-level element is not a Grid or when child 4 is not a
            // SpecializedTextBox.
            if (!(VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(this, 0), 0), 0) is Grid cp))
                return null;

            return cp.Children[4] as Infragistics.Controls.Editors.Primitives.SpecializedTextBox;
        }

        /// <summary>
        /// Selects an item only when the typed text matches exactly one item. For each filter with
        /// a FieldName, it reads that property from every item by reflection. Items without the
        /// property, or with a non-string or empty value, are skipped. The rest are tested with
        /// ordinal, case-sensitive Contains. Example: with items "Berlin" and "Bern", typing "Ber"
        /// gives two hits and nothing is selected; typing "Berl" gives one hit and selects
        /// "Berlin".
        /// </summary>
        private void AutoSelect_TextChanged(object sender, TextChangedEventArgs e)
        {
            var textBox = sender as Infragistics.Controls.Editors.Primitives.SpecializedTextBox;
            if (textBox == null ||
                string.IsNullOrEmpty(textBox.Text))
            {
                return;
            }

            var filter = ComparisonOperator.Contains;
            object result = null;
            foreach (var itemFilter in ItemFilters)
            {
                if (itemFilter.FieldName == null) continue;
                foreach (var item in ItemsSource)
                {
                    var prop = item.GetType().GetProperty(itemFilter.FieldName);
                    if (prop == null) continue;
                    var itemValue = prop.GetValue(item, null) as string;
                    if (string.IsNullOrEmpty(itemValue)) continue;
                    if (filter == ComparisonOperator.Contains &&
                        itemValue.Contains(textBox.Text))
                    {
                        // A second hit makes TakeItem return false, and the method leaves without
                        // touching SelectedItem.
                        if (!TakeItem(ref result, item))
                            return;
                    }
                }
            }

            if (result != null)
                SelectedItem = result;
        }

        /// <summary>
        /// Returns false when a hit is already held, which tells the caller that a second match was
        /// found; otherwise it stores the item and returns true.
        /// </summary>
        private bool TakeItem(ref object selected, object item)
        {
            if (selected != null)
                return false;

            selected = item;

            return true;
        }

        /// <summary>
        /// Each guard returns early: an open drop-down, an enabled control, or a text box that
        /// already holds text leaves the key alone.
        /// </summary>
        private void AutoDropDown_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (IsDropDownOpen)
                return;

            if (IsEnabled)
                return;

            if (sender is Infragistics.Controls.Editors.Primitives.SpecializedTextBox textBox
                && textBox != null
                && !string.IsNullOrEmpty(textBox.Text))
                return;

            if (e.Key == Key.Space)
            {
                // Marking the key handled keeps the space out of the text box, so opening the list
                // does not also insert a character.
                e.Handled = true;
                IsDropDownOpen = true;
            }
        }
        #endregion
    }
}
