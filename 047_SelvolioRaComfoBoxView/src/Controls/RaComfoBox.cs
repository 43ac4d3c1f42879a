/*
 * Wraps a multi-column combo box supplied by the template and fills it from a mask definition
 * loaded by MaskId or MaskName. Setting either property asks a service factory for a service and
 * fetches the definition. It then runs UpdateDisplayEntries, which sets the number-choice flag,
 * rebuilds the combo's columns and filter, and publishes the rows and the initial index as
 * DisplayEntries and SelectedIndex. OnApplyTemplate finds the inner combo, copies settings into it
 * and builds the columns as well, so a definition loaded before the template exists is still
 * shown. The definition and service fields are shared by the column builder, the debug command and
 * the editor dialog, and a positive result from that dialog triggers a rebuild.
 */
namespace Selvolio.RaComfoBox.View.Controls {
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Linq;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Input;
    using Infragistics;
    using Infragistics.Controls.Editors;
    using Infragistics.Controls.Editors.Primitives;
    using Selvolio.RaComfoBox.DataProvider.Model;
    using Selvolio.RaComfoBox.View.Converters;
    using Selvolio.RaComfoBox.View.Windows;
    using Selvolio.RaComfoBox.View.Windows.ViewModel;
    using Selvolio.Shared.View.Controls;
    using Selvolio.Shared.View.Extensions;
    using Selvolio.Shared.ViewModel.Commands;
    using Selvolio.Central.Ui.Dialogs;
    using galvolin.common.ramain;

    [Obsolete("Bitte die RaComfoBox aus Selvolio.Central.UI.View.dll verwenden.")]
    [TemplatePart(Name = PartMultiColumnBox, Type= typeof( RaMultiColumnComboBox ) )]
    public class RaComfoBox : Control, INotifyPropertyChanged{
        /// <summary>
        /// The template must give the inner RaMultiColumnComboBox this name. If the part is missing
        /// or has another type, OnApplyTemplate leaves the control without a combo box.
        /// </summary>
        internal const string PartMultiColumnBox = "PART_MultiColumnBox";
        /// <summary>
        /// Key of the hidden column that CreateColumns adds last and uses as both display path and
        /// selected-value path, so the shown text and the selected value come from a row field of
        /// this name.
        /// </summary>
        private const string DisplayMemberPathName = "DisplayMemberPath";
        /// <summary>
        /// Key of the leading number-choice column; its visibility and the filter's field both
        /// follow NumberChoiceActive.
        /// </summary>
        private const string NumberChoiceName = "NumberChoice";
        /// <summary>
        /// Holds whatever the service returned. When that is null, the editor command is disabled
        /// and UpdateDisplayEntries and CreateColumns do nothing.
        /// </summary>
        private RaComfoBoxDefinition definition;
        /// <summary>
        /// Replaced together with the definition and handed to the editor window's view model.
        /// </summary>
        private IComfoBoxService service;
        /// <summary>
        /// Stays null until OnApplyTemplate finds the template part, so code that uses it must
        /// either tolerate null or run after the template is applied.
        /// </summary>
        private RaMultiColumnComboBox comboBox;
        private static readonly BrushColorConverter _colorConverter = new BrushColorConverter();
        public static readonly RoutedCommand ShowEditorWindowCommand;
        public static readonly DependencyProperty SelectedItemsResetButtonVisibilityProperty;
        public static readonly DependencyProperty SelectedItemProperty;
        public static readonly DependencyProperty SelectedValueProperty;
        public static readonly DependencyProperty MaskNameProperty;
        public static readonly DependencyProperty MaskIdProperty;

