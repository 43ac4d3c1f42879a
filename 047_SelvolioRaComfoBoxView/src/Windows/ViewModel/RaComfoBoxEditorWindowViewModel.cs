/*
 * View model for a window that edits one selection-list definition and picks its default value.
 * The constructor copies permissions and options from the definition, then builds two tables:
 * ComfoContent, the full editable grid, and DefaultValueContent, the list offered as default
 * value, which comes from the mask-specific logic chosen by the definition Id. Row events on
 * ComfoContent push added and deleted rows into DefaultValueContent. Grid commands add rows, block
 * edits outside the allowed row range and prefill auto-increment keys. The save commands write the
 * default value and flags back into the definition and, when editing is allowed, rebuild its rows
 * from the grid before handing it to the service.
 */
using GalaSoft.MvvmLight;
using Infragistics.Windows.DataPresenter;
using Infragistics.Windows.DataPresenter.Events;
using Selvolio.RaComfoBox.DataProvider.Model;
using Selvolio.Shared.View.Controls;
using Selvolio.Shared.ViewModel.Commands;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using System.IO;

namespace Selvolio.RaComfoBox.View.Windows.ViewModel
{
    public class RaComfoBoxEditorWindowViewModel : ViewModelBase
    {
        /// <summary>
        /// Persists the edited definition: SaveDefinition when rows were edited, SaveOptions when
        /// only options changed.
        /// </summary>
        private readonly IComfoBoxService _service;
        /// <summary>
        /// The definition being edited; the save commands write the default value, flags and rows
        /// straight back into this object.
        /// </summary>
        private readonly RaComfoBoxDefinition _currentDefinition;
        /// <summary>
        /// Starts at -1; while it is negative, a row deleted from the grid is also removed from
        /// DefaultValueContent.
        /// </summary>
        private int _addedRowToDelete;
        private readonly SpecialCaseMaskBase _maskLogic;    // Sonderfall fuer Maske 13, 119, 17, 90

        #region Properties
        /// <summary>
        /// Starts as a help file under the runtime's help path; SetHelpKeyword overwrites the
        /// backing field with the mask logic's value.
        /// </summary>
        private string _helpfile = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sHelpPath, "e-pstf.chm");

        public string Helpfile
        {
            get => _helpfile;
            set
            {
                if (value == _helpfile)
                {
                    return;
                }
                _helpfile = value;
                RaisePropertyChanged(nameof(Helpfile));
                RaisePropertyChanged(() => Helpfile);
            }
        }

        /// <summary>
        /// Starts at "7000" and is overwritten from the mask logic in the constructor.
        /// </summary>
        private string _helpKeyword = "7000";

        public string HelpKeyword
        {
            get => _helpKeyword;
            set
            {
                if (value == _helpKeyword)
                {
                    return;
                }
                _helpKeyword = value;
                RaisePropertyChanged(nameof(HelpKeyword));
                RaisePropertyChanged(() => HelpKeyword);
            }
        }
        /// <summary>
        /// Comfobox content (ID, Content , Color)
        /// is bound to content in DataGrid
        /// </summary>
        private DataTable _comfoContent;
        /// <summary>
        /// Built once in the constructor. The setter raises change notifications for the command
        /// properties because each read of a command property creates a new RelayCommand, so
        /// bindings fetch a fresh command and re-query CanExecute.
        /// </summary>
        public DataTable ComfoContent
        {
            get
            {
                return _comfoContent;
            }

            private set
            {
                if (Equals(_comfoContent, value))
                {
                    return;
                }
                _comfoContent = value;
                RaisePropertyChanged("SaveMaskCommand");
                RaisePropertyChanged("SaveAndAddNewRowCommand");
                RaisePropertyChanged("DeleteSelectedEntriesCmd");
                RaisePropertyChanged("EditModeStartedCommand");
                RaisePropertyChanged(nameof(ComfoContent));
            }
        }

