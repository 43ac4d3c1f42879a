/*
 * Wraps a templated multi-column combo box that shows rows from a "mask" definition, loaded by
 * MaskId or MaskName through a definition service. Setting either property replaces the
 * definition; UpdateDisplayEntries then rebuilds the columns and the DisplayEntries table,
 * optionally adds a blank first row, and adds a row for a SelectedValue missing from the
 * definition's lines. CreateColumns installs a StartsWith item filter whose change handler records
 * the typed text and, in number-choice mode, auto-selects a single match and moves the hosting
 * XamDataGrid to the next cell. Keyboard, focus and drop-down handlers shape the opening
 * behaviour, and the ShowEditorWindow command opens a modal editor that edits the shared
 * definition and service.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using Infragistics;
using Infragistics.Collections;
using Infragistics.Controls.Editors;
using Infragistics.Controls.Editors.Primitives;
using Infragistics.Windows.DataPresenter;
using talrevik.business.epostfach.core.Framework.Helper;
using Selvolio.RaComfoBox.DataProvider.Model;
using Selvolio.RaComfoBox.View.Converters;
using Selvolio.RaComfoBox.View.Windows;
using Selvolio.RaComfoBox.View.Windows.ViewModel;
using Selvolio.RaComfoBox.View.XamDataGridExtension;
using Selvolio.Shared.View.Controls;
using Selvolio.Shared.View.Extensions;
using Selvolio.Central.Ui.Dialogs;
using Selvolio.Shared.ViewModel.Commands;
using System.Windows.Shapes;
using galvolin.common.ramain;

namespace Selvolio.RaComfoBox.View.Controls
{
    /// <summary>
    /// The template must contain a RaMultiColumnComboBoxEx with this part name; without it
    /// OnApplyTemplate returns early and every combo-dependent handler stays unhooked.
    /// </summary>
    [TemplatePart(Name = PartMultiColumnBox, Type = typeof(RaMultiColumnComboBoxEx))]
    public class RaComfoBoxEx : Control, INotifyPropertyChanged
    {
        #region Fields

        /// <summary>
        /// Name looked up in OnApplyTemplate to find the inner combo box inside the control
        /// template.
        /// </summary>
        internal const string PartMultiColumnBox = "PART_MultiColumnBoxEx";
        /// <summary>
        /// Key of the hidden last column; it also serves as both DisplayMemberPath and
        /// SelectedValuePath, and is the filter field when number choice is off.
        /// </summary>
        private const string DisplayMemberPathName = "DisplayMemberPath";
        /// <summary>
        /// Key of the leading number column, which is visible only when the definition enables
        /// number choice and is then the filter field.
        /// </summary>
        private const string NumberChoiceName = "NumberChoice";
        private RaComfoBoxDefinition definition;
        private IComfoBoxService service;
        private RaMultiColumnComboBoxEx comboBox;
        /// <summary>
        /// One shared converter instance that turns a colour column's cell value into the cell
        /// background brush.
        /// </summary>
        private static readonly BrushColorConverter _colorConverter = new BrushColorConverter();
        /// <summary>
        /// Created in the static constructor and bound once for the whole class, so every instance
        /// answers it without a per-instance binding.
        /// </summary>
        public static readonly RoutedCommand ShowEditorWindowCommand;
        /// <summary>
        /// Bubbling event raised only for selections made while the drop-down is open; see
        /// RaiseSelectionChanged.
        /// </summary>
        public static readonly RoutedEvent SelectedEvent = EventManager.RegisterRoutedEvent("Selected", RoutingStrategy.Bubble, typeof(System.Windows.Controls.SelectionChangedEventHandler), typeof(RaComfoBoxEx));

        private RaWindow bs;
        private DataTable displayEntries;
        private FilterMode filtermode;
        private Visibility numberChoiceActive;
        private bool firstEntryAsEmpty;
        private CustomValueEnteredActions customValueEnteredAction;
        /// <summary>
        /// Last StartsWith filter text seen by Filter_PropertyChanged; the Text setter writes it
        /// back over a new value when number choice is off.
        /// </summary>
        private string _filteredValue = string.Empty;
        #endregion

        #region Construction

        /// <summary>
        /// Runs once per type: registers the command, points the default style key at this type so
        /// the theme style for RaComfoBoxEx is applied, and attaches the command handlers at class
        /// level.
        /// </summary>
        static RaComfoBoxEx()
        {
            ShowEditorWindowCommand = new RoutedCommand("ShowEditorWindow", typeof(RaComfoBoxEx)); 

            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaComfoBoxEx), new FrameworkPropertyMetadata(typeof(RaComfoBoxEx)));
            CommandManager.RegisterClassCommandBinding(typeof(RaComfoBoxEx), 
                new CommandBinding(ShowEditorWindowCommand, OnExecuteShowEditorWindow, OnShowEditorWindowCanExecute));
        }

        private static void OnExecuteShowEditorWindow(object sender, ExecutedRoutedEventArgs e)
        {
            ((RaComfoBoxEx)sender).ShowEditorWindow();
        }

        private static void OnShowEditorWindowCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            // The instance constructor already assigns a placeholder definition, so this is true
            // from construction on unless a lookup later yields null.
            e.CanExecute = ((RaComfoBoxEx)sender).definition != null;
        }

        /// <summary>
        /// Shared timer that defers focusing the inner combo box by 50 ms after Loaded.
        /// </summary>
        DispatcherTimer _selectTimer = new DispatcherTimer();

        private void selectTimer_Tick(object sender, EventArgs e) {
            DispatcherTimer dispatcherTimer = (DispatcherTimer)sender;
            // The handler removes itself and stops the timer, so each Start runs the body once;
            // OnGotKeyboardFocus adds it again on the next start.
            dispatcherTimer.Tick -= new EventHandler(selectTimer_Tick);
            dispatcherTimer.Stop();
            bool _isChangedByMouse = (bool)dispatcherTimer.Tag;

            // Focus is handed to the inner combo box only when the outer control itself holds
            // focus at tick time.
            if (this.IsFocused)
            {
                this.comboBox.Focus();
            }
        }

        public event System.Windows.Controls.SelectionChangedEventHandler Selected
        {
            add
            {
                AddHandler(SelectedEvent, value);
            }
            remove
            {
                RemoveHandler(SelectedEvent, value);
            }
        }

        public event RoutedEventHandler SelectionChanged;

        public event RoutedEventHandler DropDownOpening;

        /// <summary>
        /// Hooked to Loaded rather than a focus event; it arms the 50 ms one-shot timer whose tick
        /// forwards focus to the inner combo box.
        /// </summary>
        private void OnGotKeyboardFocus(object sender, RoutedEventArgs e)
        {
            Console.WriteLine("OnGotKeyboardFocus RaComfoBoxEx");
            _selectTimer.Tick += new EventHandler(selectTimer_Tick);
            _selectTimer.Interval = TimeSpan.FromMilliseconds(50d);
            _selectTimer.Tag = _selectionCompleted;
            _selectTimer.Start();
        }

        public RaComfoBoxEx()
        {
            // Placeholder definition so that the command's CanExecute and the debug command have a
            // non-null definition before any mask is assigned.
            definition = new RaComfoBoxDefinition {DefaultValue = "Keine Maske gefunden"};
          service = new RaComfoBoxDefinitionService();
            // _selectedIndex already starts at -1, so this call returns at the setter's equality
            // check.
            SelectedIndex = -1;
            Loaded += OnGotKeyboardFocus;
        }
        #endregion

        #region Region Properties
        
        #region Region public RaWindow RaWindow

        /// <summary>
        /// Parent window found in OnApplyTemplate; it becomes the owner of the modal editor window.
        /// </summary>
        private RaWindow RaWindow
        {
            get { return bs; }
            set
            {
                if (Equals(bs, value)) return;
                bs = value;
                OnPropertyChanged("RaWindow");
            }
        }

        #endregion
        
        #region Region public DataTable DisplayEntries

        /// <summary>
        /// Table produced by the definition; the private setter runs only from
        /// UpdateDisplayEntries, and the table may gain extra rows after assignment.
        /// </summary>
        public DataTable DisplayEntries
        {
            get { return displayEntries; }

            private set
            {
                if (Equals(displayEntries, value)) return;
                displayEntries = value;
                OnPropertyChanged("DisplayEntries");
                // Datensymbol
                DoPropertyChanged("DisplayEntries");
            }
        }

        #endregion

        #region Region public FilterMode Filtermode

        /// <summary>
        /// Set to FilterOnAllColumns on every UpdateDisplayEntries; the inner box's own FilterMode
        /// is set separately in CreateColumns.
        /// </summary>
        public FilterMode Filtermode
        {
            get
            {
                return filtermode;
            }
            private set
            {
                if (filtermode == value) return;
                filtermode = value;
                OnPropertyChanged("Filtermode");
                // Datensymbol
                DoPropertyChanged("Filtermode");
            }
        }

        #endregion

        #region Region public Visibility NumberChoiceActive

        /// <summary>
        /// Collapsed unless the definition enables number choice; CreateColumns reads it for the
        /// number column's visibility and to pick the filter field.
        /// </summary>
        public Visibility NumberChoiceActive
        {
            get { return numberChoiceActive; }
            set
            {
                if (numberChoiceActive == value) return;
                numberChoiceActive = value;
                // ShowDebugInfoCmd returns a new command on each read, so raising its name makes
                // bindings fetch a command that reflects the current state.
                OnPropertyChanged("ShowDebugInfoCmd");
                OnPropertyChanged("NumberChoiceActive");
                // Datensymbol
                DoPropertyChanged("NumberChoiceActive");
            }
        }

        #endregion

        #region Region public bool FirstEntryAsEmpty

        /// <summary>
        /// Backing property for the blank first row added in UpdateDisplayEntries; SelectedIndex
        /// shifts indices by one while it is true.
        /// </summary>
        public static readonly DependencyProperty FirstEntryAsEmptyProperty = DependencyProperty.Register("FirstEntryAsEmpty", typeof(bool), typeof(RaComfoBoxEx), new PropertyMetadata(false));

        public bool FirstEntryAsEmpty
        {
            get
            {
                return (bool)GetValue(FirstEntryAsEmptyProperty); 
            }
            set
            {
                if (firstEntryAsEmpty == value) return;
                SetValue(FirstEntryAsEmptyProperty, value); 
                OnPropertyChanged("FirstEntryAsEmpty");
            }
        }

        #endregion

        #region Region public CustomValueEnteredActions CustomValueEnteredAction

        public CustomValueEnteredActions CustomValueEnteredAction
        {
            get { return customValueEnteredAction; }
            set
            {
                if (customValueEnteredAction == value) return;
                customValueEnteredAction = value;
                OnPropertyChanged("CustomValueEnteredAction");
                // Datensymbol
                DoPropertyChanged("CustomValueEnteredAction");
            }
        }

        #endregion

        #region Region public string Text

        /// <summary>
        /// Reads and writes go straight to the inner combo box; before the template is applied the
        /// getter yields an empty string and the setter only raises the change notification.
        /// </summary>
        public string Text
        {
            get
            {
                return comboBox != null ? comboBox.Text : "";
            }
            set
            {
                if (string.Equals(Text, value, StringComparison.Ordinal))
                    return;

                if (comboBox != null)
                {
                    comboBox.Text = value;

                    // With number choice off, a non-empty stored filter text wins over a different
                    // incoming value: after typing "Rech" the filter holds "Rech", so assigning
                    // "Rechnung" leaves the box showing "Rech".
                    if(NumberChoiceActive == Visibility.Collapsed && _filteredValue != value && !string.IsNullOrEmpty(_filteredValue))
                    {
                        comboBox.Text = _filteredValue;
                    }

                    // Datensymbol
                    DoPropertyChanged("Text");
                }
                OnPropertyChanged("Text");
            }
        }

        #endregion
        
        #region Region public Visibility SelectedItemsResetButtonVisibility

        /// <summary>
        /// Also forwarded to the inner combo box by the change callback and once more in
        /// OnApplyTemplate.
        /// </summary>
        public Visibility SelectedItemsResetButtonVisibility
        {
            get { return (Visibility)GetValue(SelectedItemsResetButtonVisibilityProperty); }
            set
            {
                if (SelectedItemsResetButtonVisibility == value)
                    return; 
                SetValue(SelectedItemsResetButtonVisibilityProperty, value); 
                OnPropertyChanged("SelectedItemsResetButtonVisibility"); 
            }
        }

        public static readonly DependencyProperty SelectedItemsResetButtonVisibilityProperty =
            DependencyProperty.Register("SelectedItemsResetButtonVisibility", typeof(Visibility), typeof(RaComfoBoxEx), new PropertyMetadata(Visibility.Visible, SelectedItemsResetButtonVisibilityChanged));

        /// <summary>
        /// Before the template is applied the inner box is null, so nothing is forwarded here;
        /// OnApplyTemplate copies the value over later.
        /// </summary>
        private static void SelectedItemsResetButtonVisibilityChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var box = d as RaComfoBoxEx;
            if (box.comboBox == null)
                return;
            box.comboBox.SelectedItemsResetButtonVisibility = box.SelectedItemsResetButtonVisibility;
        }

        #endregion

        #region Region public DataRowView SelectedItem

        /// <summary>
        /// Set from outside; the setter also refreshes ShowDebugInfoCmd, whose message includes
        /// fields of this row for mask 119.
        /// </summary>
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(DataRowView), typeof(RaComfoBoxEx), new PropertyMetadata());

        public DataRowView SelectedItem
        {
            get { return (DataRowView)GetValue(SelectedItemProperty); }
            set
            {
                if (Equals(SelectedItem, value)) return;
                SetValue(SelectedItemProperty, value);
                OnPropertyChanged("ShowDebugInfoCmd");
                OnPropertyChanged("SelectedItem");
            }
        }

        #endregion
        
        #region Region public object SelectedValue

        /// <summary>
        /// The dependency property is typed string, so the getter casts to string and values put
        /// through this object setter must be strings.
        /// </summary>
        public static readonly DependencyProperty SelectedValueProperty = DependencyProperty.Register("SelectedValue", typeof(string), typeof(RaComfoBoxEx), new PropertyMetadata(""));

        public object SelectedValue
        {
            get
            {
                return (string) GetValue(SelectedValueProperty);
            }

            set
            {
                if (Equals(SelectedValue, value)) return;
                SetValue(SelectedValueProperty, value);
                OnPropertyChanged("SelectedValue");
            }
        }

        #endregion

        #region Region public int SelectedIndex

        private int _selectedIndex = -1;
        /// <summary>
        /// Plain field with notification, not a dependency property; the index counts rows of
        /// DisplayEntries, including any artificial rows.
        /// </summary>
        public int SelectedIndex
        {
            get { return _selectedIndex; }
            set
            {
                if (_selectedIndex == value)
                    return;

                // Compensates for the blank row inserted at position 0: with FirstEntryAsEmpty,
                // setting 2 stores 3, which addresses the same data row as 2 without the blank
                // row.
                if (FirstEntryAsEmpty)
                    value++;

                // Indices past the table end become -1: with 4 rows, a shifted value of 4 gives
                // -1. Before the table exists any value is stored unchecked.
                if (displayEntries != null)
                {
                    if (value >= displayEntries.Rows.Count)
                    {
                        _selectedIndex = -1;
                        OnPropertyChanged("SelectedIndex");
                    }
                    else
                    {
                        _selectedIndex = value;
                        OnPropertyChanged("SelectedIndex");
                    }
                }
                else
                {
                    _selectedIndex = value;
                    OnPropertyChanged("SelectedIndex");
                }

                // Datensymbol
                DoPropertyChanged("SelectedIndex");
            }
        }

        #endregion

        #region Region public string MaskName

        /// <summary>
        /// Changing the name triggers a definition lookup by name through the factory; an empty
        /// name loads nothing and keeps the current definition.
        /// </summary>
        public static readonly DependencyProperty MaskNameProperty = DependencyProperty.Register("MaskName", typeof(string), typeof(RaComfoBoxEx), new PropertyMetadata("", OnMaskNamePropertyChanged));

        public string MaskName
        {
            get { return (string) GetValue(MaskNameProperty);}
            set
            {
                if (string.Equals(MaskName, value, System.StringComparison.Ordinal)) return;
                SetValue(MaskNameProperty, value);
                // The change callback has already refreshed via SetValue, so a value set through
                // this setter looks the definition up a second time.
                OnMaskNameChanged();
                OnPropertyChanged("MaskName");
            }
        }

        static void OnMaskNamePropertyChanged(DependencyObject d,
    DependencyPropertyChangedEventArgs e)
        {
            RaComfoBoxEx RaComfoBoxEx = (RaComfoBoxEx)d;
            RaComfoBoxEx.OnMaskNameChanged();
        }
           
        /// <summary>
        /// Called both from the dependency property callback and from the CLR setter.
        /// </summary>
        private void OnMaskNameChanged()
        {
            if(!string.IsNullOrEmpty(MaskName))
                RefreshDefinition(MaskName);
        }

        #endregion

        #region Region public int MaskId

        /// <summary>
        /// Only positive ids trigger a lookup, so 0 (the default) or negative values keep the
        /// current definition.
        /// </summary>
        public static readonly DependencyProperty MaskIdProperty = DependencyProperty.Register("MaskId", typeof(int), typeof(RaComfoBoxEx), new PropertyMetadata(0, OnMaskIdPropertyChanged));

        public int MaskId
        {
            get { return (int) GetValue(MaskIdProperty);}
            set
            {
                if (MaskId == value) return;
                SetValue(MaskIdProperty, value);
                OnMaskIdChanged();
                OnPropertyChanged("MaskId");
            }
        }

        static void OnMaskIdPropertyChanged(DependencyObject d,
    DependencyPropertyChangedEventArgs e)
        {
            RaComfoBoxEx RaComfoBoxEx = (RaComfoBoxEx)d;
            RaComfoBoxEx.OnMaskIdChanged();
        }

        private void OnMaskIdChanged()
        {
            if(MaskId > 0)
                RefreshDefinition(MaskId);
        }
        #endregion

        #region Region public ICommand ShowDebugInfoCmd

        /// <summary>
        /// A new RelayCommand is built on each read; it can execute whenever a definition is
        /// present.
        /// </summary>
        public ICommand ShowDebugInfoCmd
        {
            get
            {
                return new RelayCommand(() =>
                {
                    // Reports whether the mask file exists below the platform data path, so the
                    // message shows which source the definition could have come from.
                    bool fileExists = System.IO.File.Exists(System.IO.Path.Combine(
                        RARuntime.Instance.RAPlatz.sDatPath, @"mas\masken.dat"));

                    string addMe = string.Empty;
                    if (SelectedItem != null)
                    {
                        int anz = SelectedItem.Row.ItemArray.Count();
                        // Column 2 and column 1 of the selected row are read only when the row has
                        // at least three values; the result appears in the message only for mask
                        // 119.
                        if (anz >= 3)
                        {
                            string e = SelectedItem.Row.ItemArray[2]?.ToString();
                            string d = SelectedItem.Row.ItemArray[1]?.ToString();
                            addMe = "E-Efach: "+e+", Verzeichnis: "+d;
                        }
                        
                    }
                    var debug = "Maske=" +definition.SourceInfo + " (" + definition.Name + ")" + Environment.NewLine
                                + "ID=" + definition.Id + "; Bearbeitung=" + definition.AllowEdit + "; Ziffernwahl=" + (NumberChoiceActive == Visibility.Visible) + Environment.NewLine
                                + "Cols=" + definition.ColumnDefinitions.Count + Environment.NewLine
                                + (fileExists ? "masken.dat vorhanden" : "masken.dat nicht vorhanden") +Environment.NewLine
                                + RARuntime.Instance.RAPlatz.sDatPath+Environment.NewLine
                                + "Count " + definition.Rows.Count +
                                ((definition.Id == 119)?Environment.NewLine + addMe : "");

                    // Sets a shared width before showing the message dialog so the multi-line text
                    // has room.
                    SharedProperties.Width = 600;
                    MessageDialog.Show(debug);
                }, () => definition != null);
            }
        }
        #endregion

        #region Region public Thickness DropDownGridBorderThickness

        public static readonly DependencyProperty DropDownGridBorderThicknessProperty =
            DependencyProperty.Register("DropDownGridBorderThickness", typeof (Thickness), typeof (RaComfoBoxEx), new PropertyMetadata(new Thickness(0, 0, 0, 0)));

        public Thickness DropDownGridBorderThickness
        {
            get { return (Thickness) GetValue(DropDownGridBorderThicknessProperty); }
            set
            {
                if(DropDownGridBorderThickness.Equals(value)) return;
                SetValue(DropDownGridBorderThicknessProperty, value);
                OnPropertyChanged("DropDownGridBorderThickness");
            }
        }

        #endregion
        
        #region Region public double MinDropDownWidth

        public static readonly DependencyProperty MinDropDownWidthProperty =
          DependencyProperty.Register("MinDropDownWidth", typeof(double), typeof(RaComfoBoxEx),
              new PropertyMetadata(DefaultMinDropDownWidth));

        const double DefaultMinDropDownWidth = 30d;

        public double MinDropDownWidth
        {
            get { return (double)GetValue(MinDropDownWidthProperty); }
            set
            {
                if (MinDropDownWidth == value)
                    return;
                SetValue(MinDropDownWidthProperty, value);
                OnPropertyChanged("MinDropDownWidth");
            }
        }

        #endregion

        #region Region public double MinDropDownHeight

        public static readonly DependencyProperty MinDropDownHeightProperty =
          DependencyProperty.Register("MinDropDownHeight", typeof(double), typeof(RaComfoBoxEx),
              new PropertyMetadata(DefaultMinDropDownHeight));

        const double DefaultMinDropDownHeight = 30d;

        public double MinDropDownHeight
        {
            get { return (double)GetValue(MinDropDownHeightProperty); }
            set
            {
                if (MinDropDownHeight == value)
                    return;
                SetValue(MinDropDownHeightProperty, value);
                OnPropertyChanged("MinDropDownHeight");
            }
        }

        #endregion

        #endregion
        /// <summary>
        /// The hosting grid when this control's DataContext is a XamDataGrid, otherwise null.
        /// </summary>
        XamDataGrid Grid
        {
            get { return DataContext as XamDataGrid; }
        }
        private void OnGotFocus(object sender, RoutedEventArgs routedEventArgs)
        {
            DropDownByFocus();
        }

        /// <summary>
        /// Opens the drop-down on focus only when the definition asks for it, the template is
        /// applied and the list is closed.
        /// </summary>
        private void DropDownByFocus()
        {
            try
            {
                if(!definition.DropDownByFocus)
                    return;
                if(comboBox == null)
                    return;
                if(comboBox.IsDropDownOpen)
                    return;
                // Opening is queued on the dispatcher instead of done inline, so it runs after the
                // current focus event has finished.
                this.Dispatcher.BeginInvoke(new Action(()=> { comboBox.IsDropDownOpen = true;}));
            }
            catch (Exception)
            {
            }
        }

        #region Methods
        
        #region Steuerelementseitige Methoden
        /// <summary>
        /// Wires the inner combo box after the template is applied; handlers are attached here, so
        /// nothing reacts to the inner box before this point.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Parent window used as owner of the editor dialog; it is null if the control is not
            // inside a RaWindow.
            RaWindow = this.GetParent<RaWindow>();
            comboBox = this.GetTemplateChild(PartMultiColumnBox) as RaMultiColumnComboBoxEx;

            if (comboBox == null)
                return;
            
            // Copies the settings that the dependency property callbacks could not forward while
            // the inner box was null.
            comboBox.SelectedItemsResetButtonVisibility = SelectedItemsResetButtonVisibility;
            comboBox.CustomValueEnteredAction = CustomValueEnteredAction;
            comboBox.SelectionChanged += RaiseSelectionChanged;
            comboBox.DropDownOpening += _comboBox_DropDownOpening;
            comboBox.DropDownOpened += ComboBox_DropDownOpened;
            comboBox.Loaded += ComboBoxOnLoaded;
            comboBox.Unloaded -= ComboBoxOnLoaded;
            GotFocus += OnGotFocus;
            // Builds the table now that a template exists; the table and columns are also rebuilt
            // whenever the mask changes.
            UpdateDisplayEntries();
            // Runs even when UpdateDisplayEntries returned early because the control was not yet
            // initialized, so the box always gets its columns once the template is applied.
            CreateColumns(comboBox);
        }

        /// <summary>
        /// Hooks the key handling of the text box inside the inner combo box, which exists only
        /// after the combo has loaded its own template.
        /// </summary>
        private void ComboBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            try
            {
                if (comboBox == null)
                    return;

                var tb = Infragistics.Windows.Utilities.GetDescendantFromType(comboBox, typeof(SpecializedTextBox), true) as SpecializedTextBox;
                
                if(tb == null)
                    return;

                // A Space typed into a closed box opens the list instead of inserting a space.
                tb.PreviewKeyDown += (tbSender, args) => IgnoreKeyIfComboboxIsClosed(args, Key.Space);
            }
            catch (Exception ex)
            {
            }
        }
        #region Region private void IgnoreKeyIfComboboxIsClosed(KeyEventArgs args, Key ignoredKey)

        /// <summary>
        /// Marks the key as handled only while the list is closed, so the same key still works
        /// normally once the list is open.
        /// </summary>
        private void IgnoreKeyIfComboboxIsClosed(KeyEventArgs args, Key ignoredKey)
        {
            if (!comboBox.IsDropDownOpen && args.Key == ignoredKey)
            {
                args.Handled = true;

                if (ignoredKey == Key.Space)
                    comboBox.IsDropDownOpen = true;
            }
        }

        #endregion

        /// <summary>
        /// Cancels opening when the control is disabled; otherwise sizes the list to show at most
        /// 10 rows (11 with the blank first row), using the inner box's own height as the row
        /// height.
        /// </summary>
        private void _comboBox_DropDownOpening(object sender, CancelEventArgs e)
        {
            e.Cancel = !IsEnabled;
            if (!e.Cancel)
            {
               
                var obj = sender as RaMultiColumnComboBoxEx;
                if (obj == null) return;

                var maxRowCount = 10;
                if (FirstEntryAsEmpty)
                    ++maxRowCount;

                // Counts every row in the underlying table, not only the rows left after
                // filtering; ItemsSource has to be a DataView for this cast.
                var rows = ((DataView)obj.ItemsSource).Table.Rows.Count;
                if (rows <= maxRowCount)
                {
                    // With a row height of 22 and 4 rows the minimum height is 88; with 30 rows it
                    // stays at 10 × 22 = 220, or 242 with the blank row.
                    obj.MinDropDownHeight = rows * obj.ActualHeight;
                    return;
                }
                obj.MinDropDownHeight = maxRowCount * obj.ActualHeight;
            }
        }

        /// <summary>
        /// Adjusts the height again after opening from the item count, which can be smaller than
        /// the table count used while opening.
        /// </summary>
        private void ComboBox_DropDownOpened(object sender, EventArgs e)
        {
            var obj = sender as RaMultiColumnComboBoxEx;
            if (obj == null)
                return;

            // No items collapses the minimum height to 0; more than 10 items keeps the value set
            // while opening.
            if (obj.Items.Count == 0)
            {
                obj.MinDropDownHeight = 0;
                return;
            }
            if (obj.Items.Count <= 10)
            {
                obj.MinDropDownHeight = obj.Items.Count * obj.ActualHeight;
            }
        }

        /// <summary>
        /// Raises DropDownOpening for subscribers and then cancels the opening if the control is
        /// disabled.
        /// </summary>
        private void RaiseDropDownOpening(object o, CancelEventArgs e)
        {
            var handler = DropDownOpening;
            if (handler != null) handler(this, new RoutedEventArgs());
            e.Cancel = !this.IsEnabled;
        }

        /// <summary>
        /// Runs for every cell control as it loads, via the EventSetter in CreateColumns; any
        /// exception is swallowed so a failing cell does not break the drop-down.
        /// </summary>
        private void ComboCellControl_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                // For mask 119 the row's first visible cell is checked: index 1 when the number
                // column is shown, else index 0.
                if (MaskId == 119)
                { 
                    var stack = Infragistics.Windows.Utilities.GetAncestorFromType(sender as ComboCellControl, typeof(ComboCellsPanel), true) as ComboCellsPanel;
                    if (stack == null)
                        return;

                    var textBlock =
                        Infragistics.Windows.Utilities.GetDescendantFromType(NumberChoiceActive == Visibility.Visible ? stack.Children[1] : stack.Children[0],
                            typeof(TextBlock), true) as TextBlock;

                    if (textBlock != null)
                    {
                        var aktuellefuerRaComfoBox = textBlock.Text;
                        // The pattern also matches an empty text, so an empty cell is treated as a
                        // number and checked against the user's rights.
                        var istNummer = Regex.IsMatch(aktuellefuerRaComfoBox, @"^[0-9]*$");
                        bool hatZugriff = istNummer && CEPFUserAccessRights.TheCurrentUser.hasRightTo(aktuellefuerRaComfoBox);
                        // A numeric entry the current user has no right to keeps its place but has
                        // every cell in its row greyed.
                        if (istNummer && !hatZugriff)
                        {
                            foreach (ComboCellControl item in stack.Children)
                            {
                                item.Background = new SolidColorBrush(Colors.LightGray);
                                item.Foreground = new SolidColorBrush(Colors.Gray);
                            }
                        }
                    }
                }

                // The remaining steps apply only to colour cells: hiding the focus rectangle and
                // the selection rectangle leaves the colour swatch unobscured.
                var box = sender as ComboCellControl;
                if (box == null || box.ContentProvider.GetType() != typeof (ImageComboColumnContentProvider))
                    return;

                var rectangle = Infragistics.Windows.Utilities.GetDescendantFromName(box, @"FocusVisualElement") as Rectangle;
                if (rectangle != null)
                    rectangle.Opacity = 0;
                var imgBox = Infragistics.Windows.Utilities.GetDescendantFromName(box, @"selectedRectangle") as Rectangle;
                if (imgBox != null)
                    imgBox.Visibility = System.Windows.Visibility.Hidden;
            }
            catch (Exception exception)
            {

            }
        }

        /// <summary>
        /// Rebuilds every column of the inner box from the current definition: number column first,
        /// then the visible user columns, then the hidden display column, and finally the item
        /// filter.
        /// </summary>
        private void CreateColumns(RaMultiColumnComboBoxEx box)
        {
            if (definition == null)
                return;
            if (box == null)
                return;

            Style style = null;
            try
            {
                // FindResource throws when the key is missing; the catch leaves style null, so
                // cells then fall back to a style with no base.
                style = this.FindResource(@"StyleDefaultComboCellControlEx") as Style;
            }
            catch { }

            // Cells inherit the outer control's font settings so the drop-down matches the
            // control's own text.
            var cellStyle = new Style(typeof(ComboCellControl), style);
            cellStyle.Setters.Add(new Setter(Control.FontFamilyProperty, FontFamily));
            cellStyle.Setters.Add(new Setter(Control.FontSizeProperty, FontSize));
            cellStyle.Setters.Add(new Setter(Control.FontStretchProperty, FontStretch));
            cellStyle.Setters.Add(new Setter(Control.FontStyleProperty, FontStyle));
            cellStyle.Setters.Add(new Setter(Control.FontWeightProperty, FontWeight));

            // Every cell created with this style runs ComboCellControl_Loaded when it loads.
            cellStyle.Setters.Add(new EventSetter(FrameworkElement.LoadedEvent,
                new RoutedEventHandler(ComboCellControl_Loaded)));

            // Clear columns
            box.Columns.Clear();

            // Add Number column
            box.Columns.Add(new TextComboColumn
            {
                Key = NumberChoiceName,
                Visibility = NumberChoiceActive,
                CellStyle = cellStyle,
                Width = ComboColumnWidth.SizeToCells
            });

            // Add user defined columns
            foreach (var def in definition.ColumnDefinitions)
            {
                // Skip if column is invisible 
                if (!def.Visible)
                    continue;

                ComboColumn column;

                // Colour columns are keyed by Caption while text columns are keyed by Name, so the
                // table's column names have to match whichever of the two applies.
                if (def.DataType == RaComfoBoxColumnDataType.Color)
                {
                    var imageComboBoxColumn = new ImageComboColumn { Key = def.Caption };
                    column = imageComboBoxColumn;
                    // The cell background is bound to the colour value in the row and converted
                    // into a brush.
                    var binding = new Binding(def.Caption) { Converter = _colorConverter};
                    var imageCellStyle = new Style(typeof(ComboCellControl)) { BasedOn = cellStyle };
                    imageCellStyle.Setters.Add(new Setter(BackgroundProperty, binding));
                    imageCellStyle.Setters.Add(new Setter(PaddingProperty, new Thickness(0)));
                    var relativeSource = new RelativeSource() { Mode = RelativeSourceMode.Self };
                    // Binding the width to the cell's own ActualHeight makes each colour cell
                    // square.
                    var widthBinding = new Binding("ActualHeight") { RelativeSource = relativeSource };
                    imageCellStyle.Setters.Add(new Setter(WidthProperty, widthBinding));
                    column.CellStyle = imageCellStyle;
                }
                else
                {
                    var textBoxColumn = new TextComboColumn { Key = def.Name };
                    column = textBoxColumn;
                    column.CellStyle = cellStyle;
                }

                box.Columns.Add(column);
            }

            // The last non-colour column takes the remaining width; if no text columns are visible
            // this is the number column.
            var column1 = box.Columns.LastOrDefault(x => !(x is ImageComboColumn));

            if (column1 != null)
            {
                column1.Width = ComboColumnWidth.Star;
                column1.MinimumWidth = 30;
            }

            // Add invisible display column
            box.Columns.Add(new TextComboColumn
                {
                    Key = DisplayMemberPathName,
                    Visibility = Visibility.Hidden
                });

            // Display text and selected value both come from the hidden column, so SelectedValue
            // equals the text shown for the row.
            box.SelectedValuePath = box.DisplayMemberPath = DisplayMemberPathName;
            
                var comparison = new ComparisonCondition
                {
                    Operator = ComparisonOperator.StartsWith
                };
           
            // Create filter 
            if (NumberChoiceActive != Visibility.Visible)
                box.FilterMode = FilterMode.FilterOnPrimaryColumnOnly;
            // Typing filters by StartsWith on the number column when number choice is on,
            // otherwise on the display text only.
            var itemFilter = new ComboItemFilter { FieldName = NumberChoiceActive == Visibility.Visible ? NumberChoiceName : DisplayMemberPathName };
            itemFilter.Conditions.Add(comparison);
            itemFilter.PropertyChanged += Filter_PropertyChanged;

            // Add the filter
            box.ItemFilters.Clear();
            box.ItemFilters.Add(itemFilter);

            // Listen to the KeyDown event
            box.KeyDown += Box_KeyDown;
        }

        /// <summary>
        /// Clears a non-numeric text when a digit is typed in number-choice mode for mask 17, so
        /// the digit starts a fresh number; every key press closes the drop-down.
        /// </summary>
        private void Box_KeyDown(object sender, KeyEventArgs e)
        {
            // The key is converted to a Win32 virtual-key code so the ranges in IsNumericInput
            // apply.
            if (IsNumericInput(KeyInterop.VirtualKeyFromKey(e.Key)) 
                && NumberChoiceActive == Visibility.Visible && MaskId == 17)
            {
                var cb = sender as RaMultiColumnComboBoxEx;

                var startsWithNumberRegex = new Regex(@"^[0-9]");
                if (cb != null && !startsWithNumberRegex.IsMatch(cb.Text))
                {
                    cb.Text = string.Empty;
                }
            }
            comboBox.IsDropDownOpen = false;
        }

        /// <summary>
        /// Virtual-key codes 48 to 57 are the top-row digits and 96 to 105 are the numeric keypad
        /// digits.
        /// </summary>
        private bool IsNumericInput(int keyValue)
        {
            // KeyDown with key '0' - '9'
            if (keyValue >= 48 && keyValue <= 57)
            {
                return true;
            }

            // KeyDown with key 'NumPad0' - 'Key.NumPad9'
            if (keyValue >= 96 && keyValue <= 105)
            {
                return true;
            }

            // otherwise
            return false;
        }

        /// <summary>
        /// Handles the PropertyChanged event of the Filter control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.ComponentModel.PropertyChangedEventArgs"/> instance containing the event data.</param>
        private void Filter_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Records the filter text for the Text setter, then in number-choice mode completes
            // the entry once typed digits leave exactly one match: typing "12" with one row whose
            // number starts with "12" selects it and moves the grid on.
            Regex regex = new Regex(@"^\d+");

            var filter = sender as ComboItemFilter;
            if (filter == null) return;

            // Only the first condition is read; CreateColumns adds exactly one.
            var condition = sender is ComboItemFilter && ((ComboItemFilter)sender).Conditions.Any() ? ((ComboItemFilter)sender).Conditions.FirstOrDefault() : null;
            string value = string.Empty;
            if (condition is ComparisonCondition && (condition as ComparisonCondition).FilterValue is string)
            {
                 value  = (condition as ComparisonCondition).FilterValue as string;
                 // Stored before any of the checks below, so the Text setter sees the typed text
                 // in both modes.
                 _filteredValue = value;
            }

            // Continues only for a change to the filter's conditions on the number column, with a
            // non-empty value that begins with digits.
            if (NumberChoiceActive != Visibility.Visible || !(filter.FieldName == NumberChoiceName) || e.PropertyName != "ConditionsItemChanged" || string.IsNullOrEmpty(value) || !regex.IsMatch(value))
                return;

            if (comboBox == null)
                return;

            // Auto-selection happens only when the filter leaves a single item.
            if (comboBox.Items == null || comboBox.Items.Count != 1)
                return;

            comboBox.Items[0].IsSelected = true;
            // Grid navigation runs only when the DataContext is exactly a XamDataGrid, the case
            // where the control is used as a grid cell editor.
            if (DataContext == null || DataContext.GetType() != typeof(XamDataGrid))
                return;

            var dataGrid = DataContext as XamDataGrid;
            if(dataGrid == null)
                return;

            // Commits the cell edit first, then tabs to the next cell so the selected value is
            // kept.
            dataGrid.ExecuteCommand(DataPresenterCommands.EndEditModeAndAcceptChanges);
            dataGrid.ExecuteCommand(DataPresenterCommands.CellNextByTab);
        }

        /// <summary>
        /// Always forwards the plain SelectionChanged event; the bubbling Selected event follows
        /// only when the list is open and an item was added, so changes made while the list is
        /// closed raise only the plain event.
        /// </summary>
        private void RaiseSelectionChanged(object o, Infragistics.Controls.Editors.SelectionChangedEventArgs e)
        {
            var handler = SelectionChanged;
            if (handler != null) handler(this, new RoutedEventArgs());

            var combo = o as RaMultiColumnComboBoxEx;
            if (combo != null)
            {
                if (!combo.IsDropDownOpen)
                    return;
                if (e.AddedItems.Count <= 0)
                    return;
                var args = new System.Windows.Controls.SelectionChangedEventArgs(SelectedEvent, e.RemovedItems, e.AddedItems);
                RaiseEvent(args);
            }
        }
        #endregion
        #region update Maske

        /// <summary>
        /// The factory picks the service for this id; the definition lookup and the table rebuild
        /// then use that service.
        /// </summary>
        private void RefreshDefinition(int maskId)
        {
            service =
     RaComfoBoxDefinitionServiceFactory.Create(maskId);
            definition = service.GetDefinitionById(maskId);
            UpdateDisplayEntries();
        }

        /// <summary>
        /// Name lookups get their service from the factory with -1 instead of an id.
        /// </summary>
        private void RefreshDefinition(string maskName)
        {
            service = RaComfoBoxDefinitionServiceFactory.Create(-1);
            definition = service.GetDefinitionByName(maskName);
            UpdateDisplayEntries();
        }
        #endregion

        /// <summary>
        /// Needs a definition and an initialized control; otherwise it returns, and OnApplyTemplate
        /// builds the columns later.
        /// </summary>
        private void UpdateDisplayEntries()
        {
            if (definition == null)
                return;

            if (!IsInitialized)
                return;

            // Must be set before CreateColumns, which reads it for the number column's visibility
            // and the filter field.
            NumberChoiceActive = definition.NumberChoice ? Visibility.Visible : Visibility.Collapsed;
            Filtermode = FilterMode.FilterOnAllColumns;

            CreateColumns(comboBox);
            int indexToCompatibility;
            // The out value is a row index to preselect; -1 means none.
            DisplayEntries = definition.CreateContent(out indexToCompatibility);
            // The blank first row gets "0" in the number column when number choice is on and empty
            // strings elsewhere, then goes in at index 0, which is why SelectedIndex adds one.
            if (FirstEntryAsEmpty && DisplayEntries != null && DisplayEntries.Columns.Count > 0)
            {
                var artificialEntryColumnStart = 0;
                var artificialEntry = DisplayEntries.NewRow();
                var artificialValues = new object[artificialEntry.ItemArray.Length];
                if (NumberChoiceActive == Visibility.Visible && artificialValues.Length > 0)
                {
                    // Create number as first entry
                    artificialValues[0] = @"0";
                    artificialEntryColumnStart = 1;
                }
                for (int i = artificialEntryColumnStart; i <= artificialEntry.ItemArray.Length - 1; i++)
                {
                    // Create empty entries
                    artificialValues[i] = string.Empty;
                }
                // Insert artificial entry
                artificialEntry.ItemArray = artificialValues;
                DisplayEntries.Rows.InsertAt(artificialEntry, 0);
            }

            // Prüfen, ob der alte Wert noch gültig ist...
            if (NumberChoiceActive == Visibility.Collapsed && DisplayEntries != null && DisplayEntries.Columns.Count > 0 && !string.IsNullOrEmpty((string)SelectedValue) &&
                !definition.Lines.ToList().Any(r => r.Equals((string)SelectedValue, StringComparison.OrdinalIgnoreCase)))
            {
                // Kommt z.B. beim Zugferd-Format vor, da man ja benutzereigene Textbefehle antippen kann....
                var artificialEntry = DisplayEntries.NewRow();
                var artificialValues = new object[artificialEntry.ItemArray.Length];
                // The first column takes the next row index: with 5 rows it gets 5. The other
                // columns repeat SelectedValue, cut to the second column's MaxLength, so with
                // MaxLength 10 "ABCDEFGHIJKL" becomes "ABCDEFGHIJ".
                artificialValues[0] = DisplayEntries.Rows.Count;
                for (int i = 1; i < artificialEntry.ItemArray.Length; i++)
                {
                    var text = (string) SelectedValue;
                    if (DisplayEntries.Columns.Count >= 2)
                    {
                        text = text.Length <= DisplayEntries.Columns[1].MaxLength
                            ? text
                            : text.Substring(0, DisplayEntries.Columns[1].MaxLength);
                    }

                    artificialValues[i] = text;
                }

                DisplayEntries.Rows.Add(artificialValues);
                // Selects the row just appended so the retained value stays selected after the
                // rebuild.
                SelectedIndex = DisplayEntries.Rows.Count - 1;
            }

            // The definition's preselected index applies only when no value is selected yet.
            if (indexToCompatibility > -1)
            {
                if (SelectedValue == null || string.IsNullOrEmpty(SelectedValue.ToString()))
                {
                    SelectedIndex = indexToCompatibility;
                }
            }
        }

        /// <summary>
        /// Raised after the editor dialog is confirmed and the table rebuilt.
        /// </summary>
        public event EventHandler DataChanged;
        private bool _selectionCompleted;

        /// <summary>
        /// Opens a modal editor over the current definition and service, owned by the parent window
        /// and centred on it.
        /// </summary>
        private void ShowEditorWindow()
        {
            var window = new RaComfoBoxEditorWindow();
            var model = new RaComfoBoxEditorWindowViewModel(definition, service);

            window.DataContext = model;
            window.Owner = RaWindow;
            window.WindowStartupLocation = WindowStartupLocation.CenterOwner;

            var dialogResult = window.ShowDialog(RaWindow);

            // Changes were applied ? so update
            if (dialogResult.HasValue && dialogResult.Value)
            {
                // The edited definition is the same object the control holds, so rebuilding the
                // entries picks up the changes.
                UpdateDisplayEntries();

                if (DataChanged != null)
                {
                    DataChanged(this, new RoutedEventArgs());
                }
            }
        }

        /// <summary>
        /// Raises the same PropertyChanged event as OnPropertyChanged, so setters that call both
        /// notify listeners twice under the same name.
        /// </summary>
        private void DoPropertyChanged(string name)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
        }
        #endregion
        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Marked to be stepped over in the debugger.
        /// </summary>
        [DebuggerStepThrough]
        public virtual void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            if (handler != null) handler(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion
    }
}
