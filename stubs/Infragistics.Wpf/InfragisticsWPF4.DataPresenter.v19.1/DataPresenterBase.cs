// Stand-in for the Infragistics WPF data presenter (DataPresenterBase, XamDataGrid): own code,
// written from what the callers use. The grid is a ListView whose items are the records made over
// DataSource, shown in a GridView with one column per visible field of the first field layout.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Infragistics.Windows.DataPresenter.Events;

namespace Infragistics.Windows.DataPresenter
{
    public class DataPresenterBase : ListView
    {
        public static readonly DependencyProperty DataSourceProperty = DependencyProperty.Register(
            nameof(DataSource), typeof(IEnumerable), typeof(DataPresenterBase),
            new PropertyMetadata(null, (d, e) => ((DataPresenterBase)d).OnDataSourceChanged(e.OldValue as IEnumerable, e.NewValue as IEnumerable)));

        /// <summary>
        /// The value is stored, but nothing in this stub reads it, so no group-by area is ever
        /// shown, whereas Infragistics places a group-by area at the chosen location.
        /// </summary>
        public static readonly DependencyProperty GroupByAreaLocationProperty = DependencyProperty.Register(
            nameof(GroupByAreaLocation), typeof(GroupByAreaLocation), typeof(DataPresenterBase),
            new PropertyMetadata(GroupByAreaLocation.None));

        private Cell _activeCell;
        private bool _syncing;
        private Field _sortField;
        private bool _sortDescending;
        private bool _rebuilding;
        private RecordManager _recordManager;

        public DataPresenterBase()
        {
            Records = new RecordCollection();
            FieldLayouts = new FieldLayoutCollection();
            FieldLayouts.CollectionChanged += (s, e) =>
            {
                if (e.NewItems != null)
                    foreach (FieldLayout layout in e.NewItems) layout.Changed += (ls, le) => RebuildRecords();
                RebuildRecords();
            };
            SelectedItems = new SelectedItemsHolder();
            SelectedItems.Records.CollectionChanged += (s, e) => SelectRecords();
            SelectionMode = SelectionMode.Extended;
            base.ItemsSource = Records;
        }

        public IEnumerable DataSource
        {
            get { return (IEnumerable)GetValue(DataSourceProperty); }
            set { SetValue(DataSourceProperty, value); }
        }

        public GroupByAreaLocation GroupByAreaLocation
        {
            get { return (GroupByAreaLocation)GetValue(GroupByAreaLocationProperty); }
            set { SetValue(GroupByAreaLocationProperty, value); }
        }

        public FieldLayoutCollection FieldLayouts { get; }

        public FieldLayoutSettings FieldLayoutSettings { get; set; } = new FieldLayoutSettings();

        public FieldSettings FieldSettings { get; set; } = new FieldSettings();

        /// <summary>One record per data item, in the order shown.</summary>
        public RecordCollection Records { get; }

        public new SelectedItemsHolder SelectedItems { get; }

        public Record ActiveRecord
        {
            get { return SelectedItem as Record; }
            set { SelectedItem = value; }
        }

        public Cell ActiveCell
        {
            get { return _activeCell != null && _activeCell.Record == ActiveRecord ? _activeCell : null; }
            set
            {
                _activeCell = value;
                if (value != null) ActiveRecord = value.Record;
            }
        }

        public static readonly DependencyProperty ActiveDataItemProperty = DependencyProperty.Register(
            nameof(ActiveDataItem), typeof(object), typeof(DataPresenterBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) =>
            {
                var grid = (DataPresenterBase)d;
                if (!Equals((grid.ActiveRecord as DataRecord)?.DataItem, e.NewValue))
                    grid.ActiveRecord = grid.Records.OfType<DataRecord>().FirstOrDefault(r => Equals(r.DataItem, e.NewValue));
            }));

        public object ActiveDataItem
        {
            get { return GetValue(ActiveDataItemProperty); }
            set { SetValue(ActiveDataItemProperty, value); }
        }

        /// <summary>The data items behind the records.</summary>
        public IList DataItems => Records.OfType<DataRecord>().Select(r => r.DataItem).ToList();

        public RecordManager RecordManager => _recordManager ?? (_recordManager = new RecordManager(this));

        /// <summary>The data items of the selected records.</summary>
        public object[] SelectedDataItems
        {
            get { return SelectedItems.Records.OfType<DataRecord>().Select(r => r.DataItem).ToArray(); }
            set
            {
                SelectedItems.Records.Clear();
                foreach (var record in Records.OfType<DataRecord>().Where(r => value != null && value.Contains(r.DataItem)))
                    SelectedItems.Records.Add(record);
            }
        }

        /// <summary>
        /// These are plain CLR events here, while the Infragistics grid raises routed events, so
        /// handlers cannot be attached through EventManager or on elements above the grid.
        /// </summary>
        public event EventHandler<RecordsDeletingEventArgs> RecordsDeleting;
        public event EventHandler<SelectedItemsChangedEventArgs> SelectedItemsChanged;
        public event EventHandler<SortedEventArgs> Sorted;
        public event EventHandler<EditModeStartingEventArgs> EditModeStarting;