        /// <summary>
        /// Default value content depends on maske (ID, Content , Color)
        /// is bound to value in DataGrid
        /// </summary>
        private DataTable _defaultValueContent;
        /// <summary>
        /// Produced by the mask logic, which normally adds an empty first row, so selecting index 0
        /// means no default value.
        /// </summary>
        public DataTable DefaultValueContent
        {
            get
            {
                return _defaultValueContent;
            }

            private set
            {
                if (Equals(_defaultValueContent, value))
                {
                    return;
                }
                _defaultValueContent = value;
                RaisePropertyChanged("SaveMaskCommand");
                RaisePropertyChanged("SaveAndAddNewRowCommand");
                RaisePropertyChanged("SaveMaskOptionsCommand");
                RaisePropertyChanged(nameof(DefaultValueContent));
            }
        }
        private object _DefaultValueValue;
        /// <summary>
        /// Not read anywhere in this class; the save commands use DefaultValueIndex instead.
        /// </summary>
        public object DefaultValueValue
        {
            get
            {
                return _DefaultValueValue;
            }

            set
            {
                if (Equals(_DefaultValueValue, value))
                {
                    return;
                }
                _DefaultValueValue = value;
                RaisePropertyChanged("DefaultValueValue");
            }
        }

        private int _defaultValueIndex;
        /// <summary>
        /// Selected row in DefaultValueContent, or -1 when that table is empty.
        /// GetDefaultValueFromDataSource turns it into the stored default value.
        /// </summary>
        public int DefaultValueIndex
        {
            get
            {
                return _defaultValueIndex;
            }

            set
            {
                if (_defaultValueIndex == value)
                {
                    return;
                }
                _defaultValueIndex = value;
                RaisePropertyChanged("SaveMaskCommand");
                RaisePropertyChanged("SaveAndAddNewRowCommand");
                RaisePropertyChanged("SaveMaskOptionsCommand");
                RaisePropertyChanged(nameof(DefaultValueIndex));
            }
        }

        private int _lastDefaultValueIndex;
        /// <summary>
        /// Index loaded with the definition. Without edit permission, the save commands are enabled
        /// only while DefaultValueIndex differs from it.
        /// </summary>
        public int LastDefaultValueIndex
        {
            get => _lastDefaultValueIndex;

            set
            {
                if (_lastDefaultValueIndex == value)
                {
                    return;
                }
                _lastDefaultValueIndex = value;
                RaisePropertyChanged("SaveMaskCommand");
                RaisePropertyChanged("SaveAndAddNewRowCommand");
                RaisePropertyChanged(nameof(LastDefaultValueIndex));
            }
        }

        private bool _numberChoice;
        public bool NumberChoice
        {
            get
            {
                return _numberChoice;
            }

            set
            {
                if (_numberChoice == value)
                {
                    return;
                }
                _numberChoice = value;
                RaisePropertyChanged("SaveMaskCommand");
                RaisePropertyChanged("SaveAndAddNewRowCommand");
                RaisePropertyChanged("SaveMaskOptionsCommand");
                RaisePropertyChanged(nameof(NumberChoice));
            }
        }
        private bool _dropDownByFocus;
        public bool DropDownByFocus
        {
            get
            {
                return _dropDownByFocus;
            }

            set
            {
                if (_dropDownByFocus == value)
                {
                    return;
                }
                _dropDownByFocus = value;
                RaisePropertyChanged("SaveMaskCommand");
                RaisePropertyChanged("SaveAndAddNewRowCommand");
                RaisePropertyChanged("SaveMaskOptionsCommand");
                RaisePropertyChanged(nameof(DropDownByFocus));
            }
        }

        /// <summary>
        /// Stays null when no column definition has the Color data type.
        /// </summary>
        private int? _colorColumn = null;
        /// <summary>
        /// index of the color column (index based)
        /// </summary>
        public int? ColorColumn
        {
            get => _colorColumn;

            set
            {
                if (_colorColumn == value)
                {
                    return;
                }
                _colorColumn = value;
                RaisePropertyChanged(nameof(ColorColumn));
            }
        }
        private string _maske;
        public string Maske
        {
            get => _maske;

            set
            {
                if (string.Equals(_maske, value, StringComparison.Ordinal))
                {
                    return;
                }
                _maske = value;
                RaisePropertyChanged(nameof(Maske));
            }
        }

