/*
 * Extends the Infragistics multi-column combo editor with several behaviours: a Text property
 * mirrored to the template's inner text box, type-to-select, Space to open the list, and an
 * InteractionType bound from an enclosing RaWindow. On Loaded it hides column header cells and
 * hooks the popup so that ComboCellsPanelOpened reports its items panel. Loaded also attaches the
 * text box handlers, which Unloaded removes again. OnApplyTemplate adds a Contains filter on
 * DisplayMemberPath, whose field name the type-to-select search reads, and caches template parts.
 * The _updating flag stops Text and the inner text box from writing each other back in a loop.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Media;
using System.Windows.Threading;
using Infragistics;
using Infragistics.Collections;
using Infragistics.Controls.Editors;
using Infragistics.Controls.Editors.Primitives;
using Infragistics.Windows;
using Infragistics.Windows.Helpers;
using Infragistics.Controls.Primitives;
using Infragistics.Windows.DataPresenter;
using Binding = System.Windows.Data.Binding;
using System.Windows.Data;
using Process = System.Diagnostics.Process;
using System.Windows.Input;
using System.Reflection;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public class RaMultiColumnComboBox : XamMultiColumnComboEditor

    {

        /// <summary>
        /// Inner text box, found at a fixed position in the visual tree; null until OnApplyTemplate
        /// runs.
        /// </summary>
        private SpecializedTextBox _textPresenter;
        private Popup _popup;
        private RaScrollViewer _scrollViewer;
        private Border _popupBorder;
        private PopupResizer _resizer;
        /// <summary>
        /// True while a text box change is being copied into Text, so OnTextPropertyChanged does
        /// not write it back into the text box.
        /// </summary>
        private bool _updating;

        public static readonly DependencyProperty InteractionTypeProperty;

        public static readonly DependencyProperty TextProperty;

        static RaMultiColumnComboBox()
        {
            InteractionTypeProperty = DependencyProperty.Register(
                "InteractionType", typeof(Types.InteractionType), typeof(RaMultiColumnComboBox),
                new PropertyMetadata(InteractionType.Mouse));

            TextProperty = DependencyProperty.Register(
                "Text", typeof(string), typeof(RaMultiColumnComboBox), new PropertyMetadata("", OnTextPropertyChanged));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaMultiColumnComboBox),
                new FrameworkPropertyMetadata(typeof(RaMultiColumnComboBox)));
        }




        public RaMultiColumnComboBox()
        {
            Loaded += RaMultiColumnComboBox_Loaded;
            Unloaded += RaMultiColumnComboBox_Unloaded;
        }

        private void RaMultiColumnComboBox_Loaded(object sender, RoutedEventArgs e)
        {
            if (sender is XamMultiColumnComboEditor combo)
            {
                // The implicit style keyed by type collapses every ComboHeaderCellControl inside
                // this combo, hiding the column headers. The Contains check avoids adding the same
                // key twice, which ResourceDictionary.Add would reject with an exception.
                if (!combo.Resources.Contains(typeof(ComboHeaderCellControl)))
                {
                    Style baseStyle = new Style(typeof(ComboHeaderCellControl));
                    baseStyle.Setters.Add(new Setter(VisibilityProperty, Visibility.Collapsed));
                    combo.Resources.Add(typeof(ComboHeaderCellControl), baseStyle);
                }
            }

            if (Infragistics.Windows.Utilities.GetDescendantFromType(this, typeof(Popup), true)
                is Popup popup)
            {
                // The items panel is searched only once the popup reports that it has opened.
                popup.Opened += popup_Opened;
            }

            // The same descendant lookup is repeated in Unloaded, so that the handlers added here
            // are removed from the same kind of text box.
            SpecializedTextBox autoSelectText = (Infragistics.Windows.Utilities.GetDescendantFromType(this,
                typeof(SpecializedTextBox), false) as SpecializedTextBox);
            {
                if (autoSelectText != null)
                {
                    autoSelectText.TextChanged += AutoSelect_TextChanged;
                    autoSelectText.PreviewKeyDown += AutoDropDown_PreviewKeyDown;
                }
            }
        }

        private void RaMultiColumnComboBox_Unloaded(object sender, RoutedEventArgs e)
        {
            SpecializedTextBox autoSelectText = (Infragistics.Windows.Utilities.GetDescendantFromType(this,
                typeof(SpecializedTextBox), false) as SpecializedTextBox);
            {
                if (autoSelectText != null)
                {
                    autoSelectText.TextChanged -= AutoSelect_TextChanged;
                    autoSelectText.PreviewKeyDown -= AutoDropDown_PreviewKeyDown;
                }
            }
        }


        /// <summary>
        /// Raises ComboCellsPanelOpened with the found panel as sender and empty RoutedEventArgs;
        /// it does nothing when there are no subscribers.
        /// </summary>
        private void RaiseComboCellsPanelOpened(MultiColumnComboItemsPanel panel)
        {
            RoutedEventHandler handler = ComboCellsPanelOpened;
            if (handler != null)
            {
                handler(panel, new RoutedEventArgs());
            }
        }


        void popup_Opened(object sender, EventArgs e)
        {
            Popup popup = sender as Popup;
            if (popup != null)
            {
                MultiColumnComboItemsPanel panel = FindMultiColumnComboItemsPanel(popup.Child);
                if (panel != null)
                {
                    RaiseComboCellsPanelOpened(panel);
                }        
            }
        }

        /// <summary>
        /// Depth-first search below root that returns the first element whose type is exactly
        /// MultiColumnComboItemsPanel, or null; a subclass of the panel would not match.
        /// </summary>
        private MultiColumnComboItemsPanel FindMultiColumnComboItemsPanel(DependencyObject root)
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(root, i);
                if (child.GetType() == typeof(MultiColumnComboItemsPanel))
                    return child as MultiColumnComboItemsPanel;

                child = this.FindMultiColumnComboItemsPanel(child);
                if (child != null)
                    return child as MultiColumnComboItemsPanel;
            }

            return null;
        }

        /// <summary>
        /// Depth-first search for the first FrameworkElement whose Name equals name. Each child is
        /// tested, then its whole subtree is searched before the next sibling. Returns null when
        /// nothing matches.
        /// </summary>
        private FrameworkElement GetChildFromName(DependencyObject parent, string name)
        {
            FrameworkElement lastChild = null;
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                if (VisualTreeHelper.GetChild(parent, i) is FrameworkElement
                    && (VisualTreeHelper.GetChild(parent, i) as FrameworkElement).Name.Equals(name))
                {
                    return VisualTreeHelper.GetChild(parent, i) as FrameworkElement;
                }
                lastChild = GetChildFromName(VisualTreeHelper.GetChild(parent, i), name);
                if (lastChild != null)
                    break;

            }

            return lastChild;
        }

        private RaWindow RaWindow { get; set; }
        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }     
        public string Text
        {
            get { return (string)GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }
        /// <summary>
        /// Pushes an outside change of Text into the inner text box. It is skipped while _updating,
        /// because that change came from the text box itself. It is also skipped before the
        /// template is applied, while _textPresenter is still null, so a Text value set that early
        /// is not copied into the box.
        /// </summary>
        static void OnTextPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RaMultiColumnComboBox comboBox = (RaMultiColumnComboBox)d;

            if (comboBox._updating)
                return;

            if (comboBox._textPresenter == null)
                return;

            comboBox._textPresenter.Text = e.NewValue as string;
        }
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            this.KeyUp += RaMultiColumnComboBox_KeyUp;

            // Adds a Contains filter on the field named by DisplayMemberPath as it reads at this
            // moment; AutoSelect_TextChanged takes its field names from these filters.
            ComparisonCondition conditionNumeric = new ComparisonCondition();
            conditionNumeric.Operator = ComparisonOperator.Contains;

            ComboItemFilter filterValue = new ComboItemFilter
            {
                FieldName = DisplayMemberPath,
            };
            filterValue.Conditions.Add(conditionNumeric);
            ItemFilters.Add(filterValue);

            RaWindow = FrameworkElementExtension.GetParent<RaWindow>(this);
            if (RaWindow != null)
            {
                // OneWay binding to the window's InteractionType; without a RaWindow the property
                // keeps its own value, by default Mouse.
                this.SetBinding(InteractionTypeProperty, new Binding()
                {
                    Source = RaWindow,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
            }

            // GetTextPresenter has to find the text box here, or subscribing on the next line
            // throws.
            _textPresenter = GetTextPresenter();
            _textPresenter.TextChanged += _textPresenter_TextChanged;

            // Each part is null if the template has no element of that name and type.
            _resizer = GetTemplateChild("Resizer") as PopupResizer;
            _popupBorder = GetTemplateChild("RootPopupElement") as Border;
            _popup = GetTemplateChild("Popup") as Popup;
            _scrollViewer = GetTemplateChild("scrollViewer") as RaScrollViewer;
        }


        public event System.Windows.RoutedEventHandler ComboCellsPanelOpened;

        public event System.Windows.Controls.TextChangedEventHandler TextChanged;

        private void RaiseTextChanged(TextChangedEventArgs e)
        {
            System.Windows.Controls.TextChangedEventHandler textChanged = TextChanged;
            if (textChanged != null)
            {
                textChanged(_textPresenter, e);
            }
        }


        /// <summary>
        /// Copies the typed text into Text and re-raises the change as this control's TextChanged,
        /// with the inner text box as sender. The finally block resets _updating even if a
        /// subscriber throws.
        /// </summary>
        private void _textPresenter_TextChanged(object sender, TextChangedEventArgs e)
        {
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

            Console.WriteLine("TextChanged");
        }
     


        /// <summary>
        /// Space with an empty Text clears it and opens the list. A Text of a single space is
        /// handled the same way unless CustomValueEnteredAction is Ignore. For example, Text " "
        /// with Ignore stays as it is and the list stays closed.
        /// </summary>
        private void RaMultiColumnComboBox_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == System.Windows.Input.Key.Space)
            {
                if (string.IsNullOrEmpty(this.Text) ||
                    (this.Text == " " && this.CustomValueEnteredAction != CustomValueEnteredActions.Ignore))
                {
                    this.Text = "";
                    this.IsDropDownOpen = true;
                }
            }
        }

        /// <summary>
        /// Relies on the template layout: the first child three levels down must be a Grid whose
        /// fifth child is the SpecializedTextBox. Otherwise the cast yields null or the index
        /// throws.
        /// </summary>
        private SpecializedTextBox GetTextPresenter()
        {
            return ((VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(VisualTreeHelper.GetChild(this, 0), 0), 0) as Grid).Children[4] as SpecializedTextBox);
        }

        /// <summary>
        /// Stores item only if nothing was taken yet; returning false signals that a second match
        /// was found.
        /// </summary>
        private bool TakeItem(ref object selected, object item)
        {
            if (selected != null)
                return false;

            selected = item;
            return true;
        }

        /// <summary>
        /// Selects an item only when the typed text matches exactly one item. For each filter with
        /// a field name, each item's property of that name is read by reflection as a string and
        /// tested with a case-sensitive Contains. A second match returns without selecting
        /// anything. For example, typing pple among Apple and Pineapple matches both and selects
        /// nothing, while App matches only Apple and selects it.
        /// </summary>
        private void AutoSelect_TextChanged(object sender, TextChangedEventArgs e)
        {
            ComparisonOperator comparsionOperator = ComparisonOperator.Contains;
            SpecializedTextBox textBox = sender as SpecializedTextBox;

            // Empty text leaves the selection unchanged; items that lack the property or hold an
            // empty or non-string value are skipped further down.
            if (string.IsNullOrEmpty(textBox.Text))
            {
                return;
            }

            object found = null;

            foreach (var filter in ItemFilters)
            {
                if (filter.FieldName != null)
                {
                    foreach (var item in this.ItemsSource)
                    {
                        item.GetType();
                        PropertyInfo pInfo = item.GetType().GetProperty(filter.FieldName);
                        if (pInfo != null)
                        {
                            var itemText = pInfo.GetValue(item, null) as string;
                            if (!string.IsNullOrEmpty(itemText))
                            {
                                switch (comparsionOperator)
                                {
                                    case ComparisonOperator.Contains:
                                        if (itemText.Contains(textBox.Text) && !TakeItem(ref found, item))
                                            return;
                                        break;
                                }
                            }
                        }
                    }
                }

            }

            // With no match the current selection stays as it was.
            if (found != null)
            {
                this.SelectedItem = found;
            }
        }


        /* AutoDropDown */

        private void AutoDropDown_PreviewKeyDown(object sender, KeyEventArgs e)
        {

            // Opens the list on Space only when it is closed, the control is enabled and the text
            // box is empty. Marking the key handled keeps the space from being typed into the box.
            if (this.IsDropDownOpen)
                return;

            if (!this.IsEnabled)
                return;

            if (!string.IsNullOrEmpty((sender as SpecializedTextBox).Text))
                return;

            if (e.Key == Key.Space)
            {
                e.Handled = true;
                this.IsDropDownOpen = true;
            }
        }
    }
}
