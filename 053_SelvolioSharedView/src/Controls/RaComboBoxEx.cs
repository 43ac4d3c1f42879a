/*
 * Extends the Infragistics combo editor with a select-all check box, a string-list items source,
 * type-to-select and Space-to-open behaviour. OnApplyTemplate caches named template parts and
 * hooks their events, so most members do nothing until a template has been applied. Selecting
 * items and the check box state are kept in step in both directions. Two flags stop each side from
 * re-triggering the other. When the check box is checked, the multi-select content and edit border
 * are hidden. IsAllSelectedTextVisible tells bindings when the check box is visible and checked
 * while the text box lacks focus.
 */
using Infragistics;
using Infragistics.Controls.Editors;
using Infragistics.Controls.Editors.Primitives;
using Infragistics.Controls.Primitives;
using Infragistics.Windows.Helpers;
using Microsoft.Windows.Shell;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;
using Infragistics.Controls.Menus.Primitives;
using System.ComponentModel;

namespace Selvolio.Shared.View.Controls
{
    public class RaComboBoxEx : XamComboEditor
    {
        /// <summary>
        /// Names of parts looked up in the control template; a missing part leaves its field null
        /// and the behaviour tied to it skipped.
        /// </summary>
        private const string PartRaCheckBoxSelectAll = "PART_RaCheckBoxSelectAll";
        private const string PartMultiSelectContentPanel = "MultiSelectContentPanel";
        private const string PartTextBoxPresenter = "TextBoxPresenter";
        private const string PartBorderEditMode = "borderEditMode";
        private const string PartRootPopupElement = "RootPopupElement";
        private const string PartResizer = "Resizer";
        /// <summary>
        /// Template parts cached by OnApplyTemplate; each stays null until then, or for good if the
        /// template lacks it.
        /// </summary>
        private RaCheckBox _raCheckBoxSelectAll;
        private StackPanel _stackPanelMultiSelectContentPanel;
        private SpecializedTextBox _specializedTextBoxTextBoxPresenter;
        private Border _borderEditMode;
        
  		#region Dependency Properties & CLR Accessors
        /// <summary>
        /// Identifies the <see cref="InteractionType"/> dependency property
        /// </summary>
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register("InteractionType", typeof(InteractionType), typeof(RaComboBoxEx), new PropertyMetadata(InteractionType.Mouse));

        /// <summary>
        /// Mouse by default; when the control sits inside an RaWindow, OnApplyTemplate binds this
        /// one-way to that window's InteractionType.
        /// </summary>
        public InteractionType InteractionType
        {
            get
            {
                return (InteractionType)GetValue(InteractionTypeProperty);
            }
            set
            {
                SetValue(InteractionTypeProperty, value);
            }
        }

        /// <summary>
        /// Reads and writes the template's text box directly rather than a dependency property, so
        /// it needs OnApplyTemplate to have found the TextBoxPresenter part first.
        /// </summary>
        public string Text
        {
           get {
                return _specializedTextBoxTextBoxPresenter.Text;
            }
           set {
                _specializedTextBoxTextBoxPresenter.Text=value;
            }
        }

        /// <summary>
        /// Plain values to show as items; setting it rebuilds ItemsSource as wrapper items whose
        /// Text is each value's ToString.
        /// </summary>
        public static readonly DependencyProperty PrimitiveItemsSourceProperty =
         DependencyProperty.Register("PrimitiveItemsSource",
         typeof(IEnumerable), typeof(RaComboBoxEx), new FrameworkPropertyMetadata(null,
         PrimitiveItemsSourceChanged));

        public IEnumerable PrimitiveItemsSource
        {
            get { return (IEnumerable)GetValue(PrimitiveItemsSourceProperty); }
            set { SetValue(PrimitiveItemsSourceProperty, value); }
        }

