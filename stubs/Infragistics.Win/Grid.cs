// Stand-in for Infragistics.Win.UltraWinGrid (Infragistics WinForms, not served here): own code, written from the callers.
// UltraGrid is a DataGridView: the bound list's items become rows of band 0, list-valued properties become child
// bands whose rows show under an expanded parent row; the bands' columns (key, caption, width, hidden, sort) map onto
// the view's columns. Appearances and style settings keep what callers set; Infragistics' own drawing is left out.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinGrid
{
    public enum Activation { AllowEdit, ActivateOnly, Disabled }
    public enum AllowAddNew { Default, No, Yes }
    public enum AllowColMoving { Default, NotAllowed }
    public enum AllowColSizing { Default, None, Synchronized }
    public enum AutoFitStyle { None, ExtendLastColumn }
    public enum AutoResizeColumnWidthOptions { Default, IncludeCells }
    public enum ButtonDisplayStyle { Default, Always }
    public enum CellClickAction { Default, EditAndSelectText, RowSelect }
    public enum CellDisplayStyle { Default, PlainText, FormattedText }
    public enum ColumnAutoSizeMode { Default, VisibleRows, AllRowsInBand }
    public enum ColumnStyle { Default, Edit, DropDownList, DateWithoutDropDown }
    public enum FilterOperandStyle { Default, DateTimePicker }
    public enum FilterOperatorDefaultValue { Default, Equals }
    public enum FixedHeaderIndicator { Default, None, Button }
    public enum HeaderClickAction { Default, Select, SortSingle, SortMulti }
    public enum Nullable { Automatic, EmptyString, Nothing }
    public enum RowLayoutSizing { Default, Horizontal }
    public enum RowSizing { Default, Fixed, AutoFixed }
    public enum ScrollStyle { Default, Immediate }
    public enum SelectType { Default, None, Single, Extended }
    public enum ShowExpansionIndicator { Default, Never, CheckOnExpand }
    public enum SortIndicator { None, Ascending, Descending, Disabled }
    public enum UpdateMode { Default, OnCellChange, OnUpdate }
    public enum ViewStyle { SingleBand, MultiBand }
    public enum RowLayoutStyle { None, ColumnLayout }
    public enum UltraGridAction { AboveRow, BelowRow, FirstRowInGrid, EnterEditMode }

    [Flags]
    public enum UltraGridState { None = 0 }

    [Flags]
    public enum SpecialKeys { None = 0 }

    public static class PropertyCategories
    {
        public const int ColScrollRegions = 1;
    }

    // ---- layout ----------------------------------------------------------------------------------------------------

    public class GroupByBox
    {
        public bool Hidden { get; set; }
    }

    public class UltraGridOverride
    {
        public AllowAddNew AllowAddNew { get; set; }
        public AllowColMoving AllowColMoving { get; set; }
        public AllowColSizing AllowColSizing { get; set; }
        public RowLayoutSizing AllowRowLayoutCellSizing { get; set; }
        public RowLayoutSizing AllowRowLayoutLabelSizing { get; set; }
        public AutoResizeColumnWidthOptions AutoResizeColumnWidthOptions { get; set; }
        public UIElementBorderStyle BorderStyleCell { get; set; }
        public UIElementBorderStyle BorderStyleRow { get; set; }
        public UIElementButtonStyle ButtonStyle { get; set; }
        public Appearance CellAppearance { get; set; } = new Appearance();
        public CellClickAction CellClickAction { get; set; }
        public CellDisplayStyle CellDisplayStyle { get; set; }
        public DefaultableBoolean CellMultiLine { get; set; }
        public ColumnAutoSizeMode ColumnAutoSizeMode { get; set; }
        public int DefaultRowHeight { get; set; }
        public ShowExpansionIndicator ExpansionIndicator { get; set; }
        public FixedHeaderIndicator FixedHeaderIndicator { get; set; }
        public Appearance HeaderAppearance { get; set; } = new Appearance();
        public HeaderClickAction HeaderClickAction { get; set; }
        public int MaxSelectedRows { get; set; }
        public Appearance RowAppearance { get; set; } = new Appearance();
        public DefaultableBoolean RowSelectors { get; set; }
        public RowSizing RowSizing { get; set; }
        public SelectType SelectTypeCell { get; set; }
        public SelectType SelectTypeCol { get; set; }
        public SelectType SelectTypeRow { get; set; }
    }

    public class BandsCollection : IEnumerable<UltraGridBand>
    {
        private readonly List<UltraGridBand> _bands = new List<UltraGridBand>();
        public int Count => _bands.Count;
        public UltraGridBand this[int index] => _bands[index];
        public UltraGridBand this[string key] => _bands.FirstOrDefault(b => b.Key == key);
        public bool Exists(string key) => _bands.Any(b => b.Key == key);
        internal void Add(UltraGridBand band) { band.Index = _bands.Count; _bands.Add(band); }
        internal void Clear() => _bands.Clear();
        public IEnumerator<UltraGridBand> GetEnumerator() => _bands.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _bands.GetEnumerator();
    }

    public class UltraGridLayout
    {
        internal UltraGridLayout(UltraGrid grid)
        {
            Grid = grid;
            UIElement = new GridUIElement(grid);
        }
        public UltraGrid Grid { get; }
        public BandsCollection Bands { get; } = new BandsCollection();
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public GroupByBox GroupByBox { get; } = new GroupByBox();
        public AutoFitStyle AutoFitStyle { get; set; }
        public UIElementBorderStyle BorderStyle { get; set; }
        public DefaultableBoolean CaptionVisible { get; set; }
        public DefaultableBoolean ColumnChooserEnabled { get; set; }
        public int MaxBandDepth { get; set; } = 100;
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public bool PriorityScrolling { get; set; }
        public ScrollStyle ScrollStyle { get; set; }
        public bool ShowDeleteRowsPrompt { get; set; } = true;
        public bool UseFixedHeaders { get; set; }
        public ViewStyle ViewStyle { get; set; }
        public UIElement UIElement { get; }

        /// <summary>Writes the chosen categories of the layout; the one column scroll region is its horizontal offset.</summary>
        public void SaveAsXml(string fileName, int propertyCategories)
        {
            // Writes only a Layout element with the horizontal scroll offset, not Infragistics'
            // layout format, so files saved by the real grid cannot be loaded here and the other
            // categories are not stored.
            var doc = new System.Xml.Linq.XElement("Layout");
            if ((propertyCategories & PropertyCategories.ColScrollRegions) != 0)
                doc.Add(new System.Xml.Linq.XElement("ColScrollRegion", new System.Xml.Linq.XAttribute("Position", Grid.HorizontalScrollingOffset)));
            doc.Save(fileName);
        }

        public void LoadFromXml(string fileName, int propertyCategories)
        {
            var doc = System.Xml.Linq.XElement.Load(fileName);
            var region = doc.Element("ColScrollRegion");
            if ((propertyCategories & PropertyCategories.ColScrollRegions) != 0 && region != null)
                Grid.HorizontalScrollingOffset = Math.Max(0, (int)region.Attribute("Position"));
        }
    }

    /// <summary>The grid's element: hit tests find the row and cell under a point.</summary>
    internal class GridUIElement : UIElement
    {
        private readonly UltraGrid _grid;
        internal GridUIElement(UltraGrid grid) : base(grid, grid) { _grid = grid; }

        public override UIElement ElementFromPoint(Point point)
        {
            DataGridView.HitTestInfo hit = _grid.HitTest(point.X, point.Y);
            if (hit.RowIndex < 0) return Rect.Contains(point) ? this : null;
            UltraGridRow row = _grid.RowOfView(hit.RowIndex);
            if (row == null) return this;
            var rowElement = new UIElement(_grid, row) { Parent = this };
            if (hit.ColumnIndex < 0) return rowElement;
            UltraGridCell cell = row.CellOfViewColumn(_grid.Columns[hit.ColumnIndex].Name);
            return cell == null ? rowElement : new UIElement(_grid, cell) { Parent = rowElement, Rect = _grid.GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, false) };
        }
    }

    // ---- bands and columns -----------------------------------------------------------------------------------------

    public class UltraGridBand
    {
        private readonly Dictionary<string, UltraGridBand> _childBands = new Dictionary<string, UltraGridBand>();
        private bool _hidden;

        internal UltraGridBand(UltraGridLayout layout, string key, PropertyDescriptorCollection properties, UltraGridBand parentBand)
        {
            Layout = layout;
            Key = key;
            ParentBand = parentBand;
            Columns = new ColumnsCollection(this);
            SortedColumns = new SortedColumnsCollection(this);
            Depth = parentBand == null ? 1 : parentBand.Depth + 1;
            foreach (PropertyDescriptor pd in properties)
            {
                if (UltraGrid.IsChildList(pd.PropertyType)) ChildListProperties.Add(pd);
                else Columns.AddBound(pd);
            }
        }

        public string Key { get; }
        public int Index { get; internal set; }
        public UltraGridLayout Layout { get; }
        internal UltraGridBand ParentBand { get; }
        public ColumnsCollection Columns { get; }
        public UltraGridOverride Override { get; } = new UltraGridOverride();
        public bool ColHeadersVisible { get; set; } = true;
        public bool Hidden { get => _hidden; set { _hidden = value; Layout.Grid.RefreshView(); } }
        public RowLayoutStyle RowLayoutStyle { get; set; }
        public SortedColumnsCollection SortedColumns { get; }
        internal int Depth { get; }
        internal List<PropertyDescriptor> ChildListProperties { get; } = new List<PropertyDescriptor>();

        /// <summary>The band of a list-valued property; its columns come from the first list met, or from the property's type.</summary>
        internal UltraGridBand ChildBand(PropertyDescriptor property, object list)
        {
            if (!_childBands.TryGetValue(property.Name, out UltraGridBand band))
            {
                if (Depth >= Layout.MaxBandDepth) return null;
                PropertyDescriptorCollection properties = list != null ? ListBindingHelper.GetListItemProperties(list)
                    : TypeDescriptor.GetProperties(UltraGrid.ItemTypeOf(property.PropertyType));
                band = new UltraGridBand(Layout, property.Name, properties, this);
                Layout.Bands.Add(band);
                _childBands[property.Name] = band;
            }
            return band;
        }
    }

    /// <summary>The columns a band's rows are sorted by; changing it sorts the band's rows at once.</summary>
    public class SortedColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly UltraGridBand _band;
        private readonly List<UltraGridColumn> _columns = new List<UltraGridColumn>();
        internal SortedColumnsCollection(UltraGridBand band) { _band = band; }

        public int Count => _columns.Count;

        public void Clear()
        {
            foreach (UltraGridColumn column in _columns) column.ClearSort();
            _columns.Clear();
            _band.Layout.Grid.SyncColumns();
        }

        public UltraGridColumn Add(string key, bool descending)
        {
            UltraGridColumn column = _band.Columns[key];
            if (!_columns.Contains(column)) _columns.Add(column);
            column.SortIndicator = descending ? SortIndicator.Descending : SortIndicator.Ascending;
            return column;
        }

        internal void Remove(UltraGridColumn column) => _columns.Remove(column);

        public IEnumerator<UltraGridColumn> GetEnumerator() => _columns.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _columns.GetEnumerator();
    }

    public class ColumnHeader
    {
        private readonly UltraGridColumn _column;
        private string _caption;
        internal ColumnHeader(UltraGridColumn column) { _column = column; }
        public string Caption
        {
            get => _caption ?? _column.Key;
            set { _caption = value; _column.Changed(); }
        }
        public string ToolTipText { get; set; }
        public Appearance Appearance { get; set; } = new Appearance();
    }

    public class UltraGridColumn
    {
        private int _width = 100;
        private bool _hidden;
        private SortIndicator _sortIndicator;

        internal UltraGridColumn(UltraGridBand band, string key, Type dataType, PropertyDescriptor property)
        {
            Band = band;
            Key = key;
            DataType = dataType ?? typeof(string);
            Property = property;
            Header = new ColumnHeader(this);
        }

        public string Key { get; }
        public UltraGridBand Band { get; }
        public int Index => Band.Columns.IndexOf(this);
        public ColumnHeader Header { get; }
        public Type DataType { get; set; }
        internal PropertyDescriptor Property { get; }
        public int Width { get => _width; set { _width = Math.Max(MinWidth, MaxWidth > 0 ? Math.Min(MaxWidth, value) : value); Changed(); } }
        public int MinWidth { get; set; }
        public int MaxWidth { get; set; }
        public bool Hidden { get => _hidden; set { _hidden = value; Changed(); } }
        public SortIndicator SortIndicator
        {
            get => _sortIndicator;
            set { _sortIndicator = value; Band.Layout.Grid.SortBy(this); }
        }
        public Appearance CellAppearance { get; set; } = new Appearance();
        public Activation CellActivation { get; set; }
        public CellClickAction CellClickAction { get; set; }
        public CellDisplayStyle CellDisplayStyle { get; set; }
        public DefaultableBoolean CellMultiLine { get; set; }
        public ColumnAutoSizeMode AutoSizeMode { get; set; }
        public ButtonDisplayStyle ButtonDisplayStyle { get; set; }
        public object DefaultCellValue { get; set; }
        public FilterOperandStyle FilterOperandStyle { get; set; }
        public FilterOperatorDefaultValue FilterOperatorDefaultValue { get; set; }
        public string Format { get; set; }
        public Nullable Nullable { get; set; }
        public ColumnStyle Style { get; set; }
        public ValueList ValueList { get; set; }

        internal void Changed() => Band.Layout.Grid.SyncColumns();
        internal void ClearSort() => _sortIndicator = SortIndicator.None;
    }

    public class ColumnsCollection : IEnumerable<UltraGridColumn>
    {
        private readonly UltraGridBand _band;
        private readonly List<UltraGridColumn> _columns = new List<UltraGridColumn>();
        internal ColumnsCollection(UltraGridBand band) { _band = band; }

        public int Count => _columns.Count;
        public UltraGridColumn this[int index] => _columns[index];
        public UltraGridColumn this[string key] => _columns.FirstOrDefault(c => c.Key == key) ?? throw new ArgumentException("Key not found: " + key, nameof(key));
        public bool Exists(string key) => _columns.Any(c => c.Key == key);
        public int IndexOf(UltraGridColumn column) => _columns.IndexOf(column);

        /// <summary>Adds an unbound column; its cells hold their own values.</summary>
        public UltraGridColumn Add(string key, string caption)
        {
            if (Exists(key)) throw new ArgumentException("Key already exists: " + key, nameof(key));
            var column = new UltraGridColumn(_band, key, typeof(string), null);
            column.Header.Caption = caption;
            _columns.Add(column);
            _band.Layout.Grid.SyncColumns();
            return column;
        }

        internal void AddBound(PropertyDescriptor property)
        {
            Type type = System.Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            _columns.Add(new UltraGridColumn(_band, property.Name, type, property));
        }

        public IEnumerator<UltraGridColumn> GetEnumerator() => _columns.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _columns.GetEnumerator();
    }

    // ---- rows and cells --------------------------------------------------------------------------------------------

    public class UltraGridChildBand
    {
        internal UltraGridChildBand(UltraGridBand band, RowsCollection rows) { Band = band; Rows = rows; }
        public UltraGridBand Band { get; }
        public RowsCollection Rows { get; }
        public string Key => Band.Key;
    }

    public class ChildBandsCollection : List<UltraGridChildBand>
    {
        public UltraGridChildBand this[string key] => Find(b => b.Key == key);
    }

    public class UltraGridRow : ISelectableItem
    {
        private bool _expanded;

        internal UltraGridRow(UltraGridBand band, object listObject, UltraGridRow parentRow, int index)
        {
            Band = band;
            ListObject = listObject;
            ParentRow = parentRow;
            Index = index;
            Cells = new CellsCollection(this);
        }

        public UltraGridBand Band { get; }
        public object ListObject { get; }
        internal UltraGridRow ParentRow { get; }
        public int Index { get; }
        public CellsCollection Cells { get; }
        public ChildBandsCollection ChildBands { get; } = new ChildBandsCollection();
        public Appearance Appearance { get; set; } = new Appearance();
        internal bool HasChild() => ChildBands.Any(b => !b.Band.Hidden && b.Rows.Count > 0);
        public bool IsDataRow => true;
        public bool IsExpandable => ChildBands.Count > 0;

        private UltraGrid Grid => Band.Layout.Grid;

        public bool Expanded
        {
            get => _expanded;
            set { if (_expanded != value) { _expanded = value; Grid.RefreshView(); } }
        }

        public bool Selected
        {
            get => Grid.Selected.Rows.Contains(this);
            set { if (value) Grid.Selected.Rows.Add(this); else Grid.Selected.Rows.Remove(this); }
        }

        public bool IsActiveRow => Grid.ActiveRow == this;

        /// <summary>The row's place among the rows the grid shows, or -1 when it is not shown.</summary>
        public int VisibleIndex => Grid.ViewIndexOf(this);

        internal UltraGridCell CellOfViewColumn(string key) => Band.Columns.Exists(key) ? Cells[key] : null;
    }

    /// <summary>A row that groups other rows; the stand-in never groups, so none is created.</summary>
    public class UltraGridGroupByRow : UltraGridRow
    {
        private UltraGridGroupByRow(UltraGridBand band) : base(band, null, null, -1) { }
    }

    public class CellsCollection : IEnumerable<UltraGridCell>
    {
        private readonly UltraGridRow _row;
        private readonly Dictionary<UltraGridColumn, UltraGridCell> _cells = new Dictionary<UltraGridColumn, UltraGridCell>();
        internal CellsCollection(UltraGridRow row) { _row = row; }

        public UltraGridCell this[string key] => this[_row.Band.Columns[key]];
        public UltraGridCell this[int index] => this[_row.Band.Columns[index]];
        public UltraGridCell this[UltraGridColumn column]
        {
            get
            {
                if (!_cells.TryGetValue(column, out UltraGridCell cell))
                    _cells[column] = cell = new UltraGridCell(_row, column);
                return cell;
            }
        }
        public int Count => _row.Band.Columns.Count;
        public IEnumerator<UltraGridCell> GetEnumerator() => _row.Band.Columns.Select(c => this[c]).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class UltraGridCell : ISelectableItem
    {
        private object _unboundValue;
        private ValueList _valueList;

        internal UltraGridCell(UltraGridRow row, UltraGridColumn column)
        {
            Row = row;
            Column = column;
            _unboundValue = column.DefaultCellValue;
        }

        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }
        public UltraGridBand Band => Row.Band;
        public Appearance Appearance { get; set; } = new Appearance();
        public Activation Activation { get; set; }

        public object Value
        {
            get => Column.Property != null && Row.ListObject != null ? Column.Property.GetValue(Row.ListObject) : _unboundValue;
            set
            {
                if (Column.Property != null && Row.ListObject != null)
                {
                    if (Column.Property.IsReadOnly) throw new InvalidOperationException("Column is read-only: " + Column.Key);
                    Type target = System.Nullable.GetUnderlyingType(Column.Property.PropertyType) ?? Column.Property.PropertyType;
                    object converted = value == null || value == DBNull.Value || target.IsInstanceOfType(value) ? value : Convert.ChangeType(value, target);
                    Column.Property.SetValue(Row.ListObject, converted);
                }
                else _unboundValue = value;
                Band.Layout.Grid.RefreshCell(this);
            }
        }

        public string Text
        {
            get
            {
                object v = Value;
                string mapped = ValueList?.GetText(v);
                if (mapped != null) return mapped;
                if (v is IFormattable f && !string.IsNullOrEmpty(Column.Format)) return f.ToString(Column.Format, null);
                return v?.ToString() ?? "";
            }
        }

        public ValueList ValueList
        {
            get => _valueList ?? Column.ValueList;
            set => _valueList = value;
        }

        private UltraGrid Grid => Band.Layout.Grid;
        public bool IsInEditMode => Grid.IsCurrentCellInEditMode && Grid.ActiveCell == this;

        public bool CanEnterEditMode
            => !Column.Hidden && Activation == Activation.AllowEdit
               && Column.CellActivation == Activation.AllowEdit && (Column.Property == null || !Column.Property.IsReadOnly);

        /// <summary>
        /// Only the active cell counts as selected and the value cannot be set; the real grid keeps
        /// a separate Selected.Cells collection, which this stub's Selected lacks.
        /// </summary>
        public bool Selected
        {
            get => Grid.ActiveCell == this;
        }

        /// <summary>The element of the cell where the grid shows it; its rectangle is empty when it is not shown.</summary>
        public UIElement GetUIElement() => Grid.ElementOfCell(this);
    }

    public class RowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly List<UltraGridRow> _rows = new List<UltraGridRow>();
        private readonly UltraGrid _grid;
        internal RowsCollection(UltraGrid grid) { _grid = grid; }

        public int Count => _rows.Count;
        public UltraGridRow this[int index] => _rows[index];
        internal void Add(UltraGridRow row) => _rows.Add(row);
        internal void Clear() => _rows.Clear();

        /// <summary>
        /// Returns every row of the collection: the stub has no row filters, so nothing is ever
        /// filtered out as in the real grid.
        /// </summary>
        public UltraGridRow[] GetFilteredInNonGroupByRows() => _rows.ToArray();

        public UltraGridRow[] GetAllNonGroupByRows()
        {
            var all = new List<UltraGridRow>();
            foreach (UltraGridRow row in _rows)
            {
                all.Add(row);
                foreach (UltraGridChildBand child in row.ChildBands) all.AddRange(child.Rows.GetAllNonGroupByRows());
            }
            return all.ToArray();
        }

        /// <summary>The row shown at the given place of the grid's view.</summary>
        public UltraGridRow GetRowAtVisibleIndex(int visibleIndex) => _grid.RowOfView(visibleIndex);

        public IEnumerator<UltraGridRow> GetEnumerator() => _rows.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => _rows.GetEnumerator();
    }

    public class SelectedRowsCollection : IEnumerable<UltraGridRow>
    {
        private readonly UltraGrid _grid;
        private readonly List<UltraGridRow> _rows = new List<UltraGridRow>();
        internal SelectedRowsCollection(UltraGrid grid) { _grid = grid; }

        public int Count => _rows.Count;
        public UltraGridRow this[int index] => _rows[index];
        public bool Contains(UltraGridRow row) => _rows.Contains(row);

        public void Add(UltraGridRow row)
        {
            if (row == null || _rows.Contains(row)) return;
            _rows.Add(row);
            _grid.SelectionChangedByCode();
        }

        public void AddRange(UltraGridRow[] rows)
        {
            foreach (UltraGridRow row in rows) if (row != null && !_rows.Contains(row)) _rows.Add(row);
            _grid.SelectionChangedByCode();
        }

        public void Remove(UltraGridRow row)
        {
            if (_rows.Remove(row)) _grid.SelectionChangedByCode();
        }

        public void Clear()
        {
            if (_rows.Count == 0) return;
            _rows.Clear();
            _grid.SelectionChangedByCode();
        }

        internal void Set(IEnumerable<UltraGridRow> rows)
        {
            _rows.Clear();
            _rows.AddRange(rows);
        }

        public IEnumerator<UltraGridRow> GetEnumerator() => _rows.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Selected
    {
        internal Selected(UltraGrid grid) { Rows = new SelectedRowsCollection(grid); }
        public SelectedRowsCollection Rows { get; }
    }

    public class RowScrollRegion
    {
        private readonly UltraGrid _grid;
        internal RowScrollRegion(UltraGrid grid) { _grid = grid; }
        public UltraGridRow FirstRow => _grid.FirstDisplayedScrollingRowIndex >= 0 ? _grid.RowOfView(_grid.FirstDisplayedScrollingRowIndex) : null;
        public void ScrollRowIntoView(UltraGridRow row)
        {
            int index = _grid.ViewIndexOf(row);
            if (index >= 0 && !((DataGridView)_grid).Rows[index].Displayed) _grid.FirstDisplayedScrollingRowIndex = index;
        }
    }

    // ---- key mappings and events -----------------------------------------------------------------------------------

    public class GridKeyActionMapping
    {
        public GridKeyActionMapping(Keys keyCode, UltraGridAction actionCode, UltraGridState stateDisallowed, UltraGridState stateRequired,
            SpecialKeys specialKeysDisallowed, SpecialKeys specialKeysRequired)
        {
            KeyCode = keyCode; ActionCode = actionCode; StateDisallowed = stateDisallowed; StateRequired = stateRequired;
            SpecialKeysDisallowed = specialKeysDisallowed; SpecialKeysRequired = specialKeysRequired;
        }
        public Keys KeyCode { get; set; }
        public UltraGridAction ActionCode { get; set; }
        public UltraGridState StateDisallowed { get; set; }
        public UltraGridState StateRequired { get; set; }
        public SpecialKeys SpecialKeysDisallowed { get; set; }
        public SpecialKeys SpecialKeysRequired { get; set; }
    }

    public class GridKeyActionMappings : List<GridKeyActionMapping> { }

    public class InitializeLayoutEventArgs : EventArgs
    {
        internal InitializeLayoutEventArgs(UltraGridLayout layout) { Layout = layout; }
        public UltraGridLayout Layout { get; }
    }

    public class InitializeRowEventArgs : EventArgs
    {
        internal InitializeRowEventArgs(UltraGridRow row) { Row = row; }
        public UltraGridRow Row { get; }
    }

    public class CellEventArgs : EventArgs
    {
        internal CellEventArgs(UltraGridCell cell) { Cell = cell; }
        public UltraGridCell Cell { get; }
    }

    public class AfterSelectChangeEventArgs : EventArgs
    {
        internal AfterSelectChangeEventArgs(Type type) { Type = type; }
        public Type Type { get; }
    }

    public class BeforeRowsDeletedEventArgs : CancelEventArgs
    {
        internal BeforeRowsDeletedEventArgs(UltraGridRow[] rows) { Rows = rows; }
        public UltraGridRow[] Rows { get; }
        public bool DisplayPromptMsg { get; set; } = true;
    }

    public delegate void InitializeLayoutEventHandler(object sender, InitializeLayoutEventArgs e);
    public delegate void InitializeRowEventHandler(object sender, InitializeRowEventArgs e);
    public delegate void CellEventHandler(object sender, CellEventArgs e);
    public delegate void AfterSelectChangeEventHandler(object sender, AfterSelectChangeEventArgs e);
    public delegate void BeforeRowsDeletedEventHandler(object sender, BeforeRowsDeletedEventArgs e);

    // ---- the grid --------------------------------------------------------------------------------------------------

    /// <summary>A DataGridView showing the rows of the bound list and, under expanded rows, their child rows.</summary>
    public class UltraGrid : DataGridView, ISupportInitialize, ISelectionManager
    {
        private object _dataSource;
        private UltraGridRow _activeRow;
        private bool _syncing;
        private readonly List<UltraGridRow> _viewRows = new List<UltraGridRow>();
        private readonly RowsCollection _rows;

        public UltraGrid()
        {
            _rows = new RowsCollection(this);
            DisplayLayout = new UltraGridLayout(this);
            Selected = new Selected(this);
            ActiveRowScrollRegion = new RowScrollRegion(this);
            AutoGenerateColumns = false;
            AllowUserToAddRows = false;
            AllowUserToDeleteRows = false;
            RowHeadersVisible = false;
            SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            BackgroundColor = SystemColors.Window;
            CurrentCellChanged += (s, e) => OnViewCurrentCellChanged();
            SelectionChanged += (s, e) => OnViewSelectionChanged();
            CellValueChanged += (s, e) => OnViewCellValueChanged(e);
            CellMouseClick += (s, e) => OnExpansionClick(e);
            CurrentCellDirtyStateChanged += (s, e) => { if (IsCurrentCellDirty && CurrentCell is DataGridViewComboBoxCell) CommitEdit(DataGridViewDataErrorContexts.Commit); };
            DataError += (s, e) => e.ThrowException = false;
            UserDeletingRow += (s, e) => e.Cancel = true;
            ColumnHeaderMouseClick += (s, e) => OnHeaderClick(e.ColumnIndex);
            KeyDown += (s, e) => OnExpandKeys(e);
        }

        public event InitializeLayoutEventHandler InitializeLayout;
        public event InitializeRowEventHandler InitializeRow;
        public event EventHandler AfterRowActivate;
        public event AfterSelectChangeEventHandler AfterSelectChange;
        public event BeforeRowsDeletedEventHandler BeforeRowsDeleted;
        public event CellEventHandler AfterCellListCloseUp;
        public event CellEventHandler CellListSelect;

        public UltraGridLayout DisplayLayout { get; }
        public new RowsCollection Rows => _rows;
        public new Selected Selected { get; }
        public RowScrollRegion ActiveRowScrollRegion { get; }
        public GridKeyActionMappings KeyActionMappings { get; } = new GridKeyActionMappings();
        /// <summary>
        /// SyncWithCurrencyManager and UpdateMode are stored but not read: the active row is not
        /// tied to a CurrencyManager position, and edits reach the list object as soon as the view
        /// cell changes.
        /// </summary>
        public bool SyncWithCurrencyManager { get; set; } = true;
        public UpdateMode UpdateMode { get; set; }
        public ISelectionStrategyFilter SelectionStrategyFilter { get; set; }
        /// <summary>
        /// CreationFilter and DrawFilter are never called, since the stub builds no element tree
        /// and draws nothing of its own; only SelectionStrategyFilter is consulted, on mouse down.
        /// </summary>
        public IUIElementCreationFilter CreationFilter { get; set; }
        public IUIElementDrawFilter DrawFilter { get; set; }
        public bool UseAppStyling { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }

        /// <summary>Binds a list (IList, IListSource, BindingSource): its items become the rows of band 0.</summary>
        public new object DataSource
        {
            get => _dataSource;
            set { _dataSource = value; Rebind(); }
        }

        public UltraGridRow ActiveRow
        {
            get => _activeRow;
            set
            {
                if (_activeRow == value) return;
                if (value != null && value.ParentRow != null) ExpandAncestors(value);
                _activeRow = value;
                int index = value == null ? -1 : ViewIndexOf(value);
                _syncing = true;
                try
                {
                    if (index >= 0)
                    {
                        DataGridViewCell first = base.Rows[index].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible);
                        if (first != null) CurrentCell = first;
                    }
                    else if (value == null) CurrentCell = null;
                }
                finally { _syncing = false; }
                AfterRowActivate?.Invoke(this, EventArgs.Empty);
            }
        }

        public UltraGridCell ActiveCell
        {
            get
            {
                if (CurrentCell == null) return null;
                return RowOfView(CurrentCell.RowIndex)?.CellOfViewColumn(Columns[CurrentCell.ColumnIndex].Name);
            }
            set
            {
                if (value == null) { CurrentCell = null; return; }
                ActiveRow = value.Row;
                int row = ViewIndexOf(value.Row);
                if (row >= 0 && Columns.Contains(value.Column.Key)) CurrentCell = base.Rows[row].Cells[value.Column.Key];
            }
        }

        /// <summary>Runs one of the grid's keyboard actions; false when it cannot be done.</summary>
        public bool PerformAction(UltraGridAction action)
        {
            int current = _activeRow == null ? -1 : ViewIndexOf(_activeRow);
            switch (action)
            {
                case UltraGridAction.FirstRowInGrid: return MoveTo(0);
                case UltraGridAction.AboveRow: return current > 0 && MoveTo(current - 1);
                case UltraGridAction.BelowRow: return MoveTo(current + 1);
                case UltraGridAction.EnterEditMode:
                    UltraGridCell cell = ActiveCell;
                    if (cell == null || !cell.CanEnterEditMode) return false;
                    ReadOnly = false;
                    return BeginEdit(true);
            }
            return false;
        }

        private bool MoveTo(int index)
        {
            if (index < 0 || index >= _viewRows.Count) return false;
            UltraGridRow row = _viewRows[index];
            ActiveRow = row;
            if (DisplayLayout.Override.CellClickAction == CellClickAction.RowSelect || DisplayLayout.Override.SelectTypeRow != SelectType.None)
            {
                Selected.Rows.Clear();
                Selected.Rows.Add(row);
            }
            return true;
        }

        public void BeginInit() { }
        public void EndInit() { }

        // ---- binding ----

        internal static bool IsChildList(Type type)
            => type != typeof(string) && type != typeof(byte[]) && typeof(IEnumerable).IsAssignableFrom(type);

        internal static Type ItemTypeOf(Type listType)
        {
            if (listType.IsArray) return listType.GetElementType();
            Type generic = listType.GetInterfaces().Concat(new[] { listType })
                .FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            if (generic != null) return generic.GetGenericArguments()[0];
            var indexer = listType.GetProperty("Item", new[] { typeof(int) });
            return indexer?.PropertyType ?? typeof(object);
        }

        private static IEnumerable ListOf(object source)
        {
            if (source is IListSource listSource) return listSource.GetList();
            return source as IEnumerable;
        }

        private void Rebind()
        {
            _activeRow = null;
            Selected.Rows.Set(Enumerable.Empty<UltraGridRow>());
            _rows.Clear();
            DisplayLayout.Bands.Clear();
            // The rows are a snapshot: ListChanged events of the bound list are not followed, so
            // items added or removed later show only after DataSource is set again, unlike the
            // real grid.
            IEnumerable list = ListOf(_dataSource);
            if (list != null)
            {
                var root = new UltraGridBand(DisplayLayout, list.GetType().Name, ListBindingHelper.GetListItemProperties(list), null);
                DisplayLayout.Bands.Add(root);
                FillRows(_rows, root, list, null);
                InitializeLayout?.Invoke(this, new InitializeLayoutEventArgs(DisplayLayout));
                // InitializeRow fires once per row at binding, not again when a row's values
                // change as in the real grid, and its arguments have no ReInitialize flag.
                if (InitializeRow != null)
                    foreach (UltraGridRow row in _rows.GetAllNonGroupByRows()) InitializeRow(this, new InitializeRowEventArgs(row));
            }
            RefreshView();
        }

        private void FillRows(RowsCollection rows, UltraGridBand band, IEnumerable items, UltraGridRow parent)
        {
            int index = 0;
            foreach (object item in items)
            {
                var row = new UltraGridRow(band, item, parent, index++);
                rows.Add(row);
                foreach (PropertyDescriptor pd in band.ChildListProperties)
                {
                    IEnumerable childItems = item == null ? null : ListOf(pd.GetValue(item));
                    UltraGridBand childBand = band.ChildBand(pd, childItems);
                    if (childBand == null) continue;
                    var childRows = new RowsCollection(this);
                    if (childItems != null) FillRows(childRows, childBand, childItems, row);
                    row.ChildBands.Add(new UltraGridChildBand(childBand, childRows));
                }
            }
        }

        // ---- the view ----

        private IEnumerable<UltraGridColumn> ViewColumns()
        {
            // All visible bands share the one DataGridView column set, merged by key: a child
            // column whose key a parent band already has reuses that view column, and child rows
            // leave other bands' columns empty. The real grid gives each band its own headers.
            var seen = new HashSet<string>();
            foreach (UltraGridBand band in DisplayLayout.Bands)
            {
                if (band.Hidden) continue;
                foreach (UltraGridColumn column in band.Columns)
                    if (!column.Hidden && seen.Add(column.Key)) yield return column;
            }
        }

        /// <summary>Brings the view's columns in line with the bands' visible columns.</summary>
        internal void SyncColumns()
        {
            List<UltraGridColumn> wanted = ViewColumns().ToList();
            bool same = wanted.Count == Columns.Count && wanted.Select((c, i) => Columns[i].Name == c.Key).All(x => x);
            if (!same) { RefreshView(); return; }
            for (int i = 0; i < wanted.Count; i++) ApplyColumn(Columns[i], wanted[i]);
        }

        private void ApplyColumn(DataGridViewColumn viewColumn, UltraGridColumn column)
        {
            viewColumn.HeaderText = column.Header.Caption;
            viewColumn.Width = Math.Max(viewColumn.MinimumWidth, column.Width);
            viewColumn.ToolTipText = column.Header.ToolTipText ?? "";
            viewColumn.ReadOnly = !(column.CellActivation == Activation.AllowEdit && (column.Property == null || !column.Property.IsReadOnly));
            viewColumn.SortMode = DataGridViewColumnSortMode.Programmatic;
            viewColumn.HeaderCell.SortGlyphDirection = column.SortIndicator == SortIndicator.Ascending ? SortOrder.Ascending
                : column.SortIndicator == SortIndicator.Descending ? SortOrder.Descending : SortOrder.None;
            if (DisplayLayout.AutoFitStyle == AutoFitStyle.ExtendLastColumn)
                viewColumn.AutoSizeMode = viewColumn.Index == Columns.Count - 1 ? DataGridViewAutoSizeColumnMode.Fill : DataGridViewAutoSizeColumnMode.None;
        }

        /// <summary>Rebuilds the view: band-0 rows, and the child rows of each expanded row beneath it.</summary>
        internal void RefreshView()
        {
            _syncing = true;
            try
            {
                base.Rows.Clear();
                Columns.Clear();
                _viewRows.Clear();
                foreach (UltraGridColumn column in ViewColumns())
                {
                    // Every column is a text column holding the cell's formatted Text, so a
                    // Boolean column shows no check box as in the real grid; only drop-down cells
                    // get a combo box, in AddViewRows.
                    var viewColumn = new DataGridViewTextBoxColumn { Name = column.Key };
                    Columns.Add(viewColumn);
                    ApplyColumn(viewColumn, column);
                }
                // This is true whenever the view has a column, so ColHeadersVisible set to false
                // on band 0 hides nothing while columns are shown, unlike the real grid.
                ColumnHeadersVisible = DisplayLayout.Bands.Count == 0 || DisplayLayout.Bands[0].ColHeadersVisible || Columns.Count > 0;
                AddViewRows(_rows, 0);
                if (_activeRow != null)
                {
                    int index = ViewIndexOf(_activeRow);
                    DataGridViewCell first = index < 0 ? null : base.Rows[index].Cells.Cast<DataGridViewCell>().FirstOrDefault(c => c.Visible);
                    CurrentCell = first;
                }
                else CurrentCell = null;
                ApplySelection();
            }
            finally { _syncing = false; }
        }

        private void AddViewRows(RowsCollection rows, int depth)
        {
            foreach (UltraGridRow row in rows)
            {
                if (row.Band.Hidden) continue;
                var viewRow = base.Rows[base.Rows.Add()];
                foreach (DataGridViewColumn viewColumn in Columns)
                {
                    UltraGridCell cell = row.CellOfViewColumn(viewColumn.Name);
                    if (cell != null && cell.ValueList != null && cell.Column.Style == ColumnStyle.DropDownList)
                    {
                        // A drop-down cell offers the display texts of its own value list.
                        var combo = new DataGridViewComboBoxCell { FlatStyle = FlatStyle.Flat };
                        combo.Items.AddRange(cell.ValueList.ValueListItems.Select(i => (object)i.DisplayText).ToArray());
                        if (!combo.Items.Contains(cell.Text)) combo.Items.Add(cell.Text);
                        viewRow.Cells[viewColumn.Index] = combo;
                    }
                    viewRow.Cells[viewColumn.Index].Value = cell?.Text ?? "";
                    if (cell != null) viewRow.Cells[viewColumn.Index].ReadOnly = !cell.CanEnterEditMode;
                }
                if (Columns.Count > 0)
                {
                    // The expansion indicator is text, "+ " or "- ", put before the first cell's
                    // value, and rows are indented 16 pixels a level, in place of the real grid's
                    // drawn indicator; for example a grandchild row (depth 2) gets 32 pixels of
                    // padding.
                    viewRow.Cells[0].Style.Padding = new Padding(depth * 16, 0, 0, 0);
                    if (row.HasChild()) viewRow.Cells[0].Value = (row.Expanded ? "- " : "+ ") + viewRow.Cells[0].Value;
                }
                // Of the appearances only these reach the view: the row's back colour (falling
                // back to the band's RowAppearance), the band's CellAppearance fore colour and
                // DefaultRowHeight; layout-level overrides, column and cell appearances are kept
                // but not shown.
                Color back = row.Appearance.BackColor.IsEmpty ? row.Band.Override.RowAppearance.BackColor : row.Appearance.BackColor;
                if (!back.IsEmpty) viewRow.DefaultCellStyle.BackColor = back;
                Color fore = row.Band.Override.CellAppearance.ForeColor;
                if (!fore.IsEmpty) viewRow.DefaultCellStyle.ForeColor = fore;
                if (row.Band.Override.DefaultRowHeight > 0) viewRow.Height = row.Band.Override.DefaultRowHeight;
                viewRow.Tag = row;
                _viewRows.Add(row);
                if (row.Expanded)
                    foreach (UltraGridChildBand child in row.ChildBands) AddViewRows(child.Rows, depth + 1);
            }
        }

        internal UltraGridRow RowOfView(int viewIndex) => viewIndex >= 0 && viewIndex < _viewRows.Count ? _viewRows[viewIndex] : null;
        internal int ViewIndexOf(UltraGridRow row) => _viewRows.IndexOf(row);

        internal void RefreshCell(UltraGridCell cell)
        {
            int index = ViewIndexOf(cell.Row);
            if (index < 0 || !Columns.Contains(cell.Column.Key)) return;
            _syncing = true;
            try { base.Rows[index].Cells[cell.Column.Key].Value = cell.Text; }
            finally { _syncing = false; }
        }

        internal UIElement ElementOfCell(UltraGridCell cell)
        {
            int index = ViewIndexOf(cell.Row);
            Rectangle rect = index >= 0 && Columns.Contains(cell.Column.Key)
                ? GetCellDisplayRectangle(Columns[cell.Column.Key].Index, index, false) : Rectangle.Empty;
            return new UIElement(this, cell) { Parent = DisplayLayout.UIElement, Rect = rect };
        }

        private void ExpandAncestors(UltraGridRow row)
        {
            for (UltraGridRow p = row.ParentRow; p != null; p = p.ParentRow)
                if (!p.Expanded) p.Expanded = true;
        }

        /// <summary>Sorts the rows of the column's band by the column; the other columns of the band lose their sort.</summary>
        internal void SortBy(UltraGridColumn column)
        {
            if (column.SortIndicator != SortIndicator.Ascending && column.SortIndicator != SortIndicator.Descending) { SyncColumns(); return; }
            // A band sorts by one column at a time and the others are dropped from SortedColumns,
            // even when HeaderClickAction is SortMulti; the real grid keeps several sort columns.
            foreach (UltraGridColumn other in column.Band.Columns)
                if (other != column && other.SortIndicator != SortIndicator.Disabled) { other.ClearSort(); column.Band.SortedColumns.Remove(other); }
            SortRows(_rows, column);
            RefreshView();
        }

        private static void SortRows(RowsCollection rows, UltraGridColumn column)
        {
            if (rows.Count > 0 && rows[0].Band == column.Band)
            {
                List<UltraGridRow> sorted = rows.OrderBy(r => r.Cells[column].Value, Comparer<object>.Create(CompareValues)).ToList();
                if (column.SortIndicator == SortIndicator.Descending) sorted.Reverse();
                rows.Clear();
                foreach (UltraGridRow r in sorted) rows.Add(r);
            }
            foreach (UltraGridRow r in rows)
                foreach (UltraGridChildBand child in r.ChildBands) SortRows(child.Rows, column);
        }

        private static int CompareValues(object a, object b)
        {
            if (a == null) return b == null ? 0 : -1;
            if (b == null) return 1;
            if (a is IComparable c && a.GetType() == b.GetType()) return c.CompareTo(b);
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        }

        private void OnHeaderClick(int columnIndex)
        {
            if (columnIndex < 0) return;
            HeaderClickAction action = DisplayLayout.Override.HeaderClickAction;
            if (action != HeaderClickAction.SortSingle && action != HeaderClickAction.SortMulti && action != HeaderClickAction.Default) return;
            UltraGridColumn column = ViewColumns().FirstOrDefault(c => c.Key == Columns[columnIndex].Name);
            if (column == null || column.SortIndicator == SortIndicator.Disabled) return;
            column.SortIndicator = column.SortIndicator == SortIndicator.Ascending ? SortIndicator.Descending : SortIndicator.Ascending;
        }

        /// <summary>A click on the +/- mark before a row's first cell expands or collapses the row.</summary>
        private void OnExpansionClick(DataGridViewCellMouseEventArgs e)
        {
            UltraGridRow row = RowOfView(e.RowIndex);
            if (row == null || e.ColumnIndex != 0 || !row.HasChild()) return;
            int depth = 0;
            for (UltraGridRow p = row.ParentRow; p != null; p = p.ParentRow) depth++;
            // The toggle zone is the indent plus 16 pixels: a row at depth 1 toggles for clicks
            // left of x = 32 within its first cell.
            if (e.X < depth * 16 + 16) row.Expanded = !row.Expanded;
        }

        private void OnExpandKeys(KeyEventArgs e)
        {
            UltraGridRow row = _activeRow;
            if (row == null || !row.HasChild()) return;
            if (e.KeyCode == Keys.Add || e.KeyCode == Keys.Right) { row.Expanded = true; e.Handled = true; }
            else if (e.KeyCode == Keys.Subtract || e.KeyCode == Keys.Left) { row.Expanded = false; e.Handled = true; }
        }

        // ---- selection between the model and the view ----

        private void ApplySelection()
        {
            foreach (DataGridViewRow viewRow in base.Rows)
                viewRow.Selected = Selected.Rows.Contains((UltraGridRow)viewRow.Tag);
        }

        internal void SelectionChangedByCode()
        {
            bool was = _syncing;
            _syncing = true;
            try { ApplySelection(); }
            finally { _syncing = was; }
            AfterSelectChange?.Invoke(this, new AfterSelectChangeEventArgs(typeof(UltraGridRow)));
        }

        private void OnViewSelectionChanged()
        {
            if (_syncing) return;
            List<UltraGridRow> rows = base.SelectedRows.Cast<DataGridViewRow>().Select(r => (UltraGridRow)r.Tag).OrderBy(ViewIndexOf).ToList();
            if (DisplayLayout.Override.SelectTypeRow == SelectType.None) rows.Clear();
            else if (DisplayLayout.Override.SelectTypeRow == SelectType.Single && rows.Count > 1) rows = rows.Where(r => r == RowOfView(CurrentCell?.RowIndex ?? -1)).ToList();
            Selected.Rows.Set(rows);
            AfterSelectChange?.Invoke(this, new AfterSelectChangeEventArgs(typeof(UltraGridRow)));
        }

        private void OnViewCurrentCellChanged()
        {
            if (_syncing) return;
            UltraGridRow row = CurrentCell == null ? null : RowOfView(CurrentCell.RowIndex);
            if (row == _activeRow) return;
            _activeRow = row;
            AfterRowActivate?.Invoke(this, EventArgs.Empty);
        }

        private void OnViewCellValueChanged(DataGridViewCellEventArgs e)
        {
            if (_syncing || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            UltraGridCell cell = RowOfView(e.RowIndex)?.CellOfViewColumn(Columns[e.ColumnIndex].Name);
            if (cell == null) return;
            object text = base.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
            ValueListItem item = cell.ValueList?.ValueListItems.FirstOrDefault(i => i.DisplayText == (text as string));
            cell.Value = item != null ? item.DataValue : text;
            if (item != null)
            {
                cell.ValueList.SelectedItemIndex = cell.ValueList.ValueListItems.IndexOf(item);
                CellListSelect?.Invoke(this, new CellEventArgs(cell));
                AfterCellListCloseUp?.Invoke(this, new CellEventArgs(cell));
            }
        }

        protected override void OnUserDeletingRow(DataGridViewRowCancelEventArgs e)
        {
            var args = new BeforeRowsDeletedEventArgs(Selected.Rows.ToArray());
            BeforeRowsDeleted?.Invoke(this, args);
            // Deletion by the user is always cancelled: no row is removed and no prompt is shown
            // whatever the handler sets on Cancel or DisplayPromptMsg, whereas the real grid
            // deletes the selected rows unless cancelled.
            e.Cancel = true;
            base.OnUserDeletingRow(e);
        }

        /// <summary>A click on a row goes first to the selection strategy that the filter names for it.</summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            HitTestInfo hit = HitTest(e.X, e.Y);
            UltraGridRow row = RowOfView(hit.RowIndex);
            ISelectionStrategy strategy = row == null ? null : SelectionStrategyFilter?.GetSelectionStrategy(row);
            if (strategy != null)
            {
                var info = new MouseMessageInfo(e);
                if (strategy.OnMouseDown(row, ref info)) return;
            }
            base.OnMouseDown(e);
        }

        void ISelectionManager.SelectItem(ISelectableItem item, bool clearExisting)
        {
            if (!(item is UltraGridRow row)) return;
            if (clearExisting) Selected.Rows.Set(Enumerable.Empty<UltraGridRow>());
            ActiveRow = row;
            Selected.Rows.Add(row);
        }

        protected override bool ProcessDialogKey(Keys keyData)
        {
            Keys key = keyData & Keys.KeyCode;
            // KeyActionMappings starts empty, so unlike the real grid's default mappings only keys
            // added by callers are mapped; the state and special-key conditions are ignored, Tab
            // is never mapped, and PerformAction knows only four actions.
            GridKeyActionMapping mapping = KeyActionMappings.FirstOrDefault(m => m.KeyCode == key && key != Keys.Tab);
            if (mapping != null && PerformAction(mapping.ActionCode)) return true;
            return base.ProcessDialogKey(keyData);
        }
    }
}