        /// <summary>
        /// One-based column number: CheckSearchPattern subtracts 1 before reading the row.
        /// </summary>
        private int? _searchColumn;
        /// <summary>
        /// where to search for files
        /// </summary>
        public int? SearchColumn
        {
            get => _searchColumn;

            set
            {
                if (_searchColumn == value)
                {
                    return;
                }
                _searchColumn = value;
                RaisePropertyChanged(nameof(SearchColumn));
            }
        }
        private string _searchPath;
        public string SearchPath
        {
            get => _searchPath;

            set
            {
                if (string.Equals(_searchPath, value, StringComparison.Ordinal))
                {
                    return;
                }
                _searchPath = value;
                RaisePropertyChanged(nameof(SearchPath));
            }
        }
        private string _searchFilter;
        public string SearchFilter
        {
            get => _searchFilter;

            set
            {
                if (string.Equals(_searchFilter, value, StringComparison.Ordinal))
                {
                    return;
                }
                _searchFilter = value;
                RaisePropertyChanged(nameof(SearchFilter));
            }
        }
        /// <summary>
        /// While true, a row deleted from ComfoContent is not also removed from
        /// DefaultValueContent.
        /// </summary>
        private bool _doingDragAndDrop;    /// <summary>
                                           /// are we doing drag&drop
                                           /// </summary>
        public bool DoingDragAndDrop
        {
            get => _doingDragAndDrop;

            set
            {
                if (_doingDragAndDrop == value)
                {
                    return;
                }
                _doingDragAndDrop = value;
                RaisePropertyChanged(nameof(DoingDragAndDrop));
            }
        }
        private string _title;
        /// <summary>
        /// Editor title
        /// </summary>
        public string Title
        {
            get => _title;

            private set
            {
                if (string.Equals(_title, value, StringComparison.Ordinal))
                {
                    return;
                }
                _title = value;
                RaisePropertyChanged(nameof(Title));
            }
        }

        private bool _allowAddNew;
        /// <summary>
        /// Comes from the definition's AllowInsert and gates both add-row commands and
        /// EditModeStartedCommand.
        /// </summary>
        public bool AllowAddNew
        {
            get
            {
                return _allowAddNew;
            }

            private set
            {
                if (_allowAddNew == value)
                {
                    return;
                }
                _allowAddNew = value;
                RaisePropertyChanged("SaveAndAddNewRowCommand");
                RaisePropertyChanged("AddNewRowCmd");
                RaisePropertyChanged("EditModeStartedCommand");
                RaisePropertyChanged(nameof(AllowAddNew));
            }
        }
        private bool _allowEdit;
        public bool AllowEdit
        {
            get
            {
                return _allowEdit;
            }

            private set
            {
                if (_allowEdit == value)
                {
                    return;
                }
                _allowEdit = value;
                RaisePropertyChanged(nameof(AllowEdit));
            }
        }

        private bool _allowDelete;
        public bool AllowDelete
        {
            get
            {
                return _allowDelete;
            }

            private set
            {
                if (_allowDelete == value)
                {
                    return;
                }
                _allowDelete = value;
                RaisePropertyChanged("DeleteSelectedEntriesCmd");
                RaisePropertyChanged(nameof(AllowDelete));
            }
        }

        private bool _allowMove;
        /// <summary>
        /// Moving rows is turned off for auto-increment definitions, because their keys are
        /// generated numbers.
        /// </summary>
        public bool AllowMove
        {
            get
            {
                return _allowMove;
            }

            private set
            {
                if (_allowMove == value)
                {
                    return;
                }
                _allowMove = value;
                RaisePropertyChanged(nameof(AllowMove));
            }
        }
        private DataRowView _activeDataItem;
        public DataRowView ActiveDataItem
        {
            get
            {
                return _activeDataItem;
            }

            set
            {
                if (Equals(_activeDataItem, value))
                {
                    return;
                }
                _activeDataItem = value;
                RaisePropertyChanged("DeleteSelectedEntriesCmd");
                RaisePropertyChanged(nameof(ActiveDataItem));
            }
        }
        #endregion