        /// <summary>
        /// Points both the display and value paths at Text, so a value like 5 in the source is
        /// shown and matched as the string "5". Any exception while rebuilding is swallowed.
        /// </summary>
        private static void PrimitiveItemsSourceChanged(
        DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RaComboBoxEx raComboBoxEx = d as RaComboBoxEx;
            IEnumerable source = e.NewValue as IEnumerable;
            try
            {
                // Captured before ItemsSource is replaced and written back after both paths are
                // set.
                object selectedValue = raComboBoxEx.SelectedValue;//bug in infragistic
                raComboBoxEx.ItemsSource = CreateItemsSource(source);
                raComboBoxEx.DisplayMemberPath = "Text";
                raComboBoxEx.SelectedValuePath = "Text";
                raComboBoxEx.SelectedValue = selectedValue;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Each element becomes one item, duplicates included; an empty source gives an empty list.
        /// </summary>
        private static IList<RaComboBoxItem> CreateItemsSource(IEnumerable source)
        {
            List<RaComboBoxItem> list = new List<RaComboBoxItem>();
            foreach (object item in source)
            {
                list.Add(new RaComboBoxItem(item.ToString()));
            }
            return list;
        }
        
        /// <summary>
        /// Collapsed by default; IsAllSelectedTextVisible depends on it, so the callback raises
        /// that property's change notification.
        /// </summary>
        public static readonly DependencyProperty CheckBoxSelectAllVisibilityProperty = DependencyProperty.Register("CheckBoxSelectAllVisibility", typeof(Visibility), typeof(RaComboBoxEx), new PropertyMetadata(Visibility.Collapsed, CheckBoxSelectAllVisibilityChangedCallback));
        
        /// <summary>
        /// Gets or sets the visibility of the check box in the editor part.
        /// </summary>
        /// <value>The <see cref="Visibility"/> of the check box.</value>
        /// <seealso cref="CheckBoxSelectAllVisibilityProperty"/>
        public Visibility CheckBoxSelectAllVisibility
        {
            get { return (Visibility)GetValue(CheckBoxSelectAllVisibilityProperty); }
            set { SetValue(CheckBoxSelectAllVisibilityProperty, value); }
        }

        private static void CheckBoxSelectAllVisibilityChangedCallback(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            var combo = dependencyObject as RaComboBoxEx;
            if (combo != null)
            {
                combo.RaisePropertyChanged("IsAllSelectedTextVisible");
            }
        }

        /// <summary>
        /// Identifies the <see cref="CheckBoxSelectAllIsChecked"/> dependency property
        /// </summary>
        /// <seealso cref="CheckBoxSelectAllIsChecked" />

        public static readonly DependencyProperty CheckBoxSelectAllIsCheckedProperty = DependencyProperty.Register("CheckBoxSelectAllIsChecked", typeof(bool?), typeof(RaComboBoxEx), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, CheckBoxSelectAllIsCheckedChangedCallback));

        /// <summary>
        /// Gets or sets whether the check box in the editor part is checked.
        /// </summary>
        /// <value>true if the check box is checked; otherwise false.</value>
        /// <seealso cref="CheckBoxSelectAllIsCheckedProperty"/>
        public bool? CheckBoxSelectAllIsChecked
        {
            get { return (bool?)GetValue(CheckBoxSelectAllIsCheckedProperty); }
            set { SetValue(CheckBoxSelectAllIsCheckedProperty, value); }
        }

        /// <summary>
        /// Raises the same notification as the visibility callback, since the computed property
        /// depends on both values.
        /// </summary>
        private static void CheckBoxSelectAllIsCheckedChangedCallback(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            var combo = dependencyObject as RaComboBoxEx;
            if (combo != null)
            {
                combo.RaisePropertyChanged("IsAllSelectedTextVisible");
            }
        }

        /// <summary>
        /// Lets the static callbacks and the template event handlers notify bindings about computed
        /// properties such as IsAllSelectedTextVisible.
        /// </summary>
        internal void RaisePropertyChanged(string prop)
        {
            OnPropertyChanged(prop);
        }

        /// <summary>
        /// True only when the select-all check box is visible and checked and the text box does not
        /// have focus; with no text box part the focus test is skipped. For example, visible and
        /// checked with the text box focused gives false.
        /// </summary>
        public bool IsAllSelectedTextVisible
        {
            get
            {
                if (CheckBoxSelectAllVisibility == Visibility.Visible && CheckBoxSelectAllIsChecked == true)
                {
                    if (_specializedTextBoxTextBoxPresenter != null)
                    {
                        return !_specializedTextBoxTextBoxPresenter.IsFocused;

                    }
                    else
                        return true;
                }
                return false;
            }
        }


        #endregion
        private Border _popupBorder;
        private Popup _popup;
        private PopupResizer _resizer;
        private ItemsPanel _itemsPanel;
        /// <summary>
        /// Set while a check box handler changes item selection, so OnSelectionChanged ignores the
        /// selection events this causes.
        /// </summary>
        private bool _handleCheckBoxSelectAllCheckedChanged;
        /// <summary>
        /// Set while OnSelectionChanged updates the check box, so the Checked and Unchecked
        /// handlers leave the selection alone.
        /// </summary>
        private bool _handleSelectionChanged;
        private bool _selectionCompleted;

        /// <summary>
        /// Makes WPF look up the default style by RaComboBoxEx rather than by the base editor type.
        /// </summary>
        static RaComboBoxEx()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaComboBoxEx), new FrameworkPropertyMetadata(typeof(RaComboBoxEx)));
        }

        public RaComboBoxEx()
        {
            Loaded += RaComboBoxEx_Loaded;
            Unloaded += RaComboBoxEx_Unloaded;
        }

        /// <summary>
        /// Hooks type-to-select and Space-to-open on the inner text box. It then starts a 50 ms
        /// timer that selects all of the box's text once the template part is known.
        /// </summary>
        private void RaComboBoxEx_Loaded(object sender, RoutedEventArgs e)
        {
            var tb = (SpecializedTextBox)Infragistics.Windows.Utilities.GetDescendantFromType(this, typeof(SpecializedTextBox), false);
            if (tb != null)
            {
                tb.TextChanged += AutoSelect_TextChanged;
                tb.PreviewKeyDown += AutoDropDown_PreviewKeyDown;
            }
            _selectTimer.Tick += selectTimer_Tick;
                _selectTimer.Interval = TimeSpan.FromMilliseconds(50);
                _selectTimer.Tag = _selectionCompleted;
                _selectTimer.Start();
        }
        
        /// <summary>
        /// One-shot timer: its Tick handler detaches and stops it after the first tick on which the
        /// text box part exists.
        /// </summary>
        DispatcherTimer _selectTimer = new DispatcherTimer();
        
        private void selectTimer_Tick(object sender, EventArgs e)
        {
            try
            {
                // Returning here keeps the timer ticking every 50 ms until OnApplyTemplate has
                // cached the text box.
                if (_specializedTextBoxTextBoxPresenter == null)
                    return;
                DispatcherTimer ctrl = (DispatcherTimer)sender;
                ctrl.Tick -= selectTimer_Tick;
                ctrl.Stop();

                // Focus is moved only when the control itself holds focus; the text is selected
                // either way.
                if (IsFocused)
                    _specializedTextBoxTextBoxPresenter.Focus();
                _specializedTextBoxTextBoxPresenter.SelectAll();
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Undoes the text box hooks made in Loaded, finding the text box the same way.
        /// </summary>
        private void RaComboBoxEx_Unloaded(object sender, RoutedEventArgs e)
        {
            var tb = (SpecializedTextBox)Infragistics.Windows.Utilities.GetDescendantFromType(this, typeof(SpecializedTextBox), false);
            if (tb != null)
            {
                tb.TextChanged -= AutoSelect_TextChanged;
                tb.PreviewKeyDown -= AutoDropDown_PreviewKeyDown;
            }
        }

        /// <summary>
        /// Besides caching the template parts and wiring their events, this sets up the Space
        /// handling, the item filter and the InteractionType binding.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // PreviewKeyDownHandler is attached only while the control is loaded.
            Loaded += (o, e) =>
            {
                PreviewKeyDown += PreviewKeyDownHandler;
            };
            Unloaded += (o, e) =>
            {
                PreviewKeyDown -= PreviewKeyDownHandler;
            };
            KeyUp += RaComboBoxEx_KeyUp;
       
            // Adds a Contains filter on the display field, so typed text narrows the list to items
            // whose display value contains it anywhere. FieldName is taken from DisplayMemberPath
            // as it stands when the template is applied.
            var comparison = new ComparisonCondition();
            comparison.Operator = ComparisonOperator.Contains;

             var filter = new ComboItemFilter {FieldName = DisplayMemberPath };

            filter.Conditions.Add(comparison);

            ItemFilters.Add(filter);

            
            var parent = this.GetParent<RaWindow>();
            if (parent != null)
            {
                SetBinding(InteractionTypeProperty, new Binding { Source = parent, Path = new PropertyPath("InteractionType"), Mode = BindingMode.OneWay });
            }

            _borderEditMode = GetTemplateChild(PartBorderEditMode) as Border;

            _specializedTextBoxTextBoxPresenter = GetTemplateChild(PartTextBoxPresenter) as SpecializedTextBox;
            if (_specializedTextBoxTextBoxPresenter != null)
            {
                // Gaining or losing text box focus flips IsAllSelectedTextVisible, so bindings are
                // told on both.
                _specializedTextBoxTextBoxPresenter.GotFocus += delegate(object sender, RoutedEventArgs args)
                {
                    RaisePropertyChanged("IsAllSelectedTextVisible");
                };
                _specializedTextBoxTextBoxPresenter.LostFocus += delegate (object sender, RoutedEventArgs args)
                {
                    RaisePropertyChanged("IsAllSelectedTextVisible");
                };

            }

            _stackPanelMultiSelectContentPanel = GetTemplateChild(PartMultiSelectContentPanel) as StackPanel;
            _raCheckBoxSelectAll = GetTemplateChild(PartRaCheckBoxSelectAll) as RaCheckBox;
            if (_raCheckBoxSelectAll != null)
            {
                _raCheckBoxSelectAll.Checked += _raCheckBoxSelectAll_Checked;
                _raCheckBoxSelectAll.Unchecked += _raCheckBoxSelectAll_Unchecked;
                // If the template's check box starts checked, the Checked logic is run by hand so
                // the items and panels match that initial state; null or false need nothing.
                if (_raCheckBoxSelectAll.IsChecked.HasValue)
                {
                    if (_raCheckBoxSelectAll.IsChecked.Value)
                    {
                        _raCheckBoxSelectAll_Checked(null, null);
                    }
                }
            }

            _itemsPanel = GetTemplateChild("ItemsPanel") as ItemsPanel;
            _resizer = GetTemplateChild(PartResizer) as PopupResizer;
            _popupBorder = GetTemplateChild(PartRootPopupElement) as Border;

            _popup = GetTemplateChild("Popup") as Popup;
            if (_popup != null)
            {
                // Each time the drop-down opens, the root popup element's Height is reset to NaN
                // so it returns to automatic sizing. A missing element or any error is only
                // written to the console.
                _popup.Opened += delegate(object o, EventArgs args)
                {
                    try
                    {
                        if (_popupBorder != null)
                        {
                            _popupBorder.Height = double.NaN;
                        }
                        else
                            System.Console.WriteLine("popupBorder not found");
                    }
                    catch (Exception x)
                    {
                        System.Console.WriteLine(x);
                    }
                };
            }
        }

        /// <summary>
        /// Swallows Space while the drop-down is closed, so it is not typed into the text box;
        /// RaComboBoxEx_KeyUp then decides whether Space opens the list.
        /// </summary>
        private void PreviewKeyDownHandler(object sender, KeyEventArgs e)
        {
            IgnoreKeyIfComboboxIsClosed(e, Key.Space);
        }

        private void IgnoreKeyIfComboboxIsClosed(KeyEventArgs args, Key ignoredKey)
        {
            if (!IsDropDownOpen && args.Key == ignoredKey) args.Handled = true;
        }

        private void RaComboBoxEx_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Space)
            {
                // Opens the list when the text is empty, or when it is a single space and custom
                // values are not ignored; that space is cleared first. Any other text leaves Space
                // alone.
                if (string.IsNullOrEmpty(Text) || (Text==" " && this.CustomValueEnteredAction!= CustomValueEnteredActions.Ignore))
                {
                    Text = "";
                    IsDropDownOpen = true;
                    return;
                }
            }
        }

        /// <summary>
        /// Keeps the select-all check box equal to whether every data item is selected: checked at
        /// 4 of 4, unchecked at 3 of 4. Skipped in the designer, while a check box handler is
        /// itself changing the selection, or when the template has no check box.
        /// </summary>
        protected override void OnSelectionChanged(IList<object> previouslySelected, IList<object> newlySelected)
        {
            base.OnSelectionChanged(previouslySelected, newlySelected);
            if (DesignerProperties.GetIsInDesignMode(this))
                return;

            if (_handleCheckBoxSelectAllCheckedChanged)
                return;

            if (_raCheckBoxSelectAll == null)
                return;
            
            _handleSelectionChanged = true;

            try
            {
                var n = DataCount == SelectedItems.Count;
                if (_raCheckBoxSelectAll.IsChecked != n)
                {
                    // Checked is detached so that setting true does not rerun the select-all loop
                    // or hide the panels. Unchecked stays attached, but with
                    // _handleSelectionChanged set it only shows the panels again.
                    _raCheckBoxSelectAll.Checked -= _raCheckBoxSelectAll_Checked;
                    _raCheckBoxSelectAll.IsChecked = n;
                    _raCheckBoxSelectAll.Checked += _raCheckBoxSelectAll_Checked;
                }
            }
            finally
            {
                // Reset in finally so an exception does not leave the check box handlers ignoring
                // selection from then on.
                _handleSelectionChanged = false;
            }
        }

        /// <summary>
        /// Selects every item unless the change came from OnSelectionChanged, then hides the
        /// multi-select content and the edit border.
        /// </summary>
        private void _raCheckBoxSelectAll_Checked(object sender, RoutedEventArgs e)
        {
            if (!_handleSelectionChanged && Items != null)
            {
                _handleCheckBoxSelectAllCheckedChanged = true;
                foreach (ComboEditorItem item in Items) item.IsSelected = true;
                _handleCheckBoxSelectAllCheckedChanged = false;
            }
            if (_stackPanelMultiSelectContentPanel != null) _stackPanelMultiSelectContentPanel.Visibility = Visibility.Hidden;
            if (_borderEditMode != null) _borderEditMode.Visibility = Visibility.Hidden;
        }

        private void _raCheckBoxSelectAll_Unchecked(object sender, RoutedEventArgs e)
        {
            // Clears the selection only when every item is still selected. With 3 of 3 selected,
            // all 3 are deselected; if any item is already unselected, the selection is left as it
            // is. The panels hidden by Checked are shown again either way.
            if (!_handleSelectionChanged)
            {
                _handleCheckBoxSelectAllCheckedChanged = true;
                bool a = true;
                foreach (ComboEditorItem item in Items)
                {
                    if (!item.IsSelected)
                    {
                        a = false;
                        break;
                    }
                }
                if (a)
                    foreach (ComboEditorItem item in Items)
                    {
                        // A NullReferenceException from one item is ignored so the remaining items
                        // are still cleared.
                        try
                        {
                            item.IsSelected = false;
                        }
                        catch(NullReferenceException)
                        {
                        }
                    }
                _handleCheckBoxSelectAllCheckedChanged = false;
            }
            if (_stackPanelMultiSelectContentPanel != null) _stackPanelMultiSelectContentPanel.Visibility = Visibility.Visible;
            if (_borderEditMode != null) _borderEditMode.Visibility = Visibility.Visible;
        }


        /// <summary>
        /// Stores item as the first match and returns true; returns false once a match is already
        /// held.
        /// </summary>
        private bool TakeItem(ref object selected, object item)
        {
            if (selected==null)
            {
                selected = item;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Type-to-select: when nothing is selected and the text is not empty, it looks for items
        /// whose filter field contains the text and selects one only if exactly one matches. The
        /// test is case-sensitive: with items Apple and Pineapple, typing "apple" matches only
        /// Pineapple and selects it, while "pple" matches both and selects nothing.
        /// </summary>
        private void AutoSelect_TextChanged(object sender, TextChangedEventArgs e)
        {          
            var comparison = ComparisonOperator.Contains;
            if (SelectedItems == null || SelectedItems.Count > 0) { return; }
            var tb = sender as SpecializedTextBox;
            if (string.IsNullOrEmpty(tb.Text)) { return; }

            object selected = null;

            if (ItemFilters == null) return;

            foreach (ComboItemFilter filter in this.ItemFilters)
            {
                if (ItemsSource == null) return;

                foreach (var item in ItemsSource)
                {
                    if (filter.FieldName == null)
                    {
                        Console.WriteLine("error: FieldName is null");
                        continue;
                    }
                    // The field value is read by reflection, so items without that property, or
                    // whose value is not a non-empty string, are skipped.
                    PropertyInfo prop = item.GetType().GetProperty(filter.FieldName);
                    if (prop != null)
                    {
                        var str = prop.GetValue(item, null) as string;
                        if (!String.IsNullOrEmpty(str))
                        {
                            switch (comparison)
                            {
                                case ComparisonOperator.Contains:
                                    if (str.Contains(tb.Text))
                                    {
                                        // A second match ends the search with nothing selected.
                                        if (TakeItem(ref selected,item)==false)
                                        
                                            return;
                                        }
                                    break;
                                default:
                                    break;
                            }
                        }

                    }
                }
            }
            if (selected!=null)
            {
                SelectedItem = selected;
            }
        }

        private void AutoDropDown_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (IsDropDownOpen)
                return;
            if (IsEnabled)
                return;
            var tb = sender as SpecializedTextBox;
            // With empty text, Space opens the list and is marked handled so no space is typed.
            if (!string.IsNullOrEmpty(tb.Text)) return;
            if (e.Key == Key.Space)
            {
                e.Handled = true;
                IsDropDownOpen = true;
            }
        }

    }
}
