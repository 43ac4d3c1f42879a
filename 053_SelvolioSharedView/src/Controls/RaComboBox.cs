/*
 * Extends the Infragistics combo editor with a select-all check box, a list built from plain
 * values, type-to-select and Space-to-open behaviour. Setting PrimitiveItemsSource wraps each
 * value in a RaComboBoxItem and rebinds display and value to its Text. OnApplyTemplate looks up
 * named template parts, adds a Contains filter, binds InteractionType to a RaWindow and wires
 * focus, popup and property-change handlers; several members read those parts, so the template
 * must be applied first. The select-all check box and OnSelectionChanged keep each other in step,
 * using two flags so neither reacts to changes the other makes. IsAllSelectedTextVisible drives
 * the AllTextVisibility visual state.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Data;
using Infragistics.Windows.Editors;
using Infragistics.Windows.Controls;
using System.Collections;
using Infragistics.Controls.Editors;
using System.IO;
using Selvolio.Shared.View.Types;
using Selvolio.Shared.View.Extensions;
using System.Windows.Interactivity;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// The template is expected to define these two states; UpdateAllTextVisibilityState picks one
    /// of them from IsAllSelectedTextVisible.
    /// </summary>
    [TemplateVisualState(GroupName = "AllTextVisibility", Name = "AllTextVisible")]
    [TemplateVisualState(GroupName = "AllTextVisibility", Name = "AllTextCollapsed")]
    public class RaComboBox : Infragistics.Controls.Editors.XamComboEditor
    {
        /// <summary>
        /// Names passed to GetTemplateChild in OnApplyTemplate; each must match an element name in
        /// the control template, otherwise the matching field stays null.
        /// </summary>
        private const string PartRaCheckBoxSelectAll = "PART_RaCheckBoxSelectAll";
        private const string PartMultiSelectContentPanel = "MultiSelectContentPanel";
        private const string PartTextBoxPresenter = "TextBoxPresenter";
        private const string PartBorderEditMode = "borderEditMode";
        private const string PartRootPopupElement = "RootPopupElement";
        private const string PartResizer = "Resizer";

        private RaCheckBox _raCheckBoxSelectAll;
        private StackPanel _stackPanelMultiSelectContentPanel;
        private Infragistics.Controls.Editors.Primitives.SpecializedTextBox _specializedTextBoxTextBoxPresenter;
        private System.Windows.Controls.Border _borderEditMode;
        private System.Windows.Controls.Border _popupBorder;
        private System.Windows.Controls.Primitives.Popup _popup;
        private Infragistics.Controls.Primitives.PopupResizer _resizer;


        private Infragistics.Controls.Editors.Primitives.ItemsPanel _itemsPanel;

        /// <summary>
        /// Set while the select-all handlers change item selection, so OnSelectionChanged ignores
        /// the selection events they cause.
        /// </summary>
        private bool _handleCheckBoxSelectAllCheckedChanged = false;
        /// <summary>
        /// Set while OnSelectionChanged updates the check box, so the Checked and Unchecked
        /// handlers leave the item selection alone.
        /// </summary>
        private bool _handleSelectionChanged = false;

        /// <summary>
        /// CheckBoxSelectAllIsChecked defaults to false and binds two-way by default; the default
        /// style key override makes the control look up a style keyed by its own type instead of
        /// the base editor's.
        /// </summary>
        static RaComboBox()
        {
            InteractionTypeProperty = DependencyProperty.Register("InteractionType", typeof(InteractionType), typeof(RaComboBox), new PropertyMetadata(InteractionType.Mouse));
            PrimitiveItemsSourceProperty = DependencyProperty.Register("PrimitiveItemsSource", typeof(IEnumerable), typeof(RaComboBox), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(PrimitiveItemsSourceChanged)));
            CheckBoxSelectAllVisibilityProperty = DependencyProperty.Register("CheckBoxSelectAllVisibility", typeof(Visibility), typeof(RaComboBox), new PropertyMetadata(Visibility.Collapsed, new PropertyChangedCallback(CheckBoxSelectAllVisibilityChangedCallback)));
            CheckBoxSelectAllIsCheckedProperty = DependencyProperty.Register("CheckBoxSelectAllIsChecked", typeof(bool?), typeof(RaComboBox), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, new PropertyChangedCallback(CheckBoxSelectAllIsCheckedChangedCallback)));
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaComboBox), new FrameworkPropertyMetadata(typeof(RaComboBox)));
        }

        public static readonly DependencyProperty InteractionTypeProperty;

        /// <summary>
        /// Defaults to Mouse; OnApplyTemplate binds it one-way to the InteractionType of a RaWindow
        /// when GetParent finds one.
        /// </summary>
        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }

        /// <summary>
        /// Reads and writes the template's text box directly, so it needs OnApplyTemplate to have
        /// found the TextBoxPresenter part; before that the field is null.
        /// </summary>
        public string Text
        {
            get { return _specializedTextBoxTextBoxPresenter.Text; }
            set { _specializedTextBoxTextBoxPresenter.Text = value; }
        }




        public static readonly DependencyProperty PrimitiveItemsSourceProperty;

        public IEnumerable PrimitiveItemsSource
        {
            get { return (IEnumerable)GetValue(PrimitiveItemsSourceProperty); }
            set { SetValue(PrimitiveItemsSourceProperty, value); }
        }

        /// <summary>
        /// Rebuilds ItemsSource from the new plain values and maps both display and value to
        /// RaComboBoxItem.Text, then writes back the SelectedValue saved beforehand, so an item in
        /// the new list with that same Text can be selected again; for example a selected "B" is
        /// reassigned after the source changes from {A, B} to {B, C}. Any exception is swallowed,
        /// so a null new value leaves ItemsSource as it was.
        /// </summary>
        private static void PrimitiveItemsSourceChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            RaComboBox comboBox = d as RaComboBox;
            IEnumerable source = e.NewValue as IEnumerable;
            try
            {
                object SelectedValue = comboBox.SelectedValue;
                comboBox.ItemsSource = CreateItemsSource(source);
                comboBox.DisplayMemberPath = "Text";
                comboBox.SelectedValuePath = "Text";
                comboBox.SelectedValue = SelectedValue;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Converts each element with ToString into a new RaComboBoxItem, keeping order and
        /// duplicates; a null element throws, which PrimitiveItemsSourceChanged swallows.
        /// </summary>
        private static IList<RaComboBoxItem> CreateItemsSource(IEnumerable source)
        {
            List<RaComboBoxItem> list = new List<RaComboBoxItem>();

            foreach (var item in source)
            {
                list.Add(new RaComboBoxItem(item.ToString()));
            }
            return list;
        }


        public static readonly DependencyProperty CheckBoxSelectAllVisibilityProperty;

        public Visibility CheckBoxSelectAllVisibility
        {
            get { return (Visibility)GetValue(CheckBoxSelectAllVisibilityProperty); }
            set { SetValue(CheckBoxSelectAllVisibilityProperty, value); }
        }

        /// <summary>
        /// IsAllSelectedTextVisible depends on this value, so its change is announced here.
        /// </summary>
        private static void CheckBoxSelectAllVisibilityChangedCallback(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            RaComboBox raComboBox = dependencyObject as RaComboBox;
            if (raComboBox != null)
            {
                raComboBox.RaisePropertyChanged("IsAllSelectedTextVisible");
            }
        }

        public static readonly DependencyProperty CheckBoxSelectAllIsCheckedProperty;

        public bool? CheckBoxSelectAllIsChecked
        {
            get { return (bool?)GetValue(CheckBoxSelectAllIsCheckedProperty); }
            set { SetValue(CheckBoxSelectAllIsCheckedProperty, value); }
        }

        /// <summary>
        /// Same as for visibility: the derived IsAllSelectedTextVisible is announced whenever the
        /// checked state changes.
        /// </summary>
        private static void CheckBoxSelectAllIsCheckedChangedCallback(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            RaComboBox raComboBox = dependencyObject as RaComboBox;
            if (raComboBox != null)
            {
                raComboBox.RaisePropertyChanged("IsAllSelectedTextVisible");
            }
        }



        /// <summary>
        /// Exposes the base editor's OnPropertyChanged so the callbacks and focus handlers can
        /// announce IsAllSelectedTextVisible, which the PropertyChanged handler added in
        /// OnApplyTemplate turns into a visual-state change.
        /// </summary>
        internal void RaisePropertyChanged(string prop)
        {
            OnPropertyChanged(prop);
        }


        /// <summary>
        /// True only when the select-all box is Visible, CheckBoxSelectAllIsChecked is exactly true
        /// (null counts as false) and the text box is missing or unfocused; visible and checked but
        /// focused gives false. It has no backing store, so each input change must raise
        /// PropertyChanged for it by hand.
        /// </summary>
        public bool IsAllSelectedTextVisible
        {
            get
            {
                if (CheckBoxSelectAllVisibility == Visibility.Visible && CheckBoxSelectAllIsChecked == true && (_specializedTextBoxTextBoxPresenter == null || !_specializedTextBoxTextBoxPresenter.IsFocused))
                {
                    return true;
                }
                return false;
            }
        }



        /// <summary>
        /// Text-box handlers are attached on Loaded and detached on Unloaded, following the control
        /// in and out of the visual tree.
        /// </summary>
        public RaComboBox() : base()
        {
            this.Loaded += RaComboBox_Loaded;
            this.Unloaded += RaComboBox_Unloaded;
        }

        /// <summary>
        /// Finds a SpecializedTextBox descendant and attaches the type-to-select and Space-to-open
        /// handlers; if none is found nothing is attached.
        /// </summary>
        private void RaComboBox_Loaded(object sender, RoutedEventArgs e)
        {
            Infragistics.Controls.Editors.Primitives.SpecializedTextBox sTextBox = (Infragistics.Controls.Editors.Primitives.SpecializedTextBox)Infragistics.Windows.Utilities.GetDescendantFromType(this, typeof(Infragistics.Controls.Editors.Primitives.SpecializedTextBox), false);

            if (sTextBox != null)
            {
                sTextBox.TextChanged += AutoSelect_TextChanged;
                sTextBox.PreviewKeyDown += AutoDropDown_PreviewKeyDown;
            }
        }

        /// <summary>
        /// Looks the text box up again and removes the same handlers, so a later Loaded does not
        /// add them a second time.
        /// </summary>
        private void RaComboBox_Unloaded(object sender, RoutedEventArgs e)
        {
            Infragistics.Controls.Editors.Primitives.SpecializedTextBox sTextBox = (Infragistics.Controls.Editors.Primitives.SpecializedTextBox)Infragistics.Windows.Utilities.GetDescendantFromType(this, typeof(Infragistics.Controls.Editors.Primitives.SpecializedTextBox), false);

            if (sTextBox != null)
            {
                sTextBox.TextChanged -= AutoSelect_TextChanged;
                sTextBox.PreviewKeyDown -= AutoDropDown_PreviewKeyDown;
            }
        }

        /// <summary>
        /// Each call adds a KeyUp handler and one Contains filter, binds InteractionType, and
        /// caches the template parts the other members use.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            this.KeyUp += RaComboBox_KeyUp;
            // FieldName takes DisplayMemberPath as it is at this moment; AutoSelect_TextChanged
            // reads the same name later to find the property to compare.
            Infragistics.ComparisonCondition comparisonCondition = new Infragistics.ComparisonCondition();
            comparisonCondition.Operator = Infragistics.ComparisonOperator.Contains;
            Infragistics.Controls.Editors.ComboItemFilter comboItemFilter = new Infragistics.Controls.Editors.ComboItemFilter()
            {
                FieldName = this.DisplayMemberPath,
            };
            comboItemFilter.Conditions.Add(comparisonCondition);
            this.ItemFilters.Add(comboItemFilter);

            RaWindow window = this.GetParent<RaWindow>();
            if (window != null)
            {
                this.SetBinding(InteractionTypeProperty, new Binding()
                {
                    Source = window,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
            }

            this._borderEditMode = GetTemplateChild(PartBorderEditMode) as System.Windows.Controls.Border;
            _specializedTextBoxTextBoxPresenter = GetTemplateChild(PartTextBoxPresenter) as Infragistics.Controls.Editors.Primitives.SpecializedTextBox;
            if (_specializedTextBoxTextBoxPresenter != null)
            {
                // Focus changes alter IsAllSelectedTextVisible, so both events announce it.
                _specializedTextBoxTextBoxPresenter.GotFocus += (object sender, RoutedEventArgs args) => RaisePropertyChanged("IsAllSelectedTextVisible");
                _specializedTextBoxTextBoxPresenter.LostFocus += (object sender, RoutedEventArgs args) => RaisePropertyChanged("IsAllSelectedTextVisible");
            }

            _stackPanelMultiSelectContentPanel = this.GetTemplateChild(PartMultiSelectContentPanel) as StackPanel;
            this._raCheckBoxSelectAll = (GetTemplateChild(PartRaCheckBoxSelectAll) as RaCheckBox);
            if (_raCheckBoxSelectAll != null)
            {
                _raCheckBoxSelectAll.Checked += _raCheckBoxSelectAll_Checked;
                _raCheckBoxSelectAll.Unchecked += _raCheckBoxSelectAll_Unchecked;
                // When the box is already checked at this point, the handler is run once directly
                // (it ignores its arguments) so selection and panel visibility match that initial
                // state.
                if (_raCheckBoxSelectAll.IsChecked.HasValue)
                {
                    if (_raCheckBoxSelectAll.IsChecked.Value == true)
                        _raCheckBoxSelectAll_Checked(null, null);
                }
            }


            _itemsPanel = GetTemplateChild("ItemsPanel") as Infragistics.Controls.Editors.Primitives.ItemsPanel;
            _resizer = GetTemplateChild(PartResizer) as Infragistics.Controls.Primitives.PopupResizer;
            _popupBorder = GetTemplateChild(PartRootPopupElement) as System.Windows.Controls.Border;
            _popup = GetTemplateChild("Popup") as System.Windows.Controls.Primitives.Popup;
            if (_popup != null)
            {
                // On each opening the border's Height is reset to NaN, which WPF treats as
                // automatic sizing; a missing border or any error is only written to the console.
                _popup.Opened += (object o, EventArgs args) =>
                {
                    try
                    {
                        if (_popupBorder != null)
                        {
                            _popupBorder.Height = double.NaN;
                        }
                        else {
                            Console.WriteLine("popupBorder not found");
                        }
                    }
                    catch (Exception e)
                    {
                        Console.WriteLine(e);
                    }
                };
            }

            // Sets the starting visual state now that the text box used by
            // IsAllSelectedTextVisible is known; the handler below keeps it current afterwards.
            UpdateAllTextVisibilityState();

            this.PropertyChanged += (object sender, PropertyChangedEventArgs args) =>
            {
                try
                {
                    if (args.PropertyName == "IsAllSelectedTextVisible")
                    {
                        UpdateAllTextVisibilityState();
                    }
                }
                catch (Exception e)
                {
                    Console.WriteLine(e);
                }
            };

        }


        /// <summary>
        /// Moves to AllTextVisible or AllTextCollapsed without transitions; errors are written to
        /// the console instead of being thrown.
        /// </summary>
        private void UpdateAllTextVisibilityState()
        {
            try
            {
                if (this.IsAllSelectedTextVisible)
                {
                    VisualStateManager.GoToState(this, "AllTextVisible", false);
                }
                else
                {
                    VisualStateManager.GoToState(this, "AllTextCollapsed", false);
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
        }


        /// <summary>
        /// On Space release, clears the text and opens the dropdown when the text is empty, or when
        /// it is exactly one space and CustomValueEnteredAction is not None; for example, with
        /// custom values allowed, Space in an empty box leaves " ", which is cleared before the
        /// list opens.
        /// </summary>
        private void RaComboBox_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Space)
            {
                if (string.IsNullOrEmpty(this.Text) || (this.Text == " " && this.CustomValueEnteredAction != CustomValueEnteredActions.None))
                {
                    this.Text = "";
                    IsDropDownOpen = true;
                }
            }
        }


        /// <summary>
        /// Keeps the select-all box equal to whether every item is selected: with DataCount 3,
        /// selecting the third item checks it and deselecting one of three unchecks it. Skipped in
        /// the designer, while the select-all handlers change the selection, and when the template
        /// has no select-all box.
        /// </summary>
        protected override void OnSelectionChanged(IList<object> previouslySelected, IList<object> newlySelected)
        {
            base.OnSelectionChanged(previouslySelected, newlySelected);

            if (System.ComponentModel.DesignerProperties.GetIsInDesignMode(this)) return;


            if (_handleCheckBoxSelectAllCheckedChanged == true) return;
            if (_raCheckBoxSelectAll == null) return;

            _handleSelectionChanged = true;
            try
            {
                bool isAllItemsSelected = (DataCount == SelectedItems.Count);
                if (_raCheckBoxSelectAll.IsChecked != isAllItemsSelected)
                {
                    // Checked is detached while IsChecked is set so syncing does not trigger
                    // select-all; Unchecked stays attached but sees _handleSelectionChanged and
                    // only shows the panels again.
                    _raCheckBoxSelectAll.Checked -= new RoutedEventHandler(_raCheckBoxSelectAll_Checked);
                    _raCheckBoxSelectAll.IsChecked = isAllItemsSelected;
                    _raCheckBoxSelectAll.Checked += new RoutedEventHandler(_raCheckBoxSelectAll_Checked);
                }
            }
            finally
            {
                _handleSelectionChanged = false;
            }

        }

        /// <summary>
        /// Selects every ComboEditorItem unless the check came from OnSelectionChanged, with the
        /// flag raised so these changes are not echoed back to the check box, then hides the
        /// multi-select panel and edit border; Hidden keeps their layout space.
        /// </summary>
        private void _raCheckBoxSelectAll_Checked(object sender, RoutedEventArgs e)
        {
            if (_handleSelectionChanged == false)
            {
                if (this.Items != null)
                {
                    _handleCheckBoxSelectAllCheckedChanged = true;
                    foreach (var item in this.Items.OfType<ComboEditorItem>())
                    {
                        item.IsSelected = true;
                    }
                    _handleCheckBoxSelectAllCheckedChanged = false;
                }
            }

            if (_stackPanelMultiSelectContentPanel != null)
                _stackPanelMultiSelectContentPanel.Visibility = Visibility.Hidden;

            if (_borderEditMode != null)
                _borderEditMode.Visibility = Visibility.Hidden;

        }

        /// <summary>
        /// When the user unchecks, the selection is cleared only if every item is still selected,
        /// otherwise it is left as it is; an item throwing NullReferenceException is skipped. The
        /// panel and border are then shown again in every case.
        /// </summary>
        private void _raCheckBoxSelectAll_Unchecked(object sender, RoutedEventArgs e)
        {
            if (_handleSelectionChanged == false)
            {
                _handleCheckBoxSelectAllCheckedChanged = true;
                
                bool allItemsChecked = true;
                foreach (var item in this.Items.OfType<ComboEditorItem>())
                {
                    if (item.IsSelected == false)
                    {
                        allItemsChecked = false;
                        break;
                    }
                }

                if (allItemsChecked)
                {
                    foreach (var item in this.Items.OfType<ComboEditorItem>())
                    {
                        try
                        {
                            item.IsSelected = false;
                        }
                        catch (NullReferenceException) { 
                        }
                    }
                }
                _handleCheckBoxSelectAllCheckedChanged = false;
            }
            if (_stackPanelMultiSelectContentPanel != null)
                _stackPanelMultiSelectContentPanel.Visibility = Visibility.Visible;

            if (_borderEditMode != null)
                _borderEditMode.Visibility = Visibility.Visible;

        }


        /// <summary>
        /// Stores item only into an empty slot: true for the first match, false once a match is
        /// already held, which tells the caller a second match exists.
        /// </summary>
        private bool TakeItem(ref object selected, object item)
        {
            if (selected != null)
                return false;
            selected = item;
            return true;
        }
        /// <summary>
        /// Runs only when nothing is selected and the text is non-empty. For each filter it scans
        /// ItemsSource, reads the filter's FieldName property by reflection and tests for a
        /// case-sensitive substring. One match becomes SelectedItem; a second ends the search with
        /// nothing selected. With items Apple, Banana, Cherry, "an" selects Banana, while "e"
        /// matches Apple and Cherry and selects nothing.
        /// </summary>
        private void AutoSelect_TextChanged(object sender, TextChangedEventArgs e)
        {
            Infragistics.ComparisonOperator comparisonOperator = Infragistics.ComparisonOperator.Contains;
            if (this.SelectedItems == null || this.SelectedItems.Count > 0)
                return;

            Infragistics.Controls.Editors.Primitives.SpecializedTextBox sTextBox = sender as Infragistics.Controls.Editors.Primitives.SpecializedTextBox;
            if (string.IsNullOrEmpty(sTextBox.Text))
                return;

            object res = null;
            if (this.ItemFilters == null)
                return;

            foreach (Infragistics.Controls.Editors.ComboItemFilter itemFilter in this.ItemFilters)
            {
                if (this.ItemsSource == null) return;
                // Matches are counted per filter and item, so one item matched under two filters
                // also counts as a second match.
                foreach (object item in this.ItemsSource)
                {
                    if (itemFilter.FieldName == null)
                    {
                        Console.WriteLine("error: FieldName is null");
                        continue;
                    }
                    // Items lacking the named property, or whose value is not a non-empty string,
                    // are skipped.
                    PropertyInfo pi = item.GetType().GetProperty(itemFilter.FieldName);
                    if (pi != null)
                    {
                        string v = pi.GetValue(item, null) as string;
                        if (!string.IsNullOrEmpty(v))
                        {
                            switch (comparisonOperator)
                            {
                                case Infragistics.ComparisonOperator.Contains:
                                    if (v.Contains(sTextBox.Text))
                                    {
                                        if (!TakeItem(ref res, item))
                                            return;
                                    }
                                    break;
                            }

                        }
                    }
                }
            }
            if (res != null)
            {
                this.SelectedItem = res;
            }

        }



        #region autodropdown
        private void AutoDropDown_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (this.IsDropDownOpen) return;

            if (this.IsEnabled == true) return;

            Infragistics.Controls.Editors.Primitives.SpecializedTextBox sTextBox = sender as Infragistics.Controls.Editors.Primitives.SpecializedTextBox;

            if (!string.IsNullOrEmpty(sTextBox.Text))
                return;

            // With empty text, Space is marked handled so no space character is typed, and the
            // dropdown opens instead.
            if (e.Key == Key.Space)
            {
                e.Handled = true;
                IsDropDownOpen = true;
            }

        }
        #endregion


    }
}
