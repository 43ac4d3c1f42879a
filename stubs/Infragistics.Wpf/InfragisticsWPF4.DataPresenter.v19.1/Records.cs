// Stand-in for the Infragistics WPF data presenter (Infragistics.Windows.DataPresenter): own code,
// written from what the callers use. A record stands for one data item of the grid's data source,
// a cell for one field of it.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using Infragistics.Windows.Selection;

namespace Infragistics.Windows.DataPresenter
{
    /// <summary>A row of a grid.</summary>
    public abstract class Record : INotifyPropertyChanged, ISelectableItem
    {
        private bool _isSelected;

        protected Record(DataPresenterBase owner)
        {
            DataPresenter = owner;
        }

        public DataPresenterBase DataPresenter { get; }

        /// <summary>The position of the record among the grid's records, as shown.</summary>
        public int Index => DataPresenter.Records.IndexOf(this);

        public bool IsActive
        {
            get { return DataPresenter.ActiveRecord == this; }
            set
            {
                if (value) DataPresenter.ActiveRecord = this;
                else if (DataPresenter.ActiveRecord == this) DataPresenter.ActiveRecord = null;
            }
        }

        public bool IsSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; OnPropertyChanged(nameof(IsSelected)); }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string name) => PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
    }

    /// <summary>The record of one data item.</summary>
    public class DataRecord : Record
    {
        internal DataRecord(DataPresenterBase owner, object dataItem, int dataItemIndex, FieldLayout layout) : base(owner)
        {
            DataItem = dataItem;
            DataItemIndex = dataItemIndex;
            FieldLayout = layout;
            Cells = new CellCollection(layout == null ? new Cell[0] : layout.Fields.Select(f => new Cell(this, f)));
        }

        public object DataItem { get; }

        /// <summary>The position of the data item in the data source.</summary>
        public int DataItemIndex { get; }

        public FieldLayout FieldLayout { get; }

        public CellCollection Cells { get; }

        /// <summary>The stand-in shows no add-record row, so no record is one.</summary>
        public bool IsAddRecord => false;
    }

    public class RecordCollection : ObservableCollection<Record> { }

    /// <summary>The records of a grid; the stand-in's add record is a record over no data item, outside Records.</summary>
    public class RecordManager
    {
        internal RecordManager(DataPresenterBase owner)
        {
            CurrentAddRecord = new DataRecord(owner, null, -1, null);
        }

        public DataRecord CurrentAddRecord { get; }
    }

    /// <summary>The value of one field of one record.</summary>
    public class Cell : INotifyPropertyChanged, ISelectableItem
    {
        private bool _isSelected;

        internal Cell(DataRecord record, Field field)
        {
            Record = record;
            Field = field;
        }

        public DataRecord Record { get; }

        public Field Field { get; }

        /// <summary>The data item's property of the field's name; setting it writes the data item.</summary>
        public object Value
        {
            get { return Property?.GetValue(Record.DataItem); }
            set
            {
                var prop = Property;
                if (prop == null || prop.IsReadOnly) return;
                if (value is string text && prop.PropertyType != typeof(string) && prop.PropertyType != typeof(object))
                    value = text.Length == 0 ? null : prop.Converter.ConvertFromString(text);
                prop.SetValue(Record.DataItem, value);
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Value)));
            }
        }

        public object ConvertedValue => Value;

        public bool IsSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(IsSelected))); }
        }

        public bool IsActive => Record.DataPresenter.ActiveCell == this;

        private PropertyDescriptor Property =>
            Record.DataItem == null || Field.Name == null ? null : TypeDescriptor.GetProperties(Record.DataItem)[Field.Name];

        public event PropertyChangedEventHandler PropertyChanged;
    }

    public class CellCollection : ReadOnlyCollection<Cell>
    {
        internal CellCollection(IEnumerable<Cell> cells) : base(cells.ToList()) { }

        public Cell this[string fieldName] => this.FirstOrDefault(c => c.Field.Name == fieldName);

        public Cell this[Field field] => this.FirstOrDefault(c => c.Field == field);
    }

    /// <summary>What is selected in a grid.</summary>
    public class SelectedItemsHolder : IEnumerable<ISelectableItem>
    {
        public IEnumerator<ISelectableItem> GetEnumerator() => Records.Cast<ISelectableItem>().Concat(Cells).GetEnumerator();

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();

        public ObservableCollection<Record> Records { get; } = new ObservableCollection<Record>();
        public ObservableCollection<Cell> Cells { get; } = new ObservableCollection<Cell>();
    }
}
