// Stand-in for the Infragistics WPF combo editors (Infragistics.Controls.Editors): own code, written
// from what the callers use. A combo editor is a WPF ComboBox that wraps each data item in an item
// object, keeps a list of selected data items and filters its list by the typed text.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Infragistics.Controls.Editors
{
    /// <summary>What a combo editor does with typed text that matches no item.</summary>
    public enum CustomValueEnteredActions { Ignore, Allow, Add, None }

    /// <summary>Which columns of a multi-column combo the typed text filters on.</summary>
    public enum FilterMode { FilterOnPrimaryColumnOnly, FilterOnAllColumns }

    /// <summary>Selection change of a combo editor: the data items that left and joined the selection.</summary>
    public class SelectionChangedEventArgs : EventArgs
    {
        public SelectionChangedEventArgs(IList removedItems, IList addedItems)
        {
            RemovedItems = removedItems;
            AddedItems = addedItems;
        }

        public IList RemovedItems { get; }
        public IList AddedItems { get; }
    }

    /// <summary>A filter on one property of the data items: an item passes when one condition holds.</summary>
    public class ComboItemFilter : INotifyPropertyChanged
    {
        private string _fieldName;

        public ComboItemFilter()
        {
            Conditions = new ObservableCollection<ComparisonCondition>();
            Conditions.CollectionChanged += (s, e) => OnPropertyChanged(nameof(Conditions));
        }

        public string FieldName
        {
            get { return _fieldName; }
            set { _fieldName = value; OnPropertyChanged(nameof(FieldName)); }
        }

        public ObservableCollection<ComparisonCondition> Conditions { get; }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));

        /// <summary>True when the item's field meets a condition, each compared with the typed text.</summary>
        internal bool Matches(object item, string text)
        {
            object value = item;
            if (!string.IsNullOrEmpty(FieldName) && item != null)
            {
                var prop = TypeDescriptor.GetProperties(item)[FieldName];
                value = prop?.GetValue(item);
            }
            return Conditions.Count == 0
                ? ComparisonCondition.Compare(ComparisonOperator.Contains, value, text)
                : Conditions.Any(c => ComparisonCondition.Compare(c.Operator, value, c.FilterValue ?? text));
        }
    }

    /// <summary>The wrapper of one data item in a combo editor's Items.</summary>
    public abstract class ComboEditorItemBase<TControl> : INotifyPropertyChanged where TControl : FrameworkElement
    {
        private bool _isSelected;
        private bool _isFocused;

        internal Action<ComboEditorItemBase<TControl>> SelectionChangedCallback;

        public object Data { get; internal set; }

        public TControl Control { get; internal set; }

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                if (_isSelected == value) return;
                _isSelected = value;
                OnPropertyChanged(nameof(IsSelected));
                SelectionChangedCallback?.Invoke(this);
            }
        }

        public bool IsFocused
        {
            get { return _isFocused; }
            set { _isFocused = value; OnPropertyChanged(nameof(IsFocused)); }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }

    /// <summary>
    /// Base of the combo editors: Items holds one wrapper per data item, SelectedItems the selected
    /// data items, ItemFilters the filters that the typed text runs through.
    /// </summary>
    public abstract class ComboEditorBase<T, TControl> : ComboBox, INotifyPropertyChanged
        where T : ComboEditorItemBase<TControl>, new()
        where TControl : FrameworkElement
    {
        public static new readonly DependencyProperty ItemsSourceProperty = ItemsControl.ItemsSourceProperty;

        public static readonly DependencyProperty CustomValueEnteredActionProperty = DependencyProperty.Register(
            nameof(CustomValueEnteredAction), typeof(CustomValueEnteredActions), typeof(ComboEditorBase<T, TControl>),
            new PropertyMetadata(CustomValueEnteredActions.Ignore));

        public static readonly DependencyProperty AllowFilteringProperty = DependencyProperty.Register(
            nameof(AllowFiltering), typeof(bool), typeof(ComboEditorBase<T, TControl>), new PropertyMetadata(true));

        public static readonly DependencyProperty EditAreaBackgroundProperty = DependencyProperty.Register(
            nameof(EditAreaBackground), typeof(Brush), typeof(ComboEditorBase<T, TControl>), new PropertyMetadata(null));

        public static readonly DependencyProperty IsTouchSupportEnabledProperty = DependencyProperty.Register(
            nameof(IsTouchSupportEnabled), typeof(bool), typeof(ComboEditorBase<T, TControl>), new PropertyMetadata(false));

        public static readonly DependencyProperty MinDropDownHeightProperty = DependencyProperty.Register(
            nameof(MinDropDownHeight), typeof(double), typeof(ComboEditorBase<T, TControl>), new PropertyMetadata(0.0));

        public static readonly DependencyProperty SelectedItemsResetButtonVisibilityProperty = DependencyProperty.Register(
            nameof(SelectedItemsResetButtonVisibility), typeof(Visibility), typeof(ComboEditorBase<T, TControl>),
            new PropertyMetadata(Visibility.Collapsed));

        private readonly ObservableCollection<T> _items = new ObservableCollection<T>();
        private bool _syncing;

        static ComboEditorBase()
        {
            TextProperty.OverrideMetadata(typeof(ComboEditorBase<T, TControl>),
                new FrameworkPropertyMetadata(string.Empty, (d, e) => ((ComboEditorBase<T, TControl>)d).ApplyFilters((string)e.NewValue)));
        }

        protected ComboEditorBase()
        {
            SelectedItems = new ObservableCollection<object>();
            ItemFilters = new ObservableCollection<ComboItemFilter>();
            Items = new ReadOnlyObservableCollection<T>(_items);
        }

        /// <summary>One wrapper per data item, in the order of the items source.</summary>
        public new ReadOnlyObservableCollection<T> Items { get; }

        public ObservableCollection<object> SelectedItems { get; }

        public ObservableCollection<ComboItemFilter> ItemFilters { get; }

        /// <summary>The number of data items.</summary>
        public int DataCount => _items.Count;

        public CustomValueEnteredActions CustomValueEnteredAction
        {
            get { return (CustomValueEnteredActions)GetValue(CustomValueEnteredActionProperty); }
            set { SetValue(CustomValueEnteredActionProperty, value); }
        }

        public bool AllowFiltering
        {
            get { return (bool)GetValue(AllowFilteringProperty); }
            set { SetValue(AllowFilteringProperty, value); }
        }

        public Brush EditAreaBackground
        {
            get { return (Brush)GetValue(EditAreaBackgroundProperty); }
            set { SetValue(EditAreaBackgroundProperty, value); }
        }

        public bool IsTouchSupportEnabled
        {
            get { return (bool)GetValue(IsTouchSupportEnabledProperty); }
            set { SetValue(IsTouchSupportEnabledProperty, value); }
        }

        public double MinDropDownHeight
        {
            get { return (double)GetValue(MinDropDownHeightProperty); }
            set { SetValue(MinDropDownHeightProperty, value); }
        }

        public Visibility SelectedItemsResetButtonVisibility
        {
            get { return (Visibility)GetValue(SelectedItemsResetButtonVisibilityProperty); }
            set { SetValue(SelectedItemsResetButtonVisibilityProperty, value); }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            if (e.Property.OwnerType.IsSubclassOf(typeof(ComboBox)) || e.Property == TextProperty || e.Property == SelectedItemProperty)
                OnPropertyChanged(e.Property.Name);
        }

        /// <summary>Raised before the drop-down opens; a handler may cancel it.</summary>
        public event EventHandler<CancelEventArgs> DropDownOpening;

        /// <summary>Raised when data items join or leave the selection.</summary>
        public new event EventHandler<SelectionChangedEventArgs> SelectionChanged;

        /// <summary>Makes the item for a typed value that matches no data item; a derived editor may return null to refuse it.</summary>
        protected virtual T CreateItem()
        {
            return new T();
        }

        /// <summary>Called after the selection changed, with the data items selected before and now.</summary>
        protected virtual void OnSelectionChanged(IList<object> previouslySelected, IList<object> newlySelected)
        {
            var removed = previouslySelected.Except(newlySelected).ToList();
            var added = newlySelected.Except(previouslySelected).ToList();
            SelectionChanged?.Invoke(this, new SelectionChangedEventArgs(removed, added));
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            RebuildItems();
        }

        /// <summary>
        /// DropDownOpening is raised here only after WPF has already opened the drop-down, which is
        /// then closed again if a handler cancels. In Infragistics it is raised before the
        /// drop-down opens.
        /// </summary>
        protected override void OnDropDownOpened(EventArgs e)
        {
            var args = new CancelEventArgs();
            DropDownOpening?.Invoke(this, args);
            if (args.Cancel)
            {
                IsDropDownOpen = false;
                return;
            }
            base.OnDropDownOpened(e);
        }

        /// <summary>
        /// Unlike Infragistics' XamComboEditor, which can hold several selected items when
        /// AllowMultipleSelection is on, a selection made through the WPF ComboBox here replaces
        /// SelectedItems with the single SelectedItem. Any further items chosen by setting
        /// IsSelected on their wrappers are dropped at that point.
        /// </summary>
        protected override void OnSelectionChanged(System.Windows.Controls.SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            if (_syncing) return;
            var before = SelectedItems.ToList();
            _syncing = true;
            try
            {
                SelectedItems.Clear();
                if (SelectedItem != null) SelectedItems.Add(SelectedItem);
                foreach (var item in _items) item.IsSelected = SelectedItems.Contains(item.Data);
            }
            finally { _syncing = false; }
            OnSelectionChanged(before, SelectedItems.ToList());
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            if (CustomValueEnteredAction != CustomValueEnteredActions.Add || string.IsNullOrEmpty(Text)) return;
            if (_items.Any(i => string.Equals(GetDisplayText(i.Data), Text, StringComparison.CurrentCulture))) return;
            var item = CreateItem();
            if (item == null) return;
            Attach(item, Text);
            _items.Add(item);
        }

        private void RebuildItems()
        {
            foreach (var item in _items) item.SelectionChangedCallback = null;
            _items.Clear();
            foreach (var data in base.Items.SourceCollection)
            {
                var item = new T();
                Attach(item, data);
                item.IsSelected = SelectedItems.Contains(data);
                _items.Add(item);
            }
        }

        private void Attach(T item, object data)
        {
            item.Data = data;
            item.SelectionChangedCallback = ItemSelectionChanged;
        }

        /// <summary>An item's IsSelected was set: the list of selected data items follows it.</summary>
        private void ItemSelectionChanged(ComboEditorItemBase<TControl> item)
        {
            if (_syncing) return;
            var before = SelectedItems.ToList();
            _syncing = true;
            try
            {
                if (item.IsSelected && !SelectedItems.Contains(item.Data)) SelectedItems.Add(item.Data);
                if (!item.IsSelected) SelectedItems.Remove(item.Data);
                SelectedItem = SelectedItems.FirstOrDefault();
            }
            finally { _syncing = false; }
            OnSelectionChanged(before, SelectedItems.ToList());
        }

        private string GetDisplayText(object data)
        {
            if (data == null || string.IsNullOrEmpty(DisplayMemberPath)) return data?.ToString();
            return TypeDescriptor.GetProperties(data)[DisplayMemberPath]?.GetValue(data)?.ToString();
        }

        /// <summary>Shows only the data items that pass a filter with the typed text.</summary>
        private void ApplyFilters(string text)
        {
            var view = base.Items;
            if (!view.CanFilter) return;
            if (!AllowFiltering || ItemFilters.Count == 0 || string.IsNullOrEmpty(text) || SelectedItem != null && GetDisplayText(SelectedItem) == text)
            {
                if (view.Filter != null) view.Filter = null;
                return;
            }
            view.Filter = data => ItemFilters.Any(f => f.Matches(data, text));
        }
    }
}