        /// <summary>
        /// Registers the dependency properties and points the default style key at this type so the
        /// theme style supplies the template. It binds ShowEditorWindowCommand once for the class,
        /// so every instance handles it without a binding of its own.
        /// </summary>
        static RaComfoBox() {
            ShowEditorWindowCommand = new RoutedCommand("ShowEditorWindow", typeof(RaComfoBox));
            // The change callback pushes changes from any source, bindings included, into the
            // inner combo.
            SelectedItemsResetButtonVisibilityProperty = DependencyProperty.Register("SelectedItemsResetButtonVisibility", typeof(Visibility), typeof(RaComfoBox), new PropertyMetadata(Visibility.Visible, SelectedItemsResetButtonVisibilityChanged));
            SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(DataRowView), typeof(RaComfoBox),new PropertyMetadata(null));
            // Registered as string with an empty default, while the CLR wrapper below is typed
            // object.
            SelectedValueProperty = DependencyProperty.Register("SelectedValue", typeof(string), typeof(RaComfoBox), new PropertyMetadata(""));
            // Both this callback and the MaskId callback reload the definition. Only non-empty
            // names and ids above zero trigger a reload, so the defaults keep the constructor's
            // placeholder definition.
            MaskNameProperty = DependencyProperty.Register("MaskName", typeof(string), typeof(RaComfoBox), new PropertyMetadata("", OnMaskNamePropertyChanged));
            MaskIdProperty = DependencyProperty.Register("MaskId", typeof(int), typeof(RaComfoBox), new PropertyMetadata(0, OnMaskIdPropertyChanged));
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaComfoBox), new FrameworkPropertyMetadata(typeof(RaComfoBox)));
            CommandManager.RegisterClassCommandBinding(typeof(RaComfoBox), new CommandBinding(ShowEditorWindowCommand, OnExecuteShowEditorWindow, OnShowEditorWindowCanExecute));
        }

        private static void OnExecuteShowEditorWindow(object sender, ExecutedRoutedEventArgs e) {
            ((RaComfoBox)sender).ShowEditorWindow();
        }
        /// <summary>
        /// The constructor's placeholder counts as a definition, so the command is enabled before
        /// any mask is set.
        /// </summary>
        private static void OnShowEditorWindowCanExecute(object sender, CanExecuteRoutedEventArgs e) {
            e.CanExecute = ((RaComfoBox)sender).definition != null;
        }

        /// <summary>
        /// RaiseSelectionChanged raises this as a plain CLR event whenever the inner combo's
        /// selection changes; it is not routed through the element tree.
        /// </summary>
        public event RoutedEventHandler SelectionChanged;

        public event PropertyChangedEventHandler PropertyChanged;

        private RaWindow cc;
        /// <summary>
        /// Nearest RaWindow ancestor, looked up when the template is applied; it becomes the owner
        /// of the editor dialog.
        /// </summary>
        private RaWindow RaWindow {
            get { return cc; }
            set {
                if (Equals(cc, value)) return;
                cc = value;
                OnPropertyChanged("RaWindow");
            }
        }

        private DataTable displayEntries;
        /// <summary>
        /// UpdateDisplayEntries sets this from definition.CreateContent. No code here hands it to
        /// the inner combo, so any link to the combo's items has to come from a binding on this
        /// property.
        /// </summary>
        public DataTable DisplayEntries {
            get { return displayEntries; }
            private set {
                if (Equals(displayEntries, value)) return;
                displayEntries = value;
                OnPropertyChanged("DisplayEntries");
                // DoPropertyChanged raises the same event as OnPropertyChanged, so listeners
                // receive this name twice, as in every setter here that calls both.
                DoPropertyChanged("DisplayEntries");
            }
        }

        private FilterMode filtermode;
        /// <summary>
        /// Set to FilterOnAllColumns whenever a definition is applied; nothing here reads it, so it
        /// only takes effect through bindings.
        /// </summary>
        public FilterMode Filtermode {
            get { return filtermode; }
            private set {
                if (filtermode == value) return;
                filtermode = value;
                OnPropertyChanged("Filtermode");
                DoPropertyChanged("Filtermode");
            }
        }

        private Visibility numberChoiceActive;
        public Visibility NumberChoiceActive {
            get { return numberChoiceActive; }
            set {
                if (numberChoiceActive == value) return;
                numberChoiceActive = value;
                // ShowDebugInfoCmd builds a new command on every read, so announcing it makes
                // bindings fetch a fresh command.
                OnPropertyChanged("ShowDebugInfoCmd");
                OnPropertyChanged("NumberChoiceActive");
                DoPropertyChanged("NumberChoiceActive");
            }
        }

        private CustomValueEnteredActions customValueEnteredAction;
        /// <summary>
        /// Copied into the inner combo only in OnApplyTemplate, so a value set after the template
        /// is applied does not reach the combo.
        /// </summary>
        public CustomValueEnteredActions CustomValueEnteredAction {
            get { return customValueEnteredAction; }
            set {
                if (customValueEnteredAction == value) return;
                customValueEnteredAction = value;
                OnPropertyChanged("CustomValueEnteredAction");
                DoPropertyChanged("CustomValueEnteredAction");
            }
        }

        /// <summary>
        /// The text lives only in the inner combo. Before the template is applied, reads return an
        /// empty string and writes are dropped, yet PropertyChanged for Text is still raised.
        /// </summary>
        public string Text {
            get { return comboBox != null ? comboBox.Text : ""; }
            set {
                if (string.Equals(Text, value, StringComparison.Ordinal)) return;
                if (comboBox != null) {
                    comboBox.Text = value;
                    DoPropertyChanged("Text");
                }
                OnPropertyChanged("Text");
            }
        }

        public Visibility SelectedItemsResetButtonVisibility {
            get { return (Visibility)GetValue(SelectedItemsResetButtonVisibilityProperty); }
            set {
                if (SelectedItemsResetButtonVisibility == value) return;
                SetValue(SelectedItemsResetButtonVisibilityProperty, value);
                OnPropertyChanged("SelectedItemsResetButtonVisibility");
            }
        }

        /// <summary>
        /// Until the template provides the combo there is nothing to update; OnApplyTemplate copies
        /// the value in later.
        /// </summary>
        private static void SelectedItemsResetButtonVisibilityChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            RaComfoBox raComfoBox = d as RaComfoBox;
            if (raComfoBox.comboBox == null) return;
            raComfoBox.comboBox.SelectedItemsResetButtonVisibility = raComfoBox.SelectedItemsResetButtonVisibility;
        }

        public DataRowView SelectedItem {
            get { return (DataRowView)GetValue(SelectedItemProperty); }
            set {
                if (Equals(SelectedItem, value)) return;
                SetValue(SelectedItemProperty, value);
                OnPropertyChanged("SelectedItem");
            }
        }

        /// <summary>
        /// Backed by a string dependency property, so the getter casts to string and SetValue
        /// accepts only a string or null.
        /// </summary>
        public object SelectedValue {
            get { return (string)GetValue(SelectedValueProperty); }
            set {
                if (Equals(SelectedValue, value)) return;
                SetValue(SelectedValueProperty, value);
                OnPropertyChanged("SelectedValue");
            }
        }

        private int _selectedIndex;

        /// <summary>
        /// Receives the index that CreateContent reports. The constructor sets -1, which moves it
        /// off the field's initial 0 and means no row. Nothing here pushes it into the combo.
        /// </summary>
        public int SelectedIndex {
            get { return _selectedIndex; }
            set {
                if (_selectedIndex == value) return;
                _selectedIndex = value;
                OnPropertyChanged("SelectedIndex");
                DoPropertyChanged("SelectedIndex");
            }
        }

        /// <summary>
        /// Setting through this wrapper reloads twice, because SetValue fires
        /// OnMaskNamePropertyChanged and the setter then calls OnMaskNameChanged itself. Bindings
        /// and XAML skip the wrapper and reload once.
        /// </summary>
        public string MaskName {
            get { return (string)GetValue(MaskNameProperty); }
            set {
                if (string.Equals(MaskName, value, StringComparison.Ordinal)) return;
                SetValue(MaskNameProperty, value);
                OnMaskNameChanged();
                OnPropertyChanged("MaskName");
            }
        }

        private static void OnMaskNamePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            ((RaComfoBox)d).OnMaskNameChanged();
        }

        /// <summary>
        /// Null or empty names are ignored, so clearing MaskName keeps the last definition.
        /// </summary>
        private void OnMaskNameChanged() {
            if (!string.IsNullOrEmpty(MaskName)) RefreshDefinition(MaskName);
        }

        /// <summary>
        /// Like MaskName, setting through this wrapper reloads twice: once from the callback and
        /// once from the explicit call.
        /// </summary>
        public int MaskId {
            get { return (int)GetValue(MaskIdProperty); }
            set {
                if (MaskId == value) return;
                SetValue(MaskIdProperty, value);
                OnMaskIdChanged();
                OnPropertyChanged("MaskId");
            }
        }

        private static void OnMaskIdPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) {
            ((RaComfoBox)d).OnMaskIdChanged();
        }

        private void OnMaskIdChanged() {
            if (MaskId > 0) RefreshDefinition(MaskId);
        }

        /// <summary>
        /// Executing shows the definition's source, name, id, edit flag, number-choice state,
        /// column count and row count, plus whether masken.dat exists under the data path and the
        /// path itself. CanExecute requires a loaded definition.
        /// </summary>
        public ICommand ShowDebugInfoCmd => new RelayCommand(() =>
        {
            var hasMasken = System.IO.File.Exists(System.IO.Path.Combine(RARuntime.Instance.RAPlatz.sDatPath,@"mas\masken.dat"));
            var msg = "Maske=" + definition.SourceInfo + " (" + definition.Name + ")"
                + Environment.NewLine + "ID=" + definition.Id + "; Bearbeitung=" + definition.AllowEdit + "; Ziffernwahl=" + (NumberChoiceActive == Visibility.Visible)
                + Environment.NewLine + "Cols=" + definition.ColumnDefinitions.Count
                + Environment.NewLine + (hasMasken ? "masken.dat vorhanden" : "masken.dat nicht vorhanden")
                + Environment.NewLine + RARuntime.Instance.RAPlatz.sDatPath
                + Environment.NewLine + "Count " + definition.Rows.Count;
            SharedProperties.Width = 600;
            MessageDialog.Show(msg);
            
        }, () => definition!=null);

        /// <summary>
        /// Starts with a placeholder definition carrying a not-found DefaultValue and a default
        /// service, so the command and the column builder have something to work with before any
        /// mask is set.
        /// </summary>
        public RaComfoBox() {
            definition = new RaComfoBoxDefinition { DefaultValue = "Keine Maske gefunden" };
            service = new RaComfoBoxDefinitionService();
            SelectedIndex =-1;
        }

        /// <summary>
        /// Copies the reset-button visibility and the custom-value action into the combo, forwards
        /// its selection changes, and builds columns from whatever definition is loaded. Without
        /// the template part, nothing after the lookup runs.
        /// </summary>
        public override void OnApplyTemplate() {
            base.OnApplyTemplate();
            RaWindow = this.GetParent<RaWindow>();
            comboBox = GetTemplateChild(PartMultiColumnBox) as RaMultiColumnComboBox;
            if (comboBox == null) return;
            comboBox.SelectedItemsResetButtonVisibility=SelectedItemsResetButtonVisibility;
            comboBox.CustomValueEnteredAction=CustomValueEnteredAction;
            comboBox.SelectionChanged+= (o, e) => RaiseSelectionChanged();
            // Opening is cancelled while this control is disabled.
            comboBox.DropDownOpening += _comboBox_DropDownOpening;
            comboBox.Loaded += ComboBoxOnLoaded;
            comboBox.Unloaded -= ComboBoxOnLoaded;
            GotFocus += OnGotFocus;
            CreateColumns(comboBox);
        }

        private void OnGotFocus(object sender, RoutedEventArgs routedEventArgs) {
            DropDownByFocus();
        }

        /// <summary>
        /// Opens the drop-down on focus when the definition asks for it. BeginInvoke defers the
        /// opening until the focus change completes. Any exception, such as one caused by a null
        /// definition or combo, is swallowed.
        /// </summary>
        private void DropDownByFocus() {
            try {
                if (definition.DropDownByFocus && !comboBox.IsDropDownOpen) {
                    Dispatcher.BeginInvoke(new Action(() => {
                        comboBox.IsDropDownOpen = true;
                    }));
                }
            }
            catch (Exception) {}
        }

        /// <summary>
        /// Finds the text box inside the loaded combo and marks Space as handled while the list is
        /// closed; once the list is open, spaces reach the text box.
        /// </summary>
        private void ComboBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs) {
            try {
                var box = Infragistics.Windows.Utilities.GetDescendantFromType(comboBox, typeof(SpecializedTextBox), true) as SpecializedTextBox;
                if (box != null) {
                    box.PreviewKeyDown += (tbSender, args) => {
                        IgnoreKeyIfComboboxIsClosed(args, Key.Space);
                    };
                }
            }
            catch (Exception) {}
        }

        private void IgnoreKeyIfComboboxIsClosed(KeyEventArgs args, Key ignoredKey) {
            if (!comboBox.IsDropDownOpen && args.Key == ignoredKey) {
                args.Handled = true;
            }
        }

        private void _comboBox_DropDownOpening(object sender, CancelEventArgs e) {
            e.Cancel = !IsEnabled;
        }

        /// <summary>
        /// Example: with number choice on and definition columns A (text, visible), B (color,
        /// visible) and C (hidden), the result is NumberChoice, A, B and then the hidden display
        /// column. A is the last non-image column, so it gets star width with a minimum of 30.
        /// </summary>
        private void CreateColumns(RaMultiColumnComboBox box) {
            if (definition == null) return;
            if (box == null) return;

            Style colstyle = null;
            // In the designer no base style is looked up; elsewhere FindResource throws if the
            // resource is missing.
            if (!IsInDesignMode())
                colstyle = (Style)FindResource("StyleDefaultComboCellControl");
            // Cells copy this control's font settings so that they match its text.
            var headstyle = new Style(typeof(ComboCellControl), colstyle);
            headstyle.Setters.Add(new Setter(FontFamilyProperty, FontFamily));
            headstyle.Setters.Add(new Setter(FontSizeProperty, FontSize));
            headstyle.Setters.Add(new Setter(FontStretchProperty, FontStretch));
            headstyle.Setters.Add(new Setter(FontStyleProperty, FontStyle));
            headstyle.Setters.Add(new Setter(FontWeightProperty, FontWeight));

            // Clearing first prevents repeated calls, from OnApplyTemplate and from each
            // UpdateDisplayEntries, from stacking columns.
            box.Columns.Clear();

            box.Columns.Add(new TextComboColumn { Key = NumberChoiceName, Visibility = NumberChoiceActive, CellStyle = headstyle, Width = ComboColumnWidth.SizeToCells });

            foreach (RaComfoBoxColumnDefinition col in definition.ColumnDefinitions) {
                if (col.Visible) {
                    ComboColumn colDef;
                    // Color columns are keyed and bound by Caption while text columns are keyed by
                    // Name, so the row table needs the matching field for each.
                    if (col.DataType == RaComfoBoxColumnDataType.Color) {
                        colDef = new ImageComboColumn { Key = col.Caption };
                        var backgroundBinding = new Binding(col.Caption) { Converter = _colorConverter };
                        var colorHeadstyle = new Style(typeof(ComboCellControl)) { BasedOn = headstyle };
                        colorHeadstyle.Setters.Add(new Setter(BackgroundProperty, backgroundBinding));
                        colorHeadstyle.Setters.Add(new Setter(PaddingProperty, new Thickness { Left = 0, Top = 0, Right = 0, Bottom = 0 }));
                        var actualHeightBinder = new RelativeSource { Mode = RelativeSourceMode.Self };
                        // Binding the cell's Width to its own ActualHeight keeps the color swatch
                        // square.
                        colorHeadstyle.Setters.Add(new Setter(WidthProperty, new Binding("ActualHeight") { RelativeSource = actualHeightBinder }));
                        colDef.CellStyle = colorHeadstyle;
                    }
                    else {
                        colDef = new TextComboColumn { Key = col.Name };
                        colDef.CellStyle = headstyle;
                    }
                    box.Columns.Add(colDef);
                }
            }
            // Image columns are skipped when choosing which column to stretch; if no text column
            // is visible, the NumberChoice column gets the star width.
            var lastCol = box.Columns.LastOrDefault(x=>!(x is ImageComboColumn));
            if (lastCol != null) {
                lastCol.Width = ComboColumnWidth.Star;
                lastCol.MinimumWidth = 30;
            }
            box.Columns.Add(new TextComboColumn { Key = DisplayMemberPathName, Visibility = Visibility.Hidden });
            box.SelectedValuePath = box.DisplayMemberPath = DisplayMemberPathName;

            var cond = new ComparisonCondition {Operator = ComparisonOperator.Contains};
            // With number choice on, typed text is matched by Contains against the number column;
            // otherwise it is matched against the display text.
            var filter = new ComboItemFilter { FieldName = NumberChoiceActive == Visibility.Visible ? NumberChoiceName : DisplayMemberPathName };
            filter.Conditions.Add(cond);
            box.ItemFilters.Add(filter);
        }

        /// <summary>
        /// Any failure here counts as running outside the designer.
        /// </summary>
        private bool IsInDesignMode() {
            try {
                return DesignerProperties.GetIsInDesignMode(this);
            }
            catch {
                return false;
            }
        }

        private void RaiseSelectionChanged() {
            if (SelectionChanged != null)
                SelectionChanged(this, new RoutedEventArgs());
        }

        /// <summary>
        /// A null definition from the service leaves the display unchanged, because
        /// UpdateDisplayEntries returns early.
        /// </summary>
        private void RefreshDefinition(int maskId) {
            service = RaComfoBoxDefinitionServiceFactory.Create(maskId);
            definition = service.GetDefinitionById(maskId);
            UpdateDisplayEntries();
        }

        private void RefreshDefinition(string maskName) {
            // Name lookups pass -1, a value the id path never sends because OnMaskIdChanged
            // requires ids above zero.
            service = RaComfoBoxDefinitionServiceFactory.Create(-1);
            definition = service.GetDefinitionByName(maskName);
            UpdateDisplayEntries();
        }

        /// <summary>
        /// NumberChoiceActive must be set before CreateColumns, which reads it for the first
        /// column's visibility and for the filter field. CreateContent returns the rows and reports
        /// the index to preselect through its out parameter.
        /// </summary>
        private void UpdateDisplayEntries() {
            if (definition == null)
                return;
            NumberChoiceActive = definition.NumberChoice ? Visibility.Visible : Visibility.Collapsed;
            Filtermode = FilterMode.FilterOnAllColumns;
            CreateColumns(comboBox);
            int selectedIndex;
            DisplayEntries = definition.CreateContent(out selectedIndex);
            SelectedIndex = selectedIndex;
        }

        /// <summary>
        /// Opens a modal editor on the current definition and service, owned by the parent window.
        /// Only an explicit true result rebuilds columns and rows, while false or null leave the
        /// display as it was.
        /// </summary>
        private void ShowEditorWindow() {
            var comboBoxEditorWindow = new RaComfoBoxEditorWindow();
            var viewModel = new RaComfoBoxEditorWindowViewModel(definition, service);
            comboBoxEditorWindow.DataContext = viewModel;
            comboBoxEditorWindow.Owner = RaWindow;
            comboBoxEditorWindow.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            var dialogResult = comboBoxEditorWindow.ShowDialog(RaWindow);
            if (dialogResult.HasValue && dialogResult.Value) UpdateDisplayEntries();
        }

        /// <summary>
        /// Same effect as OnPropertyChanged, but private and not overridable. Copying the handler
        /// first keeps a concurrent unsubscribe from nulling it between the check and the call.
        /// </summary>
        private void DoPropertyChanged(string name) {
            var propChanged = PropertyChanged;
            if (propChanged != null)
                propChanged(this, new PropertyChangedEventArgs(name));
        }

        /// <summary>
        /// Public and virtual, so a subclass can intercept these notifications, but calls made
        /// through DoPropertyChanged bypass any override.
        /// </summary>
        public virtual void OnPropertyChanged(string propertyName) {
            var propChanged = PropertyChanged;
            if (propChanged != null) {
                propChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