        public RaComfoBoxEditorWindowViewModel(RaComfoBoxDefinition definition, IComfoBoxService service)
        {
            _service = service;
            _currentDefinition = definition;
            // Picks the help settings, default-value table building and key generation by mask id,
            // falling back to the base behaviour.
            _maskLogic = SpecialCaseFactory.Create(_currentDefinition.Id);

            _addedRowToDelete = -1;
            DoingDragAndDrop = false;

            Title = "Auswahlliste bearbeiten";
            AllowAddNew = _currentDefinition.AllowInsert;
            AllowEdit = _currentDefinition.AllowEdit;
            AllowDelete = _currentDefinition.AllowDelete;
            AllowMove = _currentDefinition.AllowMove && !_currentDefinition.AutoIncrement;
            NumberChoice = _currentDefinition.NumberChoice;
            DropDownByFocus = _currentDefinition.DropDownByFocus;
            // ComfoContent must exist before DefaultValueContent, because its row events write
            // into DefaultValueContent.
            ComfoContent = CreateContent(_currentDefinition);
            DefaultValueContent = CreateDefaultValueContent(_currentDefinition);
            if (_currentDefinition.SearchCol != null)
            {
                SearchColumn = _currentDefinition.SearchCol;
                SearchPath = _currentDefinition.SearchPaths;
                SearchFilter = "RTF-Texte(*.rtf)|*.rtf|DOS-Texte(*.txt)|*.txt";

                // Strips regex fragments from the search pattern and keeps the first group's first
                // alternative as a file-name prefix. Example: "^(ab|cd).*\.rtf$" loses "^(" and
                // ".*\." to become "ab|cd)rtf$", splits on parentheses to "ab|cd" and "rtf$", and
                // yields prefix "ab".
                string[] tmpArr = _currentDefinition.SearchPattern.Replace("^(", "").Replace(")$", "").Replace(".*\\.", "").Replace("?\\.", "").Replace(("[1234567890]"), "").Replace("[123456789]", "").Split(new char[] { ')', '(' }, StringSplitOptions.RemoveEmptyEntries);
                if (tmpArr.Count() > 0)
                {
                    var items = tmpArr[0].Split('|');
                    if (items.Count() > 0)
                    {
                        // With prefix "ab" the filter becomes "RTF-Texte
                        // (ab*.rtf)|ab*.rtf|DOS-Texte (ab*.txt)|ab*.txt", so the open-file dialog
                        // lists only matching names.
                        SearchFilter = "RTF-Texte (" + items[0] + "*.rtf)|" + items[0] + "*.rtf|DOS-Texte (" + items[0] + "*.txt)|" + items[0] + "*.txt";
                    }
                }
                // Maske is set only for definitions that have a search column.
                Maske = ComfoContent.TableName + ".msk";
            }

            // Help informations
            SetHelpKeyword();
        }

