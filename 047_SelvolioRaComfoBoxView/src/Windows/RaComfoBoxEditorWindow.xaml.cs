/*
 * Edits the rows of the view model's DataTable in an Infragistics grid and lets the user reorder
 * them by drag and drop. On load, the view model's permissions and column settings decide each
 * field's editor style, editability and width. A left press on a cell records a start point, and a
 * move past the system drag threshold starts an in-process drag with a half-transparent adorner.
 * The drop handler then works out the target row from the pointer's height and moves the DataRow
 * inside the table. Sorting rewrites the table in grid order when moving is allowed, and save and
 * delete go through view-model commands.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using Infragistics.Windows.Controls.Events;
using Infragistics.Windows.DataPresenter;
using Infragistics.Windows.DataPresenter.Events;
using Selvolio.RaComfoBox.View.Windows.ViewModel;
using Selvolio.Shared.View.Controls;
using Selvolio.Shared.View.Extensions;
using Field = Infragistics.Windows.DataPresenter.Field;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using System.Xml;
using Infragistics.Windows.DataPresenter.Internal;

namespace Selvolio.RaComfoBox.View.Windows
{
    /// <summary>
    /// Interaction logic for RaComfoBoxEditorWindow.xaml
    /// </summary>
    public partial class RaComfoBoxEditorWindow
    {
        /// <summary>
        /// Reads DataContext on first use, so DataContext must be set before the first event
        /// handler runs. Lazy caches the result, so a null or wrong-typed context stays null for
        /// the window's lifetime.
        /// </summary>
        private readonly Lazy<RaComfoBoxEditorWindowViewModel> _context;

        /// <summary>
        /// Set by DragLeave when the pointer leaves the grid's content bounds; QueryContinueDrag
        /// then cancels the drag.
        /// </summary>
        private bool _dragHasLeftScope;
        /// <summary>
        /// Screen-relative press position; (0,0) means no usable press, which blocks drag start in
        /// the mouse-move handler.
        /// </summary>
        private Point _startPoint;

        public bool IsDragging { get; set; }
        public FrameworkElement DragScope { get; set; }

        /// <summary>
        /// Only non-null while DoDragDrop runs; the drag-over handler moves it to follow the
        /// pointer.
        /// </summary>
        private DragAdorner _adorner;

        public RaComfoBoxEditorWindow()
        {
            InitializeComponent();

            _context = new Lazy<RaComfoBoxEditorWindowViewModel>(() => DataContext as RaComfoBoxEditorWindowViewModel);

            // Runs after InitializeComponent because it subscribes to events on maskGrid, which is
            // created there.
            PrepareControlsForDragAndDrop();
        }

        private void RaWindow_Loaded(object sender, EventArgs e)
        {
            maskGrid.FieldLayoutSettings.AllowAddNew = _context.Value.AllowAddNew;
            maskGrid.FieldLayoutSettings.AllowDelete = _context.Value.AllowDelete;
            maskGrid.FieldSettings.AllowEdit = _context.Value.AllowEdit;
            if (!_context.Value.AllowMove)
            {
                maskGrid.FieldSettings.LabelClickAction = LabelClickAction.Nothing;
            }

            // editColIdx counts only the constrained (MaxLength > 0, non-colour) columns and is
            // the index passed to IsColEditable. colIdx is 1-based over all columns, so
            // SearchColumn 3 matches the third column.
            var editColIdx = 0;
            var colIdx = 0;

            foreach (DataColumn c in _context.Value.ComfoContent.Columns)
            {
                colIdx++;

                // Assumes the first field layout holds one field per table column, in
                // column-ordinal order.
                Field field = maskGrid.FieldLayouts[0].Fields[c.Ordinal];
                if (_context.Value.ColorColumn.HasValue && _context.Value.ColorColumn.Value == c.Ordinal)
                {
                    field.Settings.CellValuePresenterStyle = maskGrid.TryFindResource("ColorEditorStyle") as Style;
                }
                else if (c.MaxLength > 0)
                {
                    Style editStyle = CreateConstrainedStyle(c.MaxLength);

                    field.Settings.EditorStyle = editStyle;
                    field.Settings.AllowEdit = _context.Value.IsColEditable(editColIdx++);
                    // After the limit moves into the editor style, -1 removes the DataColumn's own
                    // length limit. A later pass would then see MaxLength <= 0 and skip this
                    // branch for the column.
                    c.MaxLength = -1;
                }

                if (_context.Value.SearchColumn == colIdx)
                {
                    field.Settings.CellValuePresenterStyle = maskGrid.TryFindResource("TextModuleStyle") as Style;
                }

                // A column named this way takes the remaining width as a star column, with at
                // least 100 pixels.
                if (string.Equals(field.Name, "Bezeichnung", StringComparison.OrdinalIgnoreCase))
                {
                    field.Settings.Width = new FieldLength(1, FieldLengthUnitType.Star);
                    field.Settings.CellMinWidth = 100;
                }
                else if (_context.Value.ColorColumn.HasValue && _context.Value.ColorColumn.Value == c.Ordinal)
                {
                    field.Settings.Width = new FieldLength(150, FieldLengthUnitType.Pixel);
                }
                else if (string.Equals(_context.Value.ComfoContent.TableName, "EFaecher", StringComparison.OrdinalIgnoreCase))
                {
                    // Gives the next field the star width, so a field must exist at c.Ordinal + 1.
                    field.Settings.Width = FieldLength.Auto;
                    maskGrid.FieldLayouts[0].Fields[c.Ordinal + 1].Settings.Width = new FieldLength(1, FieldLengthUnitType.Star);

                    // Leaves the whole method, so later columns get no colour, length, search
                    // style or width settings.
                    return;
                }
                else
                {
                    field.Settings.Width = FieldLength.Auto;
                }
            }
        }

        /// <summary>
        /// Builds the editor style from a XAML string, so the length can be inserted at run time.
        /// For maxLength 20, the XamTextEditor gets a ValueConstraint with MaxLength='20'.
        /// </summary>
        private Style CreateConstrainedStyle(int maxLength)
        {
            var editStyleXml = new System.Text.StringBuilder();

            editStyleXml.Append("<Style xmlns='http://schemas.microsoft.com/winfx/2006/xaml/presentation' xmlns:x='http://schemas.microsoft.com/winfx/2006/xaml' xmlns:igEditors='http://infragistics.com/Editors' TargetType='igEditors:XamTextEditor'>");
            editStyleXml.Append("<Setter Property='ValueConstraint'>");
            editStyleXml.Append("<Setter.Value>");

            editStyleXml.AppendFormat("<igEditors:ValueConstraint MaxLength='{0}'/>", maxLength);

            editStyleXml.Append("</Setter.Value>");
            editStyleXml.Append("</Setter>");
            editStyleXml.Append("</Style>");

            var editStyle = (Style)XamlReader.Load(XmlReader.Create(new StringReader(editStyleXml.ToString())));

            return editStyle;
        }

        /// <summary>
        /// Uses Preview events so the grid sees presses and moves before the cell editors inside it
        /// can handle them.
        /// </summary>
        private void PrepareControlsForDragAndDrop()
        {
            maskGrid.AllowDrop = true;
            maskGrid.Drop += maskGrid_Drop;
            maskGrid.PreviewMouseMove += maskGrid_PreviewMouseMove;
            maskGrid.PreviewMouseLeftButtonDown += maskGrid_PreviewMouseLeftButtonDown;
        }

        /// <summary>
        /// Expects the DataRecordPresenter placed in the DataObject by StartDragInProcAdorner; any
        /// other payload is ignored.
        /// </summary>
        private void maskGrid_Drop(object sender, DragEventArgs e)
        {
            RaDataGrid targetGrid = maskGrid;

            if (e.Data.GetData(typeof(DataRecordPresenter)) is not DataRecordPresenter drp
                || drp.Record is not DataRecord record)
            {
                return;
            }

            Point p = e.GetPosition(targetGrid);
            // Can come back as -1 for a drop on the header band; it is clamped to row 0 next.
            int insertPosition = GetRecordInsertPosition(p, drp);

            //must be >= 0
            insertPosition = Math.Max(insertPosition, 0);

            DataTable table = _context.Value.ComfoContent;
            if (record.Index < 0 || record.Index >= table.Rows.Count)
            {
                return;
            }

            // The bounds check uses record.Index while the removal below uses
            // record.DataItemIndex; the two agree only while the grid shows the table unsorted and
            // unfiltered.
            DataRow row = table.Rows[record.Index];

            try
            {
                // Flags the view model during the remove and insert; the finally block clears the
                // flag even if the table throws.
                _context.Value.DoingDragAndDrop = true;

                DataRow newRow = table.NewRow();
                // Copies the values into a fresh row of the same table, then removes the old row
                // and inserts the copy at the target index.
                newRow.ItemArray = row.ItemArray;

                table.Rows.RemoveAt(record.DataItemIndex);
                table.Rows.InsertAt(newRow, insertPosition);
            }
            finally
            {
                _context.Value.DoingDragAndDrop = false;
            }

            // Clearing the start point means a new press is needed before another drag can begin.
            targetGrid.ActiveRecord = null;
            _startPoint = new Point(0, 0);
        }

        private void maskGrid_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Presses that hit something outside any cell (headers, scrollbars, empty space) keep
            // the old start point. A press whose hit test returns nothing still records a start
            // point.
            if (maskGrid.InputHitTest(e.GetPosition(maskGrid)) is DependencyObject hitResult
                && hitResult.GetParent<CellValuePresenter>() == null)
            {
                return;
            }

            _startPoint = e.GetPosition(null);
        }

        /// <summary>
        /// Edit permission, a pressed left button, no running drag, a recorded press, move
        /// permission and a source inside a data record (not in a colour picker or scrollbar) must
        /// all hold before a drag starts.
        /// </summary>
        private void maskGrid_PreviewMouseMove(object sender, MouseEventArgs e)
        {
            if (!_context.Value.AllowEdit)
            {
                return;
            }

            if (e.LeftButton == MouseButtonState.Pressed && !IsDragging)
            {
                // Only a start point of exactly (0,0), or one with a non-positive coordinate sum,
                // counts as unset.
                if (_startPoint.X + _startPoint.Y <= 0)
                {
                    return;
                }

                if (!_context.Value.AllowMove)
                {
                    return;
                }

                if (e.OriginalSource is not DependencyObject sourceObject)
                {
                    return;
                }

                if (!IsChildOfAncestor(sourceObject, typeof(DataRecordPresenter)))
                {
                    return;
                }

                //disable when the soure was colorpicker
                if (IsChildOfAncestor(sourceObject, "ColorPicker"))
                {
                    return;
                }

                if (IsChildOfAncestor(sourceObject, typeof(System.Windows.Controls.Primitives.ScrollBar)))
                {
                    return;
                }

                Point nowPoint = e.GetPosition(null);
                // With a threshold of 4, a move from (100,100) to (105,101) starts the drag
                // because the X change of 5 exceeds it.
                if (Math.Abs(nowPoint.X - _startPoint.X) > SystemParameters.MinimumHorizontalDragDistance ||
                    Math.Abs(nowPoint.Y - _startPoint.Y) > SystemParameters.MinimumVerticalDragDistance)
                {
                    StartDragInProcAdorner(e);
                }
            }
        }

        /// <summary>
        /// Matches an ancestor by element name through the Infragistics utility.
        /// </summary>
        private bool IsChildOfAncestor(DependencyObject potentialChild, string ancestorName)
        {
            if (potentialChild != null)
            {
                var ancestor = Infragistics.Windows.Utilities.GetAncestorFromName(potentialChild, ancestorName);

                if (ancestor != null)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Matches an ancestor by type; the true argument is passed on to the Infragistics lookup.
        /// </summary>
        private bool IsChildOfAncestor(DependencyObject potentialChild, Type ancestorType)
        {
            if (potentialChild != null)
            {
                DependencyObject visualAncestor = Infragistics.Windows.Utilities.GetAncestorFromType(potentialChild, ancestorType, true);
                if (visualAncestor != null)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Without an adorner layer above the grid there is nowhere to draw the drag image, so no
        /// drag starts.
        /// </summary>
        private void StartDragInProcAdorner(MouseEventArgs e)
        {
            Console.WriteLine($"StartDragInProcAdorner");

            DragScope = maskGrid;

            AdornerLayer dropLayer = AdornerLayer.GetAdornerLayer(DragScope);
            if (dropLayer == null)
            {
                return;
            }

            // Saves the grid's AllowDrop so the finally block can restore it.
            var dragScopeAllowedDrop = DragScope.AllowDrop;
            DragScope.AllowDrop = true;
            DragEventHandler dragScopeDragOver = DragScope_DragOver;
            DragScope.PreviewDragOver += dragScopeDragOver;
            DragEventHandler dragScopeDragLeave = DragScope_DragLeave;
            DragScope.DragLeave += dragScopeDragLeave;
            QueryContinueDragEventHandler dragScopeQueryContinue = DragScope_QueryContinueDrag;
            DragScope.QueryContinueDrag += dragScopeQueryContinue;

            DataRecordPresenter drp = new DataRecordPresenter();
            if (maskGrid.ActiveRecord != null)
            {
                // The dragged row is the grid's active record, not necessarily the one under the
                // pointer.
                var recordPresenter = RecordPresenter.FromRecord(maskGrid.ActiveRecord);
                drp = recordPresenter as DataRecordPresenter;
            }
            else
            {
                return;
            }

            if (drp == null)
            {
                return;
            }

            try
            {
                _adorner = new DragAdorner(DragScope, drp, true, 0.5);
                dropLayer.Add(_adorner);
                IsDragging = true;
                _dragHasLeftScope = false;
                DataObject dataObj = new DataObject(drp);
                // DoDragDrop blocks until the drop or cancel, so maskGrid_Drop runs inside this
                // call. The handlers are detached only after it returns normally.
                DragDrop.DoDragDrop(maskGrid, dataObj, DragDropEffects.Link);
                DragScope.DragLeave -= dragScopeDragLeave;
                DragScope.QueryContinueDrag -= dragScopeQueryContinue;
                DragScope.PreviewDragOver -= dragScopeDragOver;
            }
            catch (Exception e1)
            {
                return;
            }
            finally
            {
                // Restores AllowDrop, removes the adorner and clears IsDragging whether the drag
                // finished, was cancelled or threw.
                DragScope.AllowDrop = dragScopeAllowedDrop;
                dropLayer.Remove(_adorner);
                _adorner = null;
                IsDragging = false;
            }
        }

        /// <summary>
        /// Assumes every row has the dragged row's height and one row-height header band above the
        /// records. For a height of 20 and p.Y 65, (int)(65 / 20) - 1 = 2. With 5 records, any p.Y
        /// above (5 + 1) * 20 = 120 returns 5, meaning append.
        /// </summary>
        private int GetRecordInsertPosition(Point p, DataRecordPresenter drp)
        {
            var offsetFroUpper = 1;
            double dataRecordHeight = drp.ActualHeight;

            if (p.Y > (drp.DataPresenter.Records.Count + offsetFroUpper) * dataRecordHeight)
            {
                return drp.DataPresenter.Records.Count;
            }

            return (int)(p.Y / dataRecordHeight) - offsetFroUpper;
        }

        private void DragScope_DragLeave(object sender, DragEventArgs e)
        {
            // Leave events raised by child elements are ignored; only the grid itself counts, and
            // only when the point is outside its content bounds.
            if (e.OriginalSource == DragScope)
            {
                Point p = e.GetPosition(DragScope);
                Rect r = VisualTreeHelper.GetContentBounds(DragScope);
                if (!r.Contains(p))
                {
                    this._dragHasLeftScope = true;
                    e.Handled = true;
                }
            }
        }

        private void DragScope_DragOver(object sender, DragEventArgs args)
        {
            if (_adorner != null)
            {
                // Moves the adorner to the pointer position relative to the grid.
                _adorner.LeftOffset = args.GetPosition(DragScope).X;
                _adorner.TopOffset = args.GetPosition(DragScope).Y;
            }
        }

        private void DragScope_QueryContinueDrag(object sender, QueryContinueDragEventArgs e)
        {
            if (_dragHasLeftScope)
            {
                // Cancels the whole drag once it has left the grid, so dropping outside never
                // reaches the Drop handler.
                e.Action = DragAction.Cancel;
                e.Handled = true;
            }
        }

        private void RaWindowFooter_ButtonOkClick(object sender, EventArgs e)
        {
            // Saving is skipped when the command cannot run, yet the dialog still closes with a
            // true result.
            if (_context.Value.SaveMaskCommand.CanExecute(null))
                _context.Value.SaveMaskCommand.Execute(null);
            DialogResult = true;

            Close();
        }

        private void RaWindowFooter_ButtonCancelClick(object sender, EventArgs e)
        {
            DialogResult = false;

            Close();
        }

        private void maskGrid_EditModeStarting(object sender, EditModeStartingEventArgs e)
        {
            // The add-new row is always editable; other rows depend on IsRowEditable for their
            // data index.
            if (e.Cell.Record.IsAddRecord)
            {
                return;
            }

            e.Cancel = !_context.Value.IsRowEditable(e.Cell.Record.DataItemIndex);
        }

        private void MaskGrid_OnRecordsDeleting(object sender, RecordsDeletingEventArgs e)
        {
            // The grid's own delete is always cancelled; rows are removed only through the view
            // model command.
            e.Cancel = true;

            if (_context.Value.DeleteSelectedEntriesCmd.CanExecute(null))
            {
                _context.Value.DeleteSelectedEntriesCmd.Execute(null);
            }
        }

        private void maskGrid_Sorted(object sender, SortedEventArgs e)
        {
            try
            {
                // A failure while reordering the table is swallowed, so the sort itself is never
                // undone.
                if (_context.Value.AllowMove)
                {
                    // when rows can be moved, the source list has to follow the order shown in the grid
                    SortDataGridSourceListAsTheyAppearInUi();
                }
            }
            catch (Exception exception)
            {
            }
        }

        private void SortDataGridSourceListAsTheyAppearInUi()
        {
            try
            {
                DataTable table = _context.Value.ComfoContent;
                // ToList copies every row before Clear runs, while the original rows still belong
                // to the table. Records that are not backed by a DataRowView are dropped.
                var sorted = maskGrid.Records.Select(ExtractDataRow)
                    .Where(a => a != null)
                    .Select(a => CopyRow(table, a))
                    .ToList();

                // The table then holds only the copies, added in the order the grid shows them.
                table.Rows.Clear();

                foreach (var row in sorted)
                {
                    table.Rows.Add(row);
                }
            }
            catch (Exception e)
            {
                // ignore error
            }
        }

        /// <summary>
        /// Returns null for records that are not DataRecords or whose item is not a DataRowView,
        /// and for any exception while reading them.
        /// </summary>
        private static DataRow ExtractDataRow(Record a)
        {
            try
            {
                if (a is DataRecord dataRecord)
                {
                    return (dataRecord.DataItem as DataRowView)?.Row;
                }
            }
            catch
            {
                //Ignore exception
            }

            return null;
        }

        /// <summary>
        /// Makes a new row of the table with the same values; it is not attached until it is added.
        /// </summary>
        private static DataRow CopyRow(DataTable table, DataRow row)
        {
            DataRow clone = table.NewRow();
            clone.ItemArray = row.ItemArray;
            return clone;
        }
    }
}