        /// <summary>Makes the records anew from the data source.</summary>
        public void Refresh()
        {
            RebuildRecords();
        }

        /// <summary>
        /// Only the record's row is scrolled into view. The cell's column is not brought into view
        /// horizontally, as Infragistics does for a cell.
        /// </summary>
        public bool BringCellIntoView(Cell cell)
        {
            if (cell == null) return false;
            ScrollIntoView(cell.Record);
            return true;
        }

        /// <summary>Carries out one of the DataPresenterCommands; false when it can't be done.</summary>
        public bool ExecuteCommand(RoutedCommand command)
        {
            var active = ActiveRecord as DataRecord;
            if (command == DataPresenterCommands.RecordNext)
                return Activate(Records.IndexOf(ActiveRecord) + 1);
            if (command == DataPresenterCommands.RecordLastOverall)
                return Activate(Records.Count - 1);
            if (command == DataPresenterCommands.CellFirstInRecord)
                return ActivateCell(active, VisibleCells(active).FirstOrDefault());
            if (command == DataPresenterCommands.CellNextByTab)
            {
                var cells = VisibleCells(active).ToList();
                int next = cells.IndexOf(ActiveCell) + 1;
                if (next < cells.Count) return ActivateCell(active, cells[next]);
                var nextRecord = Records.ElementAtOrDefault(Records.IndexOf(ActiveRecord) + 1) as DataRecord;
                return ActivateCell(nextRecord, VisibleCells(nextRecord).FirstOrDefault());
            }
            if (command == DataPresenterCommands.StartEditMode)
            {
                var cell = ActiveCell;
                if (cell == null) return false;
                var args = new EditModeStartingEventArgs(cell) { Source = this };
                EditModeStarting?.Invoke(this, args);
                if (args.Cancel) return false;
                return CellValuePresenter.FromCell(cell)?.Editor?.StartEditMode() ?? false;
            }
            if (command == DataPresenterCommands.EndEditModeAndAcceptChanges)
            {
                var editor = CellValuePresenter.FromCell(ActiveCell)?.Editor;
                if (editor == null || !editor.IsInEditMode) return false;
                editor.EndEditMode(true, false);
                return true;
            }
            if (command == DataPresenterCommands.DeleteSelectedDataRecords)
                return DeleteSelectedDataRecords();
            // Any command other than the seven handled above returns false here, whereas
            // Infragistics carries out every command in DataPresenterCommands.
            return false;
        }

        /// <summary>Sorts the records by the field's values, the other way round on a second click.</summary>
        internal void SortByField(Field field)
        {
            if (field == null) return;
            _sortDescending = _sortField == field && !_sortDescending;
            _sortField = field;
            var ordered = Records.OfType<DataRecord>().OrderBy(r => r.Cells[field]?.Value as IComparable, Comparer<IComparable>.Default).ToList();
            if (_sortDescending) ordered.Reverse();
            for (int i = 0; i < ordered.Count; i++)
            {
                int from = Records.IndexOf(ordered[i]);
                if (from != i) Records.Move(from, i);
            }
            Sorted?.Invoke(this, new SortedEventArgs(field));
        }

        protected override DependencyObject GetContainerForItemOverride() => new DataRecordPresenter();

