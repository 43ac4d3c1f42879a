/*
 * An editable combo box that keeps its selection consistent with the typed text. When the text
 * stops matching the selected item's display text, the selection is cleared and the edit undone.
 * On focus loss, Return or Tab, the text is matched against ItemsSource to pick an item. Display
 * text comes from the property named by DisplayMemberPath, read by reflection, or else from
 * ToString. The text handlers hooked in OnApplyTemplate share _isChangingSelectedItem with the
 * queued dispatcher work, so the text change that work causes is skipped once.
 */
using System.Collections;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace Selvolio.Shared.View.Controls
{
    public class RaComboTree : System.Windows.Controls.ComboBox
    {
        #region Fields

        /// <summary>
        /// Set just before the revert is queued; the next TextChanged call resets it and returns
        /// early, so that change is not taken as user input.
        /// </summary>
        protected bool _isChangingSelectedItem = false;
        /// <summary>
        /// Found in OnApplyTemplate; if the template has no PART_EditableTextBox, the text handlers
        /// are not attached.
        /// </summary>
        protected TextBox _part_EditableTextBox;

        #endregion
        #region Methods

        static RaComboTree()
        {
            // The key is the base ComboBox type, so the standard ComboBox style applies rather
            // than one keyed by RaComboTree.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaComboTree), new FrameworkPropertyMetadata(typeof(System.Windows.Controls.ComboBox)));
        }

        public RaComboTree()
        {
        }

        #endregion Methods
        #region Properties

        public bool DropDownOnGotFocus
        {
            get { return (bool)GetValue(DropDownOnGotFocusProperty); }
            set { SetValue(DropDownOnGotFocusProperty, value); }
        }

        public bool TreeViewExpandAllItemsOnItemSourceChanged
        {
            get { return (bool)GetValue(TreeViewExpandAllItemsOnItemSourceChangedProperty); }
            set { SetValue(TreeViewExpandAllItemsOnItemSourceChangedProperty, value); }
        }

        public IEnumerable TreeViewItemSource
        {
            get { return (IEnumerable)GetValue(TreeViewItemSourceProperty); }
            set { SetValue(TreeViewItemSourceProperty, value); }
        }

        public DataTemplate TreeViewItemTemplate
        {
            get { return (DataTemplate)GetValue(TreeViewItemTemplateProperty); }
            set { SetValue(TreeViewItemTemplateProperty, value); }
        }

        /// <summary>
        /// When true, OnGotFocus opens the drop-down.
        /// </summary>
        public static readonly DependencyProperty DropDownOnGotFocusProperty =
            DependencyProperty.Register("DropDownOnGotFocus", typeof(bool), typeof(RaComboTree), new PropertyMetadata(false));

        public static readonly DependencyProperty TreeViewItemSourceProperty =
            DependencyProperty.Register("TreeViewItemSource", typeof(IEnumerable), typeof(RaComboTree), new PropertyMetadata(null));

        public static readonly DependencyProperty TreeViewItemTemplateProperty =
            DependencyProperty.Register("TreeViewItemTemplate", typeof(DataTemplate), typeof(RaComboTree), new PropertyMetadata(null));

        public static readonly DependencyProperty TreeViewExpandAllItemsOnItemSourceChangedProperty =
            DependencyProperty.Register("TreeViewExpandAllItemsOnItemSourceChanged", typeof(bool), typeof(RaComboTree), new PropertyMetadata(false));

        #endregion Properties
        #region Methods

        /// <summary>
        /// Example: with selected item display text "Berlin", editing Text to "Berli" queues
        /// clearing the selection and undoing the edit. Any TextChanged bubbling up to the combo
        /// box reaches this handler, since it is registered on the control itself.
        /// </summary>
        protected void _part_EditableTextBox_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {
            if (_isChangingSelectedItem)
            {
                _isChangingSelectedItem = false;
                return;
            }

            if (SelectedItem != null)
            {
                string itemDisplayText = GetItemDisplayText(SelectedItem);
                if (itemDisplayText != null)
                {
                    // string.Equals is ordinal and case-sensitive, so any difference, even in
                    // letter case, triggers the revert.
                    if (!Text.Equals(itemDisplayText))
                    {
                        _isChangingSelectedItem = true;
                        // Both actions run later on the dispatcher, in queue order: the selection
                        // is cleared first, then the text box undoes the last edit.
                        Dispatcher.BeginInvoke(new System.Action(() => { SelectedItem = null; }));
                        Dispatcher.BeginInvoke(new System.Action(() => { _part_EditableTextBox.Undo(); }));
                    }
                }
            }
        }

        private void _part_EditableTextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            // OnLostFocus also calls TrySelectItem, so one focus loss may run the lookup twice;
            // each run selects the same first match.
            TrySelectItem(Text);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            _part_EditableTextBox = GetTemplateChild("PART_EditableTextBox") as TextBox;
            if (_part_EditableTextBox != null)
            {
                // Registered on the combo box, not the text box, so the routed events are caught
                // as they bubble up from the template part.
                AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(_part_EditableTextBox_TextChanged));
                AddHandler(UIElement.LostFocusEvent, new RoutedEventHandler(_part_EditableTextBox_LostFocus));
            }
        }

        protected override void OnGotFocus(RoutedEventArgs e)
        {
            base.OnGotFocus(e);
            if (DropDownOnGotFocus)
            {
                IsDropDownOpen = true;
            }
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            TrySelectItem(this.Text);
        }

        protected override void OnMouseDoubleClick(MouseButtonEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (IsDropDownOpen)
            {
                IsDropDownOpen = false;
            }
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);
            // Return and Tab commit the typed text by selecting a matching item; the event is not
            // marked handled, so normal Tab navigation and Return handling go on.
            if ((e.Key == Key.Return) | (e.Key == Key.Tab))
            {
                TrySelectItem(this.Text);
            }
            else if ((((e.Key == Key.Space) | (e.Key == Key.Down)) | (e.Key == Key.Up)))
            {
                // Space, Up and Down only open a closed drop-down and are consumed then; when it
                // is already open they pass through to list navigation.
                if (!IsDropDownOpen)
                {
                    IsDropDownOpen = true;
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Uses a single GetProperty call, so a dotted path finds no property and falls back to
        /// ToString. A property that exists but holds a non-string value yields null, which matches
        /// no text.
        /// </summary>
        protected string GetItemDisplayText(object item)
        {
            string result = null;
            if (item == null)
            {
                return result;
            }

            PropertyInfo pInfo = item.GetType().GetProperty(this.DisplayMemberPath);
            if (pInfo != null)
            {
                result = pInfo.GetValue(item, null) as string;
            }
            else
            {
                result = item.ToString();
            }
            return result;
        }

        /// <summary>
        /// Linear scan for the first item whose display text equals itemText exactly. Example:
        /// items "Rot" and "Grün" with text "Grün" select the second item, while "grün" matches
        /// none and the current selection is kept.
        /// </summary>
        protected void TrySelectItem(string itemText)
        {
            if (itemText == null | this.ItemsSource == null)
            {
                return;
            }

            object itemToSelect = null;
            foreach (object item in this.ItemsSource)
            {
                if (itemText.Equals(GetItemDisplayText(item)))
                {
                    itemToSelect = item;
                    break;
                }
            }

            if (itemToSelect != null)
            {
                this.SetValue(Selector.SelectedItemProperty, itemToSelect);
            }
        }

        #endregion Methods
    }
}
