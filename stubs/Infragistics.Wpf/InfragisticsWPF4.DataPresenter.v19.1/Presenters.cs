// Stand-in for the Infragistics WPF data presenter's element classes (CellValuePresenter,
// LabelPresenter, RecordPresenter): own code, written from what the callers use.
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Infragistics.Windows.Editors;

namespace Infragistics.Windows.DataPresenter
{
    /// <summary>An element over a record: its DataContext is the record, so templates bind to DataItem.</summary>
    public abstract class DataItemPresenter : ContentControl
    {
        public DataRecord Record => DataContext as DataRecord;
    }

    /// <summary>Shows one cell.</summary>
    public class CellValuePresenter : DataItemPresenter
    {
        public static readonly DependencyProperty FieldProperty = DependencyProperty.Register(
            nameof(Field), typeof(Field), typeof(CellValuePresenter),
            new PropertyMetadata(null, (d, e) => ((CellValuePresenter)d).Update()));

        public CellValuePresenter()
        {
            DataContextChanged += (s, e) => Update();
        }

        public Field Field
        {
            get { return (Field)GetValue(FieldProperty); }
            set { SetValue(FieldProperty, value); }
        }

        public Cell Cell => Record?.Cells[Field];

        public object Value => Cell?.Value;

        /// <summary>The editor of the cell, when the template shows one.</summary>
        public ValueEditor Editor => Content as ValueEditor ?? Utilities.GetDescendantFromType(this, typeof(ValueEditor), true) as ValueEditor;

        /// <summary>The presenter that shows the cell now, or null when it is not shown.</summary>
        public static CellValuePresenter FromCell(Cell cell)
        {
            if (cell == null) return null;
            var row = RecordPresenter.FromRecord(cell.Record);
            return row == null ? null : Find(row, cell);
        }

        private static CellValuePresenter Find(DependencyObject parent, Cell cell)
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var child = VisualTreeHelper.GetChild(parent, i);
                if (child is CellValuePresenter cvp && cvp.Field == cell.Field) return cvp;
                var found = Find(child, cell);
                if (found != null) return found;
            }
            return null;
        }

        private void Update()
        {
            var record = Record;
            var field = Field;
            if (record == null || field == null) return;
            var grid = record.DataPresenter;
            var style = field.Settings?.CellValuePresenterStyle ?? grid.FieldSettings?.CellValuePresenterStyle;
            if (style != null) Style = style;
            var cell = record.Cells[field];
            if (cell == null) return;
            var editor = new ValueEditor
            {
                IsEditingAllowed = field.Settings?.AllowEdit ?? grid.FieldSettings?.AllowEdit ?? true,
                MinWidth = field.Settings?.CellMinWidth ?? 0
            };
            var editorStyle = field.Settings?.EditorStyle ?? grid.FieldSettings?.EditorStyle;
            if (editorStyle != null) editor.Style = editorStyle;
            editor.SetBinding(ValueEditor.ValueProperty, new Binding(nameof(Cell.Value)) { Source = cell, Mode = BindingMode.TwoWay });
            Content = editor;
        }

        protected override void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonDown(e);
            var cell = Cell;
            if (cell != null) cell.Record.DataPresenter.ActiveCell = cell;
        }

        protected override void OnMouseDoubleClick(MouseButtonEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            Record?.DataPresenter.ExecuteCommand(DataPresenterCommands.StartEditMode);
        }
    }

    /// <summary>Shows a field's label in the header; a click sorts by the field.</summary>
    public class LabelPresenter : ContentControl
    {
        public LabelPresenter() { }

        internal LabelPresenter(Field field, DataPresenterBase grid)
        {
            Field = field;
            DataPresenter = grid;
            Content = field.Label;
            var style = field.Settings?.LabelPresenterStyle ?? grid.FieldSettings?.LabelPresenterStyle;
            if (style != null) Style = style;
        }

        public Field Field { get; }

        internal DataPresenterBase DataPresenter { get; }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            var action = Field?.Settings?.LabelClickAction ?? LabelClickAction.Default;
            if (action == LabelClickAction.Default) action = DataPresenter?.FieldSettings?.LabelClickAction ?? LabelClickAction.Default;
            if (action != LabelClickAction.Nothing) DataPresenter?.SortByField(Field);
        }
    }

    /// <summary>The row of a record in a grid.</summary>
    public class RecordPresenter : ListViewItem
    {
        public Record Record => Content as Record;

        public DataPresenterBase DataPresenter => ItemsControl.ItemsControlFromItemContainer(this) as DataPresenterBase;

        /// <summary>The row that shows the record now, or null when it is not shown.</summary>
        public static RecordPresenter FromRecord(Record record) =>
            record?.DataPresenter.ItemContainerGenerator.ContainerFromItem(record) as RecordPresenter;
    }

    /// <summary>The row of a data record.</summary>
    public class DataRecordPresenter : RecordPresenter { }
}