        protected override bool IsItemItsOwnContainerOverride(object item) => item is RecordPresenter;

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            ActiveDataItem = (ActiveRecord as DataRecord)?.DataItem;
            if (_syncing) return;
            _syncing = true;
            try
            {
                SelectedItems.Records.Clear();
                foreach (Record record in base.SelectedItems) SelectedItems.Records.Add(record);
                foreach (var record in Records) record.IsSelected = base.SelectedItems.Contains(record);
            }
            finally { _syncing = false; }
            SelectedItemsChanged?.Invoke(this, new SelectedItemsChangedEventArgs());
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Key == Key.Delete && !e.Handled && !(ActiveCell != null && CellValuePresenter.FromCell(ActiveCell)?.Editor?.IsInEditMode == true))
                e.Handled = DeleteSelectedDataRecords();
        }

        private IEnumerable<Cell> VisibleCells(DataRecord record) =>
            record == null ? Enumerable.Empty<Cell>() : record.Cells.Where(c => c.Field.Visibility == Visibility.Visible);

        private bool Activate(int index)
        {
            if (index < 0 || index >= Records.Count) return false;
            ActiveRecord = Records[index];
            ScrollIntoView(ActiveRecord);
            return true;
        }

        private bool ActivateCell(DataRecord record, Cell cell)
        {
            if (record == null || cell == null) return false;
            ActiveCell = cell;
            ScrollIntoView(record);
            return true;
        }

        /// <summary>Asks RecordsDeleting, then removes the selected records' data items from the source.</summary>
        private bool DeleteSelectedDataRecords()
        {
            if (FieldLayoutSettings?.AllowDelete == false) return false;
            var records = SelectedItems.Records.OfType<DataRecord>().ToList();
            if (records.Count == 0) return false;
            var args = new RecordsDeletingEventArgs(records);
            RecordsDeleting?.Invoke(this, args);
            if (args.Cancel) return false;
            if (args.DisplayPromptMessage &&
                MessageBox.Show(records.Count + " Datensatz/Datensätze löschen?", "Löschen", MessageBoxButton.OKCancel) != MessageBoxResult.OK)
                return false;
            var list = SourceList();
            foreach (var record in records)
            {
                if (record.DataItem is System.Data.DataRowView row) row.Delete();
                else if (list != null && !list.IsReadOnly && !list.IsFixedSize) list.Remove(record.DataItem);
            }
            RebuildRecords();
            return true;
        }

        private IList SourceList()
        {
            var source = DataSource;
            if (source is IListSource listSource) return listSource.GetList();
            return source as IList;
        }

        private void OnDataSourceChanged(IEnumerable oldSource, IEnumerable newSource)
        {
            if (oldSource is INotifyCollectionChanged oldNotify) oldNotify.CollectionChanged -= SourceCollectionChanged;
            if (oldSource is IBindingList oldBinding) oldBinding.ListChanged -= SourceListChanged;
            var list = SourceList();
            if (list is INotifyCollectionChanged notify) notify.CollectionChanged += SourceCollectionChanged;
            else if (list is IBindingList binding) binding.ListChanged += SourceListChanged;
            RebuildRecords();
        }

        /// <summary>
        /// Any change in the source discards all records and makes them anew. Infragistics updates
        /// its records in step with each change instead.
        /// </summary>
        private void SourceCollectionChanged(object sender, NotifyCollectionChangedEventArgs e) => RebuildRecords();

        private void SourceListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType != ListChangedType.ItemChanged) RebuildRecords();
        }

        /// <summary>Makes one record per data item, and the fields from the data when they are to be generated.</summary>
        private void RebuildRecords()
        {
            if (_rebuilding) return;
            _rebuilding = true;
            try
            {
                var source = (IEnumerable)SourceList() ?? DataSource;
                var items = source == null ? new List<object>() : source.Cast<object>().ToList();
                // Only the first field layout is used here, so records never get child layouts as
                // Infragistics gives hierarchical data.
                var layout = FieldLayouts.FirstOrDefault();
                if (FieldLayoutSettings?.AutoGenerateFields != false && (layout == null || layout.Fields.Count == 0) && items.Count > 0)
                {
                    var properties = source is ITypedList typed ? typed.GetItemProperties(null) : TypeDescriptor.GetProperties(items[0]);
                    if (layout == null)
                    {
                        layout = new FieldLayout();
                        FieldLayouts.Add(layout);
                    }
                    foreach (PropertyDescriptor p in properties) layout.Fields.Add(new Field { Name = p.Name });
                }
                var active = ActiveDataItem;
                Records.Clear();
                for (int i = 0; i < items.Count; i++) Records.Add(new DataRecord(this, items[i], i, layout));
                if (active != null) ActiveDataItem = active;
                RebuildView();
            }
            finally { _rebuilding = false; }
        }

        /// <summary>One GridView column per visible field: its label as header, a CellValuePresenter as cell.</summary>
        private void RebuildView()
        {
            var layout = FieldLayouts.FirstOrDefault();
            var view = new GridView();
            if (layout != null)
            {
                foreach (var field in layout.Fields.Where(f => f.Visibility == Visibility.Visible))
                {
                    var factory = new FrameworkElementFactory(typeof(CellValuePresenter));
                    factory.SetValue(CellValuePresenter.FieldProperty, field);
                    // Only pixel widths are applied. Star and Auto lengths both become NaN, which
                    // GridView sizes to the content, so star shares of the remaining width are
                    // ignored, unlike in Infragistics.
                    var width = field.Width ?? field.Settings?.Width ?? FieldSettings?.Width;
                    view.Columns.Add(new GridViewColumn
                    {
                        Header = new LabelPresenter(field, this),
                        CellTemplate = new DataTemplate { VisualTree = factory },
                        Width = width?.UnitType == FieldLengthUnitType.Pixel ? width.Value.Value : double.NaN
                    });
                }
            }
            View = view;
        }

        /// <summary>Selects in the list the records that SelectedItems.Records holds.</summary>
        private void SelectRecords()
        {
            if (_syncing) return;
            _syncing = true;
            try
            {
                base.SelectedItems.Clear();
                foreach (var record in SelectedItems.Records) base.SelectedItems.Add(record);
            }
            finally { _syncing = false; }
        }
    }

    /// <summary>The data grid: records in rows, fields in columns.</summary>
    public class XamDataGrid : DataPresenterBase { }
}