        /// <summary>
        /// Takes a zero-based grid index and shifts it to one-based before comparing with the
        /// definition limits. Example: with MaxRows 10, grid index 9 becomes 10 and is refused;
        /// with EditRowFrom 3, grid index 1 becomes 2 and is refused. A missing EditRowFrom or
        /// EditRowTo leaves that side open.
        /// </summary>
        public bool IsRowEditable(int index)
        {
            index++;
            if (index >= _currentDefinition.MaxRows)
                return false;

            if (_currentDefinition.EditRowFrom != null)
            {
                if (index < (int)_currentDefinition.EditRowFrom)
                    return false;
            }
            if (_currentDefinition.EditRowTo != null)
            {
                if (index > (int)_currentDefinition.EditRowTo)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Throws if index is outside the column definitions; a null AllowEdit counts as not
        /// editable.
        /// </summary>
        public bool IsColEditable(int index)
        {
            return (_currentDefinition.ColumnDefinitions[index].AllowEdit == true);
        }

        /// <summary>
        /// The out index from CreateFullContent is discarded; the variable is reused as the
        /// position counter for finding the first Color column.
        /// </summary>
        private DataTable CreateContent(RaComfoBoxDefinition def)
        {
            int index;
            var dataTable = def.CreateFullContent(out index, true);
            // Subscribed before the table is assigned, so every later add, change or delete in the
            // grid is mirrored into DefaultValueContent.
            dataTable.RowChanged += ComfoContent_RowChanged;
            dataTable.RowDeleting += ComfoContent_RowDeleting;
            index = 0;
            foreach (var column in def.ColumnDefinitions)
            {
                if (column.DataType == RaComfoBoxColumnDataType.Color)
                {
                    ColorColumn = index;
                    break;
                }
                index++;
            }
            return dataTable;
        }

        /// <summary>
        /// Copies cell values by column position and skips hidden columns unless ignoreVisibility
        /// is set, matching the hidden-column layout of DefaultValueContent.
        /// </summary>
        private List<object> CreateRowClone(DataRow row, bool ignoreVisibility)
        {
            var content = new List<object>();
            for (var i = 0; i < _currentDefinition.ColumnDefinitions.Count; i++)
            {
                var col = _currentDefinition.ColumnDefinitions[i];

                if (!ignoreVisibility && !col.Visible)
                {
                    continue;                           // fuer ein und unsichtbare Spalten bei DefaultValueContent
                }
                content.Add(row.ItemArray[i]);
            }
            return content;
        }

        /// <summary>
        /// Assumes DefaultValueContent rows line up by position with ComfoContent rows, so the
        /// changed row's index in the grid is also used as its index in the default-value table.
        /// </summary>
        private void ComfoContent_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            int idx = ComfoContent.Rows.IndexOf(e.Row);

            if (e.Action == DataRowAction.Add)
            {
                // A new grid row is appended as a copy to the default-value table.
                DefaultValueContent.ImportRow(e.Row);
            }
            else
            {
                var changedRow = DefaultValueContent.Rows[idx];
                int index = 0;
                for (int i = 0; i < _currentDefinition.ColumnDefinitions.Count; i++)
                {
                    if (_currentDefinition.ColumnDefinitions[i].Visible)
                    {
                        changedRow.ItemArray[index++] = e.Row.ItemArray[i];   // Fuer die Auswahl nur die sichtbaren einfuegen
                    }
                }
            }
        }
        private void ComfoContent_RowDeleting(object sender, DataRowChangeEventArgs e)
        {
            // RowDeleting fires before the row leaves the table, so IndexOf still finds its
            // position.
            int idx = ComfoContent.Rows.IndexOf(e.Row);

            if (!DoingDragAndDrop && _addedRowToDelete < 0)
            {
                DefaultValueContent.Rows.RemoveAt(idx);
            }
        }

        /// <summary>
        /// Needs SearchCol and SearchPaths to be set. Returns true only when the cell value matches
        /// the search pattern, ignoring case, and names a file present in one of the
        /// path-separator-delimited search directories.
        /// </summary>
        private bool CheckSearchPattern(DataRow row)
        {
            var regex = new Regex(_currentDefinition.SearchPattern, RegexOptions.IgnoreCase);
            string val = row.ItemArray[(int)_currentDefinition.SearchCol - 1].ToString();
            if (!regex.IsMatch(val))
                return false;
            foreach (var path in _currentDefinition.SearchPaths.Split(Path.PathSeparator))
            {
                var fileName = Path.Combine(path, val);
                if (File.Exists(fileName))
                    return true;
            }
            return false;
        }


        /// <summary>
        /// The mask logic returns the table and the initially selected index. An empty table forces
        /// -1, so GetDefaultValueFromDataSource yields an empty default. Setting both indices to
        /// the same value leaves the save commands disabled in non-edit mode until the user picks
        /// another default.
        /// </summary>
        private DataTable CreateDefaultValueContent(RaComfoBoxDefinition def)
        {
            int index;
            var dataTable = _maskLogic.CreateContent(def, out index);
            if (dataTable?.Rows?.Count == 0)
                index = -1;
            DefaultValueIndex = LastDefaultValueIndex = index;
            return dataTable;
        }

        #region Commands

        public ICommand SaveMaskCommand => new RelayCommand(() =>
                                       {
                                           // The default value is read from DefaultValueContent
                                           // before the rows are replaced, so it reflects what the
                                           // user selected.
                                           _currentDefinition.DefaultValue = GetDefaultValueFromDataSource(DefaultValueIndex);
                                           _currentDefinition.NumberChoice = NumberChoice;
                                           _currentDefinition.DropDownByFocus = DropDownByFocus;

                                           if (_currentDefinition.AllowEdit)
                                           {
                                               // The grid is the single source of truth: the
                                               // definition's rows are cleared and rebuilt from
                                               // ComfoContent in grid order.
                                               _currentDefinition.Rows.Clear();

                                               var fullContent = ContentToList();
                                               // check for empty keys (could be caused ba a new empty row with edit permission for user)
                                               var emptyRows = fullContent.Where(r => string.IsNullOrEmpty(r[0])).ToList();
                                               foreach (var emptyRow in emptyRows)
                                               {
                                                   // Select is lazy, so each call sees keys filled in
                                                   // earlier passes. Example: with keys "1" and "3" and
                                                   // two empty rows, the first gets "2" and the second
                                                   // "4". Without auto-increment the key stays empty.
                                                   emptyRow[0] = GetNextValue(fullContent.Select(r => r[0]));
                                               }

                                               fullContent.ForEach(r => _currentDefinition.Rows.Add(r));
                                               _service.SaveDefinition(_currentDefinition, true);
                                           }
                                           else
                                           {
                                               _service.SaveOptions(_currentDefinition);  // sonst (wenn keine Eintraege) fehlt das durch SaveDefinition angelegte File
                                           }
                                       },
        () => _currentDefinition != null
              && (_currentDefinition.AllowEdit || LastDefaultValueIndex != DefaultValueIndex));

        /// <summary>
        /// Does the same save as SaveMaskCommand, then adds a new grid row and rebuilds the
        /// default-value list. The command parameter must be the grid for the add step to do
        /// anything.
        /// </summary>
        public ICommand SaveAndAddNewRowCommand => new RelayCommand<object>(o =>
                                       {
                                           _currentDefinition.DefaultValue = GetDefaultValueFromDataSource(DefaultValueIndex);
                                           _currentDefinition.NumberChoice = NumberChoice;
                                           _currentDefinition.DropDownByFocus = DropDownByFocus;

                                           if (_currentDefinition.AllowEdit)
                                           {
                                               _currentDefinition.Rows.Clear();

                                               var fullContent = ContentToList();
                                               // check for empty keys (could be caused ba a new empty row with edit permission for user)
                                               var emptyRows = fullContent.Where(r => string.IsNullOrEmpty(r[0])).ToList();
                                               foreach (var emptyRow in emptyRows)
                                               {
                                                   emptyRow[0] = GetNextValue(fullContent.Select(r => r[0]));
                                               }

                                               fullContent.ForEach(r => _currentDefinition.Rows.Add(r));
                                               _service.SaveDefinition(_currentDefinition, true);
                                           }
                                           else
                                           {
                                               _service.SaveOptions(_currentDefinition);  // sonst (wenn keine Eintraege) fehlt das durch SaveDefinition angelegte File
                                           }

                                           AddNewRowCmd.Execute(o);
                                           // Captures the index loaded before the rebuild so it
                                           // can be restored afterwards.
                                           var defaultValueIndex = LastDefaultValueIndex;
                                           {
                                               // create new default value and APPLY the index. If the index is the same as the LAST DEFAULT INDEX -> force to invalidate visually
                                               DefaultValueContent = CreateDefaultValueContent(_currentDefinition);
                                               // Setting 0 first makes the next assignment a real
                                               // change, so change notifications fire even when the
                                               // restored index equals the reloaded one. Example:
                                               // both 3 would otherwise raise nothing.
                                               DefaultValueIndex = LastDefaultValueIndex = 0;  // Hack to make SaveAndAddNew remember the id
                                               DefaultValueIndex = LastDefaultValueIndex = defaultValueIndex;
                                           }
                                       },
        o => AllowAddNew && _currentDefinition != null
             && (_currentDefinition.AllowEdit || LastDefaultValueIndex != DefaultValueIndex));

        /// <summary>
        /// Reads each cell with Field&lt;string&gt;, so every column must hold strings; a DBNull
        /// cell becomes null, which the empty-key check treats as empty.
        /// </summary>
        private List<string[]> ContentToList()
        {
            var result = new List<string[]>();

            foreach (DataRow r in ComfoContent.Rows)
            {
                var row = new string[_currentDefinition.ColumnDefinitions.Count];
                for (var i = 0; i < row.Length; i++)
                {
                    row[i] = r.Field<string>(i);
                }
                result.Add(row);
            }
            return result;
        }
        /// <summary>
        /// new value for autoIncrementColumn
        /// </summary>
        private string GetNextValue(IEnumerable<string> keys)
        {
            // Non-auto-increment lists never get generated keys; callers treat the empty string as
            // leave unchanged.
            if (!_currentDefinition.AutoIncrement)
            {
                return string.Empty;
            }
            return _maskLogic.GetNextValue(keys, _currentDefinition);
        }

        /// <summary>
        /// Saves only the default value and the two flags; grid rows are not written back.
        /// </summary>
        public ICommand SaveMaskOptionsCommand => new RelayCommand(() =>
                                       {
                                           _currentDefinition.DefaultValue = GetDefaultValueFromDataSource(DefaultValueIndex);
                                           _currentDefinition.NumberChoice = NumberChoice;
                                           _currentDefinition.DropDownByFocus = DropDownByFocus;
                                           _service.SaveOptions(_currentDefinition);
                                       },
        () => _currentDefinition != null);

        public ICommand DeleteSelectedEntriesCmd => new RelayCommand(() =>
                                       {
                                           if (!AllowDelete)
                                               return;
                                           // Removing the row raises RowDeleting, which also
                                           // removes the matching default-value row.
                                           ComfoContent.Rows.Remove(ActiveDataItem.Row);

                                       },
        () => { return (ActiveDataItem != null && AllowDelete); });

        /// <summary>
        /// The parameter must be the grid control; anything else is ignored.
        /// </summary>
        public ICommand AddNewRowCmd => new RelayCommand<object>(
            o =>
            {
                if (!AllowAddNew)
                {
                    return;
                }
                RaDataGrid dataPresenter = o as RaDataGrid;
                if (dataPresenter == null)
                {
                    return;
                }
                // An empty grid has no active add record, so navigation commands would have
                // nothing to act on.
                if (dataPresenter.DataItems.Count == 0)
                {
                    // Edge case: No data so the add record is not active - activate it before processing commands against it
                    dataPresenter.RecordManager.CurrentAddRecord.IsActive = true;
                }
                dataPresenter.ExecuteCommand(DataPresenterCommands.RecordLastOverall);
                // Going to the last record and then one further lands on the add record.
                dataPresenter.ExecuteCommand(DataPresenterCommands.RecordNext);
                dataPresenter.ExecuteCommand(DataPresenterCommands.CellFirstInRecord);
                // Tabs one cell for each non-editable column wherever it sits, so the cursor
                // reaches the first editable cell only when the read-only columns come first.
                foreach (var col in _currentDefinition.ColumnDefinitions)
                {
                    if (!col.AllowEdit)
                    {
                        dataPresenter.ExecuteCommand(DataPresenterCommands.CellNextByTab);
                    }
                }
                dataPresenter.ExecuteCommand(DataPresenterCommands.StartEditMode);
            },
            o =>
            {
                return AllowAddNew;
            });

        /// <summary>
        /// Existing records are cancelled when their row is outside the editable range. For the add
        /// record, the first cell is prefilled with the next auto-increment key, if one is
        /// generated.
        /// </summary>
        public ICommand EditModeStartedCommand => new RelayCommand<EditModeStartingEventArgs>(
            args =>
            {
                if (!args.Cell.Record.IsAddRecord)
                {
                    args.Cancel = !IsRowEditable(args.Cell.Record.DataItemIndex);
                    if (args.Cancel)
                    {
                        return;
                    }
                }
                if (!AllowAddNew)
                {
                    return;
                }
                if (!(args.Source is RaDataGrid))
                {
                    return;
                }
                if (!args.Cell.Record.IsAddRecord)
                {
                    return;
                }
                // Keys come from the current grid, so the proposed key skips every key already in
                // use, including unsaved ones.
                var nextValue = GetNextValue(ContentToList().Select(r => r[0]));
                if (!string.IsNullOrEmpty(nextValue))
                {
                    args.Cell.Record.Cells[0].Value = nextValue;
                }
            },
            o =>
            {
                return AllowAddNew;
            });

        /// <summary>
        /// Returns "" for a negative index. Otherwise it takes every column except the first and
        /// last and joins the non-empty values with tabs. Example: a row "7", "A", "", "X" yields
        /// "A".
        /// </summary>
        private string GetDefaultValueFromDataSource(int index)
        {
            if (index < 0)
                return "";

            var strArray = new string[DefaultValueContent.Rows[index].ItemArray.Length - 2];
            for (int i = 1; i < DefaultValueContent.Rows[index].ItemArray.Length - 1; i++)
            {
                strArray[i - 1] = DefaultValueContent.Rows[index].ItemArray[i].ToString();
            }
            return string.Join("\t", strArray.Where(v => !string.IsNullOrEmpty(v)));
        }

        #endregion
        /// <summary>
        /// Writes the backing fields directly, so no change notification is raised; it runs at the
        /// end of the constructor.
        /// </summary>
        private void SetHelpKeyword()
        {
            _helpKeyword = _maskLogic.HelpKeyword;
            _helpfile = _maskLogic.Helpfile;
        }
    }
}
