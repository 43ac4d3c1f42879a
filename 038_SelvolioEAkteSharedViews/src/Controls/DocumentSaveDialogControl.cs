/*
 * Templated WPF control for the fields of a document save dialog: file number, date, sender
 * (participant), direction, Kürzel, route, Postkorb, remark, keyword, Rubrik, status and
 * subfolder, each exposed as a dependency property the host binds to. OnApplyTemplate resolves the
 * named template parts and wires their events. The Loaded handler then copies the stored property
 * values into those boxes, so the template must be applied before any seeding or key handler runs.
 * Setting the file number or pool rebuilds the participant lists through UpdateBeteiligtenList,
 * which caches by file and pool, and a Kürzel change selects the matching participant in that
 * list. Enter-key handlers chain focus through the boxes, lost-focus handlers write typed text
 * back into the properties, and exceptions caught while seeding, loading participants or resolving
 * box values are appended to a daily log file.
 */
using Selvolio.EAkte.Shared.Views.Helper;
using Selvolio.EAkte.Shared.Views.Model;
using Selvolio.MasterData.View.Controls;
using Selvolio.RaComfoBox.View.Controls;
using Selvolio.Shared.View.Controls;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using Infragistics.Windows;
using galvolin.bu.dms;
using galvolin.bu.dms.Data;
using galvolin.common.ramain;
using galvolin.stm;

namespace Selvolio.EAkte.Shared.Views.Controls
{
    /// <summary>
    /// Lookless control whose look comes from the default style keyed to this type in the static
    /// constructor. Besides its dependency properties it raises INotifyPropertyChanged for plain
    /// CLR properties such as BeteiligtenList and the visibility flags, so the template can bind to
    /// both kinds.
    /// </summary>
    public class DocumentSaveDialogControl : Control, INotifyPropertyChanged
    {
        private bool useWebAkte;
        /// <summary>
        /// Path of global.ini in the pool's benutzer folder; built in the constructor and read
        /// there for the ViewStyle option.
        /// </summary>
        private string GlobalIniPoolPathFileName;
        /// <summary>
        /// Path of the eloakt ini in the same folder; read in the constructor for UseSubdirs and,
        /// through IniReader, for the Rubik and SchW switches.
        /// </summary>
        private string EloAktIniFileName;
        // Controls for resolving events
        private UnterordnerRaComboTree comboTree;
        /// <summary>
        /// Template parts like this one and the tree above stay null until OnApplyTemplate fills
        /// them, so property callbacks that can run earlier, such as OnSelectedRubrikChanged and
        /// ChangesAbsenderFromDkz, check them for null before use.
        /// </summary>
        private RaDateTimeBox dateBox;
        private RaCaseFileNumberBox caseFileBox;
        private RaComboBoxEx beteiligteBox;
        private RaCheckBox webAkteCheckBox;
        private ComboBox dksRichtungBox;
        private RaComboBoxEx versandwegBox;
        private RaComboBoxEx postkorbBox;
        private RaComboBoxEx dksKuerzelBox;
        private RaComfoBoxEx bemerkungComfoBox;
        private RaComfoBoxEx schlagwortComfoBox;
        private RaComfoBoxEx rubrikComfoBox;
        private RaComfoBoxEx dokumentstatusComfoBox;
        private Ellipse statusColor;
        private TextBlock statusText;
        private Rectangle rubrikColor;
        private TextBlock rubrikText;
        private TextBlock aktenkurzbezeichnung;
        // Bindings
        private WebAkteZugang webAkteZugangdaten;
        /// <summary>
        /// Registered in the static constructor with defaults and change callbacks. The CLR
        /// wrappers below only call GetValue and SetValue, and WPF bindings bypass such wrappers,
        /// so logic that must run on every change belongs in the callbacks.
        /// </summary>
        public static readonly DependencyProperty SelectedAkteProperty;
        public static readonly DependencyProperty PoolProperty;
        public static readonly DependencyProperty SelectedDatumProperty;
        public static readonly DependencyProperty SelectedDksKuerzelProperty;
        public static readonly DependencyProperty SelectedDksWegProperty;
        public static readonly DependencyProperty SelectedDksRichtungProperty;
        public static readonly DependencyProperty SelectedBeteiligterProperty;
        public static readonly DependencyProperty SelectedBemerkungProperty;
        public static readonly DependencyProperty SelectedSchlagwortProperty;
        public static readonly DependencyProperty SelectedRubrikProperty;
        public static readonly DependencyProperty SelectedUnterordnerProperty;
        public static readonly DependencyProperty SelectedDokumentStatusProperty;
        public static readonly DependencyProperty SelectedPostkorbProperty;
        public static readonly DependencyProperty IsCheckedWebakteProperty;
        /// <summary>
        /// Postkorb numbers the user may send to; OnSelectedPostkorbChanged warns about any other
        /// non-negative choice and skips the check entirely while this list is null.
        /// </summary>
        public List<int> PostkorbErlaubt;

        /// <summary>
        /// These are registered without change callbacks, so they are plain state for the template;
        /// OnSelectedPostkorbChanged reads PostkorbIsEnabled and writes the two Sofortnachricht
        /// properties.
        /// </summary>
        public static readonly DependencyProperty PostkorbIsEnabledProperty;
        public static readonly DependencyProperty PostkorbVisibilityProperty;
        public static readonly DependencyProperty SofortnachrichtIsEnabledProperty;
        public static readonly DependencyProperty IsCheckedSofortnachrichtProperty;

        public static readonly DependencyProperty VersandwegVisibilityProperty;

        // Model
        private ObservableCollection<DksRichtungObj> _dksRichtungObjList;
        /// <summary>
        /// Shared Kürzel source from DKSKeyCollection.Instance; its Count is compared with
        /// _lastDksCount to decide whether DksKuerzelObjList must be rebuilt.
        /// </summary>
        private DKSKeyCollection dksCol;
        private int _lastDksCount;

        private ObservableCollection<DksKuerzelObj> _dksKuerzelObjList;
        /// <summary>
        /// Flat list of selectable participants in the order built by UpdateBeteiligtenList,
        /// beginning with a blank entry; positions in it are used to set
        /// beteiligteBox.SelectedIndex in the Loaded handler.
        /// </summary>
        private ObservableCollection<BeteiligteTreeItem> _beteiligteSelectable;
        /// <summary>
        /// Tree form of the same participants, grouped under one header node per participant kind.
        /// </summary>
        private ObservableCollection<BeteiligteTreeItem> _beteiligtenList;
        private string _caseFile;
        private BeteiligteTreeItem _beteiligtenItem;
        private ObservableCollection<EpkBenutzer> _epkBenutzer;
        private ObservableCollection<string> _versandweg;
        private bool _classicIconAnsicht;

        private bool _unterordnerVisible;
        private bool _versandwegVisible;
        private bool _schlagwortVisible;
        private bool _rubrikVisible;
        /// <summary>
        /// File number and pool of the last participant load; UpdateBeteiligtenList returns early
        /// while both still match.
        /// </summary>
        private string _lastBeAkte;
        private string _lastBePool;
        private string _lastBeEntry;

        // Init
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // Find controls by name and register for events.
            this.comboTree = this.GetTemplateChild("UnterordnerTree") as UnterordnerRaComboTree;
            // Parts are looked up by the names the template must use. An as-cast yields null for a
            // part that is missing or of another type, and the event wiring below then throws, so
            // every part wired below is required.
            this.dateBox = this.GetTemplateChild("RaDateTimeBoxDt") as RaDateTimeBox;
            this.caseFileBox = this.GetTemplateChild("RaCaseFile") as RaCaseFileNumberBox;
            this.beteiligteBox = GetTemplateChild("RaComboBeteiligte") as RaComboBoxEx;
            this.webAkteCheckBox = this.GetTemplateChild("WebAkteCheckBox") as RaCheckBox;
            this.dksRichtungBox = this.GetTemplateChild("RaCombo_sDksRichtung") as ComboBox;
            this.dksKuerzelBox = this.GetTemplateChild("RaCombo_sDksKuerzel") as RaComboBoxEx;
            this.versandwegBox = this.GetTemplateChild("VersandwegCombo") as RaComboBoxEx;
            this.postkorbBox = this.GetTemplateChild("PostkorbCombo") as RaComboBoxEx;
            this.bemerkungComfoBox = this.GetTemplateChild("cmbBemerkung") as RaComfoBoxEx;
            this.schlagwortComfoBox = this.GetTemplateChild("cmbSchlagwort") as RaComfoBoxEx;
            this.rubrikComfoBox = this.GetTemplateChild("cmbRubrik") as RaComfoBoxEx;
            this.dokumentstatusComfoBox = this.GetTemplateChild("cmbDokumentstatus") as RaComfoBoxEx;
            this.statusColor = this.GetTemplateChild("StatusColor") as Ellipse;
            this.statusText = this.GetTemplateChild("StatusText") as TextBlock;
            this.rubrikColor = this.GetTemplateChild("RubrikColor") as Rectangle;
            this.rubrikText = this.GetTemplateChild("RubrikText") as TextBlock;
            this.aktenkurzbezeichnung = this.GetTemplateChild("Aktenkurzbezeichnung") as TextBlock;

            // Loaded is subscribed only after the part fields are assigned, so
            // DocumentSaveDialogControl_Loaded can use them.
            this.Loaded += new RoutedEventHandler(DocumentSaveDialogControl_Loaded);
            this.comboTree.Loaded += new RoutedEventHandler(ComboTree_Loaded);
            this.comboTree.MouseLeftButtonUp += ComboTree_MouseLeftButtonUp;
            this.comboTree.KeyUp += ComboTree_KeyUp;
            // OnValidationOK fires once the case file box accepts a number; the handler then reads
            // RAAkte from the box to show the file's short name.
            this.caseFileBox.OnValidationOK += CaseFileBox_OnValidationOK;

            //Focus to preven key exceptions while tabulating
            this.comboTree.KeyDown += Control_PreviewKeyDown;
            this.dateBox.KeyDown += Control_PreviewKeyDown;
            this.beteiligteBox.KeyDown += Control_PreviewKeyDown;
            this.webAkteCheckBox.KeyDown += Control_PreviewKeyDown;
            // Direction, Kürzel, Schlagwort, Rubrik and status boxes get handlers that jump to a
            // fixed next box on Enter instead of following tab order; see the handlers near the
            // end.
            this.dksRichtungBox.KeyDown += DksWeg_PreviewKeyDown;
            this.dksKuerzelBox.KeyDown += Kuerzel_PreviewKeyDown;
            this.versandwegBox.KeyDown += Control_PreviewKeyDown;
            this.bemerkungComfoBox.KeyDown += Control_PreviewKeyDown;
            this.postkorbBox.KeyDown += Control_PreviewKeyDown;
            this.schlagwortComfoBox.KeyDown += Schlagwort_PreviewKeyDown;
            this.rubrikComfoBox.KeyDown += Rubrik_PreviewKeyDown;
            this.dokumentstatusComfoBox.KeyDown += Dokumentstatus_PreviewKeyDown;
            // Selected on these two boxes keeps the colored marker and label next to each box in
            // step with the chosen entry.
            this.dokumentstatusComfoBox.Selected += DokumentstatusComfoBox_Selected;
            this.rubrikComfoBox.Selected += RubrikComfoBox_Selected;

            // Losing focus writes the box text back into the matching dependency property, so free
            // text that was never picked from a list still reaches the host.
            this.bemerkungComfoBox.PreviewLostKeyboardFocus += BemerkungComfoBox_PreviewLostKeyboardFocus;
            this.schlagwortComfoBox.PreviewLostKeyboardFocus += SchlagwortComfoBox_PreviewLostKeyboardFocus;
            this.rubrikComfoBox.PreviewLostKeyboardFocus += RubrikComfoBox_PreviewLostKeyboardFocus;
            this.dokumentstatusComfoBox.PreviewLostKeyboardFocus += DokumentstatusComfoBox_PreviewLostKeyboardFocus;
            this.beteiligteBox.PreviewLostKeyboardFocus += BeteiligteBox_PreviewLostKeyboardFocus;
        }
        //Nach interner Prüfung
        private void CaseFileBox_OnValidationOK(object sender, RoutedEventArgs e)
        {
            //Wenn Aktenkurzbezeichnung zu lang wird, Name abschneiden und ellipsis am Ende
            System.Drawing.Font aktennummerFont = new System.Drawing.Font(aktenkurzbezeichnung.FontFamily.Source, Convert.ToSingle(aktenkurzbezeichnung.FontSize), System.Drawing.FontStyle.Regular);
            // TextRenderer measures with GDI, so the WPF font family and size are first turned
            // into a System.Drawing font; the loop below then drops one trailing character at a
            // time until the measured width falls below 260 pixels.
            System.Drawing.Size textSize = System.Windows.Forms.TextRenderer.MeasureText(caseFileBox.RAAkte.sAktenkurzbezeichnung_1, aktennummerFont);
            string convertedString = caseFileBox.RAAkte.sAktenkurzbezeichnung_1;
            // Example: a name measuring 300 that drops to 255 after three characters are removed
            // leaves the loop after three passes. The test is >=, so a text exactly 260 wide is
            // still shortened.
            while (textSize.Width >= 260)
            {
                convertedString = convertedString.Substring(0, convertedString.Length - 1);
                textSize = System.Windows.Forms.TextRenderer.MeasureText(convertedString, aktennummerFont);
            }
            // The ellipsis is added only when something was cut, so names that fit are shown
            // unchanged.
            if (caseFileBox.RAAkte.sAktenkurzbezeichnung_1 != convertedString)
            {
                convertedString += "...";
            }
            //Tooltip mit vollständiger Aktenkurzbezeichnung
            aktenkurzbezeichnung.ToolTip = caseFileBox.RAAkte.sAktenkurzbezeichnung_1;
            aktenkurzbezeichnung.Text = convertedString;
        }

        /// <summary>
        /// Sizes a box's popup to its rows: height is the box's own height times the DisplayEntries
        /// row count plus one, width is the box width less 24. Example: a box 22 high with 5 rows
        /// gets a popup 111 high.
        /// </summary>
        private void ComfoBox_LoadedChanged(object sender, EventArgs e)
        {
            //Popup Size
            RaComfoBoxEx RaComfoBox = (RaComfoBoxEx)sender;
            System.Windows.Controls.Primitives.Popup popup = Infragistics.Windows.Utilities.GetDescendantFromName(sender as DependencyObject, "Popup") as System.Windows.Controls.Primitives.Popup;
            popup.Height = ((FrameworkElement)RaComfoBox).ActualHeight * (RaComfoBox.DisplayEntries.Rows.Count) + 1;
            popup.Width = ((FrameworkElement)RaComfoBox).ActualWidth - 24;
        }
        //Füllen des Rubrikenkastens bei Combo Auswahl
        private void RubrikComfoBox_Selected(object sender, SelectionChangedEventArgs e)
        {
            // Attached to rubrikComfoBox only. An empty selected value means the blank entry was
            // picked, which clears the selection, the color box, the label and SelectedRubrik
            // together.
            RaComfoBoxEx box = (RaComfoBoxEx)sender;

            if (box.SelectedValue.ToString() == string.Empty)
            {
                box.SelectedItem = null;
                rubrikColor.Fill = new SolidColorBrush(Colors.Transparent);
                rubrikText.Text = string.Empty;
                SelectedRubrik = string.Empty;
            }
            else
            {
                // Setting SelectedRubrik first runs OnSelectedRubrikChanged when the value
                // differs, which colors the marker and writes its own label; the next line then
                // replaces that label with the box's display text.
                SelectedRubrik = (string)rubrikComfoBox.SelectedValue;
                rubrikText.Text = rubrikComfoBox.Text;
            }
        }

        //Füllen des Dokumentenstatuskastens bei Combo Auswahl
        private void DokumentstatusComfoBox_Selected(object sender, SelectionChangedEventArgs e)
        {
            // Only the blank-entry case is handled: the status marker is cleared.
            // SelectedDokumentStatus is not written here, so the marker for a real status is set
            // by OnSelectedDokumentStatusChanged.
            RaComfoBoxEx box = (RaComfoBoxEx)sender;

            if (box.SelectedValue.ToString() == string.Empty)
            {
                box.SelectedItem = null;
                statusColor.Fill = new SolidColorBrush(Colors.Transparent);
                statusText.Text = string.Empty;
            }
        }

        private void ComboTree_Loaded(object sender, RoutedEventArgs e)
        {
            // Makes the tree expand all of its items whenever its item source is replaced.
            comboTree.TreeViewExpandAllItemsOnItemSourceChanged = true;

            // Preselects the stored subfolder: each folder is expanded, and the one whose Id
            // equals SelectedUnterordner becomes the selection; there is no break, so with
            // duplicate ids the last match wins.
            if (this.SelectedUnterordner != null && SelectedAkte != null && comboTree.UnterordnerSelectable != null)
            {
                foreach (Folder folder in comboTree.UnterordnerSelectable)
                {
                    folder.IsExpanded = true;
                    if (folder.Id == this.SelectedUnterordner)
                    {
                        comboTree.SelectedItem = folder;
                    }
                }
            }
        }

        private void ComboTree_MouseLeftButtonUp(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // Folders without a Parent are top-level nodes; picking one clears the selection, so
            // only a nested folder stays selected. The drop-down is closed on every click.
            if(comboTree.SelectedItem != null && (comboTree.SelectedItem as Folder).Parent == null)
            {
                comboTree.SelectedIndex = -1;
            }
            comboTree.IsDropDownOpen = false;
        }

        private void ComboTree_KeyUp(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // Same top-level rule as the mouse handler, for a folder confirmed with Enter; the
            // drop-down state is left as it is.
            if (e.Key == System.Windows.Input.Key.Return)
            {
                if(comboTree.SelectedItem != null && (comboTree.SelectedItem as Folder).Parent == null)
                {
                    comboTree.SelectedIndex = -1;
                }
            }
        }

        private void DocumentSaveDialogControl_Loaded(object sender, RoutedEventArgs e)
        {
            // Seeds the boxes from the property values the host set before the control appeared.
            // The order matters: the participant matching below needs the lists built by the
            // CaseFile assignment.
            try
            {
                FrameworkElement errorPanel;
                // The date box's error panel and its tooltip get zero height so no validation area
                // shows; RaDateTimeBoxDt_Loaded does the same.
                errorPanel = Utilities.GetDescendantFromName(dateBox, "ErrorPanel");
                errorPanel.Height = 0;
                (errorPanel.ToolTip as ToolTip).Height = 0;

                comboTree.Pool = Pool;
                // Assigning CaseFile pushes the value into SelectedAkte and builds the participant
                // lists through UpdateBeteiligtenList.
                CaseFile = SelectedAkte;
                caseFileBox.Focus();
                // Only when a sender text is stored and nothing is selected yet: the text is shown
                // as is, then the list is searched for an entry whose trimmed Id equals the Kürzel
                // and whose trimmed name occurs in that text.
                if (!string.IsNullOrEmpty(this.SelectedBeteiligter) && this.beteiligteBox.SelectedIndex == -1)
                {
                    this.beteiligteBox.Text = this.SelectedBeteiligter;

                    //Zuordnung Absender anhand Dokumentenkuerzel nur, falls Absenderentry keinen Eintrag hat
                    if (!string.IsNullOrEmpty(this.SelectedDksKuerzel))
                    {
                        // j counts every entry, including the blank first one and any skipped
                        // incomplete entries, so it stays equal to the entry's position in
                        // BeteiligteSelectable. Example: Kürzel "G1" with a stored text containing
                        // the first opponent's name selects that opponent's position.
                        int j = 0;
                        foreach (BeteiligteTreeItem item in BeteiligteSelectable)
                        {
                            if (item != null && item.Name != null && item.Id != null)
                            {
                                if ((item.Id.Trim() == this.SelectedDksKuerzel) && (this.SelectedBeteiligter.Contains(item.Name.Trim())))
                                {
                                    this.beteiligteBox.SelectedIndex = j;
                                    break;
                                }
                            }
                            j++;
                        }
                    }
                }
                // Fallback when no sender matched by name: ChangesAbsenderFromDkz picks the first
                // participant whose Id equals the Kürzel, whatever its name.
                if (this.beteiligteBox.SelectedIndex == -1 && !string.IsNullOrEmpty(this.SelectedDksKuerzel))
                {
                    ChangesAbsenderFromDkz();
                }
                // Bemerkung is only touched when one is stored; when the list has no matching
                // entry (index -1) the box shows the selected value as text.
                if (!string.IsNullOrEmpty(this.SelectedBemerkung))
                {
                    InitializComfoBox("Bemerkung");
                    if (bemerkungComfoBox.SelectedIndex == -1)
                    {
                        bemerkungComfoBox.Text = (bemerkungComfoBox.SelectedValue == null) ? string.Empty : bemerkungComfoBox.SelectedValue.ToString();
                    }
                    else
                    {
                        bemerkungComfoBox.Text = SelectedBemerkung;
                    }
                }
                // Schlagwort, Rubrik and status are initialised every time, even when their stored
                // values are empty.
                InitializComfoBox("Schlagwort");
                if (schlagwortComfoBox.SelectedIndex == -1)
                {
                    schlagwortComfoBox.Text = schlagwortComfoBox.SelectedValue.ToString();
                }

                InitializComfoBox("Rubrik");

                if (rubrikComfoBox != null)
                {
                    if (rubrikComfoBox.SelectedIndex == -1)
                    {
                        rubrikComfoBox.Text = rubrikComfoBox.SelectedValue == null ? string.Empty : rubrikComfoBox.SelectedValue.ToString();
                    }
                }

                // The status selection comes from matching SelectedDokumentStatus against the
                // box's rows inside InitializComfoBox.
                InitializComfoBox("DokumentStatus");

                if (dokumentstatusComfoBox != null)
                {
                    if (dokumentstatusComfoBox.SelectedIndex == -1)
                    {
                        dokumentstatusComfoBox.Text = dokumentstatusComfoBox.SelectedValue == null ? string.Empty : dokumentstatusComfoBox.SelectedValue.ToString();
                    }
                }
            }
            catch (Exception ex)
            {
                // A failure anywhere above is written to the daily log; the steps already done
                // stay in effect.
                WriteLogFile("SaveDialogLoaded-" + ex.ToString());
            }
        }

        protected override void OnInitialized(EventArgs e)
        {
            base.OnInitialized(e);
            
        }

        // Bindings
        public string SelectedAkte
        {
            get { return (string)this.GetValue(SelectedAkteProperty); }
            set { this.SetValue(SelectedAkteProperty, value); }
        }

        private static void OnSelectedAktePropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedAkteChanged();
        }

        /// <summary>
        /// A new file number rebuilds the participant lists; UpdateBeteiligtenList ignores the call
        /// when file and pool are unchanged.
        /// </summary>
        private void OnSelectedAkteChanged()
        {
            UpdateBeteiligtenList();
        }

        public string Pool
        {
            get { return (string)this.GetValue(PoolProperty); }
            set { this.SetValue(PoolProperty, value); }
        }

        private static void OnPoolPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnPoolChanged();
        }

        /// <summary>
        /// The pool is part of the cache key, so a pool change reloads participants even for the
        /// same file number.
        /// </summary>
        private void OnPoolChanged()
        {
            UpdateBeteiligtenList();
        }

        public DateTime SelectedDatum
        {
            get { return (DateTime)this.GetValue(SelectedDatumProperty); }
            set { this.SetValue(SelectedDatumProperty, value); }
        }

        private static void OnSelectedDatumPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedDatumChanged();
        }

        private void OnSelectedDatumChanged()
        {

        }

        public string SelectedDksKuerzel
        {
            get { return (string)this.GetValue(SelectedDksKuerzelProperty); }
            set { this.SetValue(SelectedDksKuerzelProperty, value); }
        }

        private static void OnSelectedDksKuerzelPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedDksKuerzelChanged();
        }

        /// <summary>
        /// Each Kürzel change selects the first participant whose trimmed Id equals it; for example
        /// Kürzel "M1" selects a client whose Id was built as "M1 ".
        /// </summary>
        private void OnSelectedDksKuerzelChanged()
        {
            ChangesAbsenderFromDkz();
        }

        /// <summary>
        /// The only int-typed selection, with default 0.
        /// </summary>
        public int SelectedDksWeg
        {
            get { return (int)this.GetValue(SelectedDksWegProperty); }
            set { this.SetValue(SelectedDksWegProperty, value); }
        }

        private static void OnSelectedDksWegPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedDksWegChanged();
        }

        private void OnSelectedDksWegChanged()
        {
        }

        public string SelectedDksRichtung
        {
            get { return (string)this.GetValue(SelectedDksRichtungProperty); }
            set { this.SetValue(SelectedDksRichtungProperty, value); }
        }

        private static void OnSelectedDksRichtungPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedDksRichtungChanged();
        }

        private void OnSelectedDksRichtungChanged()
        {
        }

        public string SelectedBeteiligter
        {
            get { return (string)this.GetValue(SelectedBeteiligterProperty); }
            set { this.SetValue(SelectedBeteiligterProperty, value); }
        }

        private static void OnSelectedBeteiligterPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedBeteiligterChanged();
        }

        private void OnSelectedBeteiligterChanged()
        {
        }
        public string SelectedBemerkung
        {
            get { return (string)this.GetValue(SelectedBemerkungProperty); }
            set { this.SetValue(SelectedBemerkungProperty, value); }
        }

        private static void OnSelectedBemerkungPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedBemerkungChanged();
        }

        private void OnSelectedBemerkungChanged()
        {

        }
        public string SelectedSchlagwort
        {
            get { return (string)this.GetValue(SelectedSchlagwortProperty); }
            set { this.SetValue(SelectedSchlagwortProperty, value); }
        }

        private static void OnSelectedSchlagwortPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedSchlagwortChanged();
        }

        private void OnSelectedSchlagwortChanged()
        {

        }

        public string SelectedRubrik
        {
            get { return (string)this.GetValue(SelectedRubrikProperty); }
            set { this.SetValue(SelectedRubrikProperty, value); }
        }

        private static void OnSelectedRubrikPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedRubrikChanged();
        }

        /// <summary>
        /// Accepts either a bare Rubrik key or a key followed by a tab and text; nothing happens
        /// while the value is empty or before the template supplies the color box.
        /// </summary>
        private void OnSelectedRubrikChanged()
        {
            if(!string.IsNullOrEmpty(this.SelectedRubrik) && rubrikColor != null)
            {
                if (this.SelectedRubrik.Contains("\t"))
                {
                    // Reduces "key\ttext" to "key". The assignment re-enters this method with the
                    // short value, which does the lookup; the outer call then repeats the same
                    // lookup with the same result.
                    this.SelectedRubrik = this.SelectedRubrik.Split('\t')[0];
                }

                // When no key matches, FirstOrDefault yields a default pair whose Value is null,
                // which the next check handles like a Rubrik without text.
                var item = galvolin.bu.dms.Data.RubrikCollection.Instance.Where(e => e.Key == this.SelectedRubrik).FirstOrDefault();
                if (item.Value == null || item.Value.Text == null)
                {
                    rubrikColor.Visibility = Visibility.Collapsed;
                    rubrikColor.Fill = new SolidColorBrush(Colors.Transparent);
                    rubrikText.Text = string.Empty;
                }
                else
                {
                    rubrikColor.Visibility = Visibility.Visible;
                    rubrikText.Text = item.Value.ID + "\t" + item.Value.Text;
                    // The Rubrik color is a System.Drawing color; its R, G and B go into a WPF
                    // brush at full opacity. An empty color falls back to white, so the box stays
                    // visible.
                    if (!item.Value.Color.IsEmpty)
                    {
                        rubrikColor.Fill = new SolidColorBrush(Color.FromRgb(item.Value.Color.R, item.Value.Color.G, item.Value.Color.B));
                    }
                    else
                    {
                        rubrikColor.Fill = new SolidColorBrush(Colors.White);
                    }
                }
            }
        }

        public string SelectedUnterordner
        {
            get { return (string)this.GetValue(SelectedUnterordnerProperty); }
            set { this.SetValue(SelectedUnterordnerProperty, value); }
        }

        private static void OnSelectedUnterordnerPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedUnterordnerChanged();
        }

        private void OnSelectedUnterordnerChanged()
        {
            
        }

        public string SelectedDokumentStatus
        {
            get { return (string)this.GetValue(SelectedDokumentStatusProperty); }
            set { this.SetValue(SelectedDokumentStatusProperty, value); }
        }

        private static void OnSelectedDokumentStatusPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedDokumentStatusChanged();
        }

        private void OnSelectedDokumentStatusChanged()
        {
            // Runs only for a non-empty, non-negative number once the template exists; the lookup
            // key is the same number as Int16. Example: "3" passes and looks up key 3.
            if (!string.IsNullOrEmpty(this.SelectedDokumentStatus) && statusColor != null && Convert.ToInt32(this.SelectedDokumentStatus) >= 0)
            {
                var item = StatusToSelectedItemConverter.DmsDokStatusCollection.Where(e => e.Key == Convert.ToInt16(this.SelectedDokumentStatus)).FirstOrDefault();
                // A status without text hides the marker; otherwise the marker takes the status
                // color at full opacity and the label the status text.
                if (item.Value.Text == null)
                {
                    statusColor.Visibility = Visibility.Collapsed;
                    statusColor.Fill = new SolidColorBrush(Colors.Transparent);
                    statusText.Text = string.Empty;
                }
                else
                {
                    statusColor.Visibility = Visibility.Visible;
                    statusColor.Fill = new SolidColorBrush(Color.FromRgb(item.Value.Color.R, item.Value.Color.G, item.Value.Color.B));
                    statusText.Text = item.Value.Text;
                }
            }
        }

        public string SelectedPostkorb
        {
            get { return (string)this.GetValue(SelectedPostkorbProperty); }
            set { this.SetValue(SelectedPostkorbProperty, value); }
        }

        private static void OnSelectedPostkorbPropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnSelectedPostkorbChanged();
        }

        private void OnSelectedPostkorbChanged()
        {
            // The number also decides the Sofortnachricht switch at the end; the code itself
            // stores "-1" after clearing the box.
            int selectedKorb = Convert.ToInt32(SelectedPostkorb);
            //Prüfung ob erlaubt, Popup
            if (SelectedPostkorb.Length > 0 && selectedKorb > -1 && PostkorbErlaubt != null && !PostkorbErlaubt.Contains(selectedKorb))
            {
                // The message names the current user and the target box; each stays empty when
                // EpkBenutzer has no entry with the matching ID.
                string text;
                string userId = RARuntime.Instance.RABenutzer.lNummer.ToString();
                string user = string.Empty;
                string korb = string.Empty;

                foreach (EpkBenutzer benutzer in EpkBenutzer)
                {
                    if (benutzer.ID == userId)
                    {
                        // Numbers are padded to three digits by prefixing "00" and keeping the
                        // last three characters: 7 becomes "007", 42 becomes "042", and 1234 keeps
                        // only "234".
                        user = "00" + userId;
                        user = user.Substring(user.Length - 3) + " " + benutzer.Name;
                    }
                    if (benutzer.ID == SelectedPostkorb)
                    {
                        // Postkorb "0" is shown by its name alone; every other box gets the word
                        // Benutzer and the same three-digit padding.
                        if (SelectedPostkorb == "0")
                        {
                            korb = benutzer.Name;
                        }
                        else
                        {
                            korb = "00" + SelectedPostkorb;
                            korb = "Benutzer " + korb.Substring(korb.Length - 3) + " " + benutzer.Name;
                        }
                    }
                }

                // With the Postkorb box enabled the forbidden choice is undone: the text is
                // cleared and SelectedPostkorb becomes "-1", which re-enters this method, skips
                // the message because -1 fails the > -1 test, and turns Sofortnachricht off. With
                // the box disabled the value is kept and only the explanation is shown.
                if (PostkorbIsEnabled)
                {
                    text = "Der angemeldete Benutzer " + user + " verfügt nicht über das erforderliche Recht "
                           + "'Dokumente an Postkörbe anderer Benutzer senden', um Dokumente in den Postkorb " + korb + " zu senden. "
                           + "Das Recht kann vom Verwalter in der Benutzerverwaltung / Rechteverwaltung vergeben werden.";
                    postkorbBox.Text = string.Empty;
                    SelectedPostkorb = "-1";
                }
                else
                {
                    text = "Dokument liegt im Postkorb " + korb + ", an den nicht gesendet werden"
                           + " darf. Auswahl Postkorb daher nicht möglich.";
                    text += " Beim Überspeichern bleibt das Dokument in diesem Postkorb.";
                }
                // Shown after any reset above has completed, since the nested callback runs
                // synchronously.
                RARuntime.Instance.RAMsgBoxEx(text, "Postkorb", System.Windows.Forms.MessageBoxButtons.OK);
            }
            //Sofortnachricht aus
            SofortnachrichtIsEnabled = selectedKorb > -1;
            // Sofortnachricht needs a Postkorb; disabling it also unchecks it so no tick remains
            // set while it cannot be used.
            if (!SofortnachrichtIsEnabled)
            {
                IsCheckedSofortnachricht = false;
            }
        }

        public bool IsCheckedWebakte
        {
            get { return (bool)this.GetValue(IsCheckedWebakteProperty); }
            set { this.SetValue(IsCheckedWebakteProperty, value); }
        }

        //Focus setzen
        public void SetFocusToAktennummer()
        {
            // Lets the host return keyboard focus to the case file box; requires the template to
            // be applied.
            caseFileBox.Focus();
        }

        private static void OnIsCheckedWebaktePropertyChanged(DependencyObject d,
            DependencyPropertyChangedEventArgs e)
        {
            DocumentSaveDialogControl control = (DocumentSaveDialogControl)d;
            control.OnIsCheckedWebakteChanged();
        }

        private void OnIsCheckedWebakteChanged()
        {

        }

        public bool PostkorbIsEnabled
        {
            get { return (bool)this.GetValue(PostkorbIsEnabledProperty); }
            set { this.SetValue(PostkorbIsEnabledProperty, value); }
        }

        public bool PostkorbVisibility
        {
            get { return (bool)this.GetValue(PostkorbVisibilityProperty); }
            set { this.SetValue(PostkorbVisibilityProperty, value); }
        }

        public bool SofortnachrichtIsEnabled
        {
            get { return (bool)this.GetValue(SofortnachrichtIsEnabledProperty); }
            set { this.SetValue(SofortnachrichtIsEnabledProperty, value); }
        }

        public bool IsCheckedSofortnachricht
        {
            get { return (bool)this.GetValue(IsCheckedSofortnachrichtProperty); }
            set { this.SetValue(IsCheckedSofortnachrichtProperty, value); }
        }

        public bool VersandwegVisibility
        {
            get { return (bool)this.GetValue(VersandwegVisibilityProperty); }
            set { this.SetValue(VersandwegVisibilityProperty, value); }
        }

        // Model
        public ObservableCollection<DksRichtungObj> DksRichtungObjList
        {
            // Created on first read with the four directions in the fixed order Eingang, Ausgang,
            // Intern, Unbekannt.
            get
            {
                if (_dksRichtungObjList == null)
                {
                    _dksRichtungObjList = new ObservableCollection<DksRichtungObj>();
                    _dksRichtungObjList.Add(new DksRichtungObj(EingangAusgangModi.Eingang));
                    _dksRichtungObjList.Add(new DksRichtungObj(EingangAusgangModi.Ausgang));
                    _dksRichtungObjList.Add(new DksRichtungObj(EingangAusgangModi.Intern));
                    _dksRichtungObjList.Add(new DksRichtungObj(EingangAusgangModi.Unbekannt));
                }

                return _dksRichtungObjList;
            }
            set
            {
                if (_dksRichtungObjList == value)
                {
                    return;
                }

                _dksRichtungObjList = value;
            }
        }

        public ObservableCollection<DksKuerzelObj> DksKuerzelObjList
        {
            get
            {
                // The cached list is reused while the Kürzel collection's Count is unchanged; a
                // content change that keeps the count does not trigger a rebuild.
                if (_dksKuerzelObjList != null)
                {
                    if (dksCol.Count == _lastDksCount)
                    {
                        return _dksKuerzelObjList;
                    }
                }
                _lastDksCount = dksCol.Count;

                // getMaskenData returns one text block; it is split at carriage returns and the
                // first and last pieces are skipped, so only pieces 1 to Length-2 are read.
                string s = dksCol.getMaskenData("");
                if (s != null)
                {
                    _dksKuerzelObjList = new ObservableCollection<DksKuerzelObj>();

                    string[] lines = s.Split('\r');
                    for (int i = 1; i < lines.Length - 1; i++)
                    {
                        // After splitting at '\r', each following line starts with the '\n' of the
                        // CRLF; only such lines are taken, and each must hold at least three
                        // tab-separated fields: Kürzel, info text and color.
                        if (lines[i].StartsWith("\n"))
                        {
                            string kuerzel = lines[i].Split('\t')[0].Replace("\n", string.Empty);
                            string info = lines[i].Split('\t')[1];
                            string color = lines[i].Split('\t')[2]; //0 255 255 255 =ARGB

                            int number;
                            int[] split = { 0, 255, 255, 255 };
                            // A color is used only when it is exactly nine digits after trimming:
                            // it is read as three three-digit groups into split[1..3], and alpha
                            // is set to 255. Anything else keeps the default 0,255,255,255, a
                            // fully transparent white.
                            if (!(String.IsNullOrWhiteSpace(color)) && (color.Trim().Length == 9) && int.TryParse(color, out number))
                            {
                                color = color.Trim();
                                int singleArgument = -1;
                                for (int j = 1, argumentIndex = 0; j <= 3; j++)
                                {
                                    if (!int.TryParse(color.Substring(argumentIndex, 3), out singleArgument))
                                        break;
                                    argumentIndex = argumentIndex + 3;
                                    split[j] = singleArgument;
                                }
                                split[0] = 255;
                            }
                            // The groups go in reverse order: split[3] becomes red and split[1]
                            // blue. Example: "255128000" gives split[1..3] = 255,128,0 and the
                            // brush ARGB 255,0,128,255. The line index i becomes the entry's
                            // number.
                            _dksKuerzelObjList.Add(new DksKuerzelObj(i, kuerzel, info, new SolidColorBrush(Color.FromArgb((byte)split[0], (byte)(split[3]), (byte)(split[2]), (byte)(split[1])))));
                        }
                    }
                }

                // When getMaskenData returns null, the previous list (at first the empty one from
                // the constructor) is returned unchanged.
                return _dksKuerzelObjList;
            }
            set
            {
                if (_dksKuerzelObjList == value)
                {
                    return;
                }

                _dksKuerzelObjList = value;
            }
        }

        public ObservableCollection<BeteiligteTreeItem> BeteiligteSelectable
        {
            get { return _beteiligteSelectable; }
            // PropertyChanged is raised only when a different collection is assigned; edits inside
            // the collection rely on ObservableCollection's own notifications.
            set
            {
                if (_beteiligteSelectable == value)
                {
                    return;
                }

                _beteiligteSelectable = value;
                DoPropertyChanged("BeteiligteSelectable");
            }
        }

        public ObservableCollection<BeteiligteTreeItem> BeteiligtenList
        {
            get { return _beteiligtenList; }
            set
            {
                if (_beteiligtenList == value)
                {
                    return;
                }

                _beteiligtenList = value;
                DoPropertyChanged("BeteiligtenList");
            }
        }

        public string CaseFile
        {
            get { return _caseFile; }
            // Setting the file number also writes SelectedAkte, whose callback rebuilds the lists;
            // the direct UpdateBeteiligtenList call that follows returns early through the
            // file-and-pool cache when that load has already happened.
            set
            {
                if (_caseFile == value)
                {
                    return;
                }

                _caseFile = value;

                SelectedAkte = _caseFile;

                UpdateBeteiligtenList();

                DoPropertyChanged("CaseFile");
            }
        }

        public BeteiligteTreeItem BeteiligtenItem
        {
            get { return _beteiligtenItem; }
            // Choosing a participant object copies the box's current text into
            // SelectedBeteiligter, so the host receives the displayed label rather than the item;
            // needs the template applied.
            set
            {
                if (_beteiligtenItem == value)
                {
                    return;
                }

                _beteiligtenItem = value;
                SelectedBeteiligter = beteiligteBox.Text;
                DoPropertyChanged("BeteiligtenItem");
            }
        }

        public ObservableCollection<EpkBenutzer> EpkBenutzer
        {
            // Loaded on first read and kept; OnSelectedPostkorbChanged uses it to name users and
            // boxes.
            get { return _epkBenutzer ?? (_epkBenutzer = clsPostkorbBenutzer.GetPostkorbBenutzer(false, " ")); }
            set
            {
                if (_epkBenutzer == value)
                {
                    return;
                }

                _epkBenutzer = value;
            }
        }

        public ObservableCollection<string> Versandweg
        {
            // Filled from DksWegObj.DksWegList on first read and kept.
            get { return _versandweg ?? (_versandweg = DksWegObj.DksWegList()); }
            set
            {
                if (_versandweg == value)
                {
                    return;
                }

                _versandweg = value;
            }
        }

        public bool ClassicIconAnsicht
        {
            get { return _classicIconAnsicht; }
            set
            {
                if (_classicIconAnsicht != value)
                {
                    _classicIconAnsicht = value;
                    DoPropertyChanged("ClassicIconAnsicht");
                }
            }
        }

        /// <summary>
        /// The constructor sets this and the other visibility flags straight into their fields
        /// without notification; later changes through the setters notify bindings.
        /// </summary>
        public bool UnterordnerVisible
        {
            get { return _unterordnerVisible; }
            set
            {
                if (_unterordnerVisible != value)
                {
                    _unterordnerVisible = value;
                    DoPropertyChanged("UnterordnerVisible");
                }
            }
        }

        public bool VersandwegVisible
        {
            get { return _versandwegVisible; }
            set
            {
                if (_versandwegVisible != value)
                {
                    _versandwegVisible = value;
                    DoPropertyChanged("VersandwegVisible");
                }
            }
        }

        public bool SchlagwortVisible
        {
            get { return _schlagwortVisible; }
            set
            {
                if (_schlagwortVisible != value)
                {
                    _schlagwortVisible = value;
                    DoPropertyChanged("SchlagwortVisible");
                }
            }
        }

        public bool RubrikVisible
        {
            get { return _rubrikVisible; }
            set
            {
                if (_rubrikVisible != value)
                {
                    _rubrikVisible = value;
                    DoPropertyChanged("RubrikVisible");
                }
            }
        }

        // ctor
        public DocumentSaveDialogControl()
        {
            // All options are read once here; ini changes made while the control exists are not
            // picked up.
            dksCol = DKSKeyCollection.Instance;

            _lastBeAkte = string.Empty;
            _lastBePool = string.Empty;
            _lastBeEntry = string.Empty;

            // Starts with an empty Kürzel list so DksKuerzelObjList has a collection to return
            // even when the first load yields no data.
            _dksKuerzelObjList = new ObservableCollection<DksKuerzelObj>() { };
             //Für Einstellung vorhandene (geöffnete) Akte ohne DMS Zugang nicht verschieben
            bool disableMoveOption = checkSelvolio1();

            // Both ini files lie in the benutzer folder below the pool path.
            GlobalIniPoolPathFileName = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"benutzer\global.ini";
            EloAktIniFileName = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + @"benutzer\32eloakt.ini.neu";
            //Einlesen der Optionen
            IniReader iniout = new IniReader(EloAktIniFileName, false, false);

            // ClassicIconAnsicht is the inverse of the ViewStyle switch, so a missing entry
            // (default false) turns it on.
            _classicIconAnsicht = !RARuntime.Instance.RAGetProfileBoolean("E-Akte", "ViewStyle", false, GlobalIniPoolPathFileName);
            // Subfolders default to on unless checkSelvolio1 returns true.
            _unterordnerVisible = RARuntime.Instance.RAGetProfileBoolean("Allgemein", "UseSubdirs", (disableMoveOption ? 0 : 1) != 0, EloAktIniFileName);
            // The Rubrik and Schlagwort fields show unless their entry is present and not exactly
            // "1"; the key read for Rubrik is "Rubik".
            _rubrikVisible = iniout.get_Entry("Allgemein", "Rubik", "1", StringComparison.OrdinalIgnoreCase).Value == "1";
            _schlagwortVisible = iniout.get_Entry("Allgemein", "SchW", "1", StringComparison.OrdinalIgnoreCase).Value == "1";
        }

        private static bool checkSelvolio1()
        {
            // True when RARMXStatus has the 512 bit set or the text from get_RADat(659) contains
            // "ra1" in any case; the constructor uses it only to switch the UseSubdirs default to
            // off.
            return ((int)RARuntime.Instance.RARMXStatus & 512) == 512 || RARuntime.Instance.get_RADat(659).ToLower().Contains("ra1");
        }
        // Property Changed + DP Changed
        static DocumentSaveDialogControl()
        {
            // String selections default to "" rather than null, so callbacks such as
            // OnSelectedRubrikChanged see an empty string until the host sets a value.
            SelectedAkteProperty =
                DependencyProperty.Register("SelectedAkte",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedAktePropertyChanged)));

            PoolProperty =
                DependencyProperty.Register("Pool",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnPoolPropertyChanged)));

            // DateTime.Now is evaluated once, when the type is initialised, so every instance
            // shares that moment as its default until SelectedDatum is set.
            SelectedDatumProperty =
                DependencyProperty.Register("SelectedDatum",
                    typeof(DateTime),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(DateTime.Now, new PropertyChangedCallback(OnSelectedDatumPropertyChanged)));

            SelectedDksKuerzelProperty =
                DependencyProperty.Register("SelectedDksKuerzel",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedDksKuerzelPropertyChanged)));

            SelectedDksWegProperty =
                DependencyProperty.Register("SelectedDksWeg",
                    typeof(int),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(0, new PropertyChangedCallback(OnSelectedDksWegPropertyChanged)));


            SelectedDksRichtungProperty =
                DependencyProperty.Register("SelectedDksRichtung",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedDksRichtungPropertyChanged)));

            SelectedBeteiligterProperty =
                DependencyProperty.Register("SelectedBeteiligter",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedBeteiligterPropertyChanged)));

            SelectedBemerkungProperty =
                DependencyProperty.Register("SelectedBemerkung",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedBemerkungPropertyChanged)));

            SelectedSchlagwortProperty =
                DependencyProperty.Register("SelectedSchlagwort",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedSchlagwortPropertyChanged)));

            SelectedRubrikProperty =
                DependencyProperty.Register("SelectedRubrik",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedRubrikPropertyChanged)));

            SelectedUnterordnerProperty =
                DependencyProperty.Register("SelectedUnterordner",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedUnterordnerPropertyChanged)));

            SelectedDokumentStatusProperty =
                DependencyProperty.Register("SelectedDokumentStatus",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedDokumentStatusPropertyChanged)));

            SelectedPostkorbProperty =
                DependencyProperty.Register("SelectedPostkorb",
                    typeof(string),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata("", new PropertyChangedCallback(OnSelectedPostkorbPropertyChanged)));

            IsCheckedWebakteProperty =
                DependencyProperty.Register("IsCheckedWebakte",
                    typeof(bool),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(false, new PropertyChangedCallback(OnIsCheckedWebaktePropertyChanged)));

            // These five carry no callbacks: Postkorb starts enabled but hidden, Sofortnachricht
            // enabled and checked, Versandweg visible.
            PostkorbIsEnabledProperty =
                DependencyProperty.Register("PostkorbIsEnabled",
                    typeof(bool),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(true));

            PostkorbVisibilityProperty =
                DependencyProperty.Register("PostkorbVisibility",
                    typeof(bool),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(false));

            SofortnachrichtIsEnabledProperty =
                DependencyProperty.Register("SofortnachrichtIsEnabled",
                    typeof(bool),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(true));

            IsCheckedSofortnachrichtProperty =
                DependencyProperty.Register("IsCheckedSofortnachricht",
                    typeof(bool),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(true));

            VersandwegVisibilityProperty =
                DependencyProperty.Register("VersandwegVisibility",
                    typeof(bool),
                    typeof(DocumentSaveDialogControl),
                    new PropertyMetadata(true));

            // Points the default style key at this type, so the look and the named parts come from
            // the style defined for DocumentSaveDialogControl.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(DocumentSaveDialogControl), new FrameworkPropertyMetadata(typeof(DocumentSaveDialogControl)));
        }

        /// <summary>
        /// Rebuilds BeteiligteSelectable (flat list for picking) and BeteiligtenList (tree grouped
        /// by kind) for the current file and pool. After the first call both collections are
        /// cleared and refilled in place, so bindings keep the same instances. An exception is
        /// logged and leaves whatever was filled so far.
        /// </summary>
        private void UpdateBeteiligtenList()
        {
            try
            {
                if (BeteiligteSelectable == null || BeteiligtenList == null)
                {
                    BeteiligteSelectable = new ObservableCollection<BeteiligteTreeItem>();
                    BeteiligtenList = new ObservableCollection<BeteiligteTreeItem>();
                }

                // Nothing is reloaded while file and pool match the last load; a null file also
                // returns, after the empty collections above exist.
                if (SelectedAkte == null || (SelectedAkte.Equals(_lastBeAkte) && Pool.Equals(_lastBePool)))
                {
                    return;
                }

                // The cache keys are stored before loading, so a file that cannot be read is not
                // retried until file or pool changes.
                _lastBeAkte = SelectedAkte;
                _lastBePool = Pool;

                BeteiligtenList.Clear();
                BeteiligteSelectable.Clear();

                clsAkte oAkte = new clsAkte();
                // The file is read read-only from the given pool; when none is found the lists
                // stay empty.
                oAkte = new clsAktenroutinen() { sAlternativerPool = Pool }.getakte_net(SelectedAkte, clsAktenroutinen.raEnumlleseart.AnzeigeReadOnly, false);
                if (oAkte == null)
                {
                    return;
                }

                // A blank first entry lets the user pick no participant; it belongs only to the
                // flat list.
                BeteiligteTreeItem nonParty = new BeteiligteTreeItem();
                BeteiligteSelectable.Add(nonParty);

                // Five header groups in this insertion order; each participant is routed into one
                // of them.
                Dictionary<RABeteiligtenArt, List<BeteiligteTreeItem>> headerRoot = new Dictionary<RABeteiligtenArt, List<BeteiligteTreeItem>>();
                headerRoot.Add(RABeteiligtenArt.Mandant, new List<BeteiligteTreeItem>());
                headerRoot.Add(RABeteiligtenArt.RS, new List<BeteiligteTreeItem>());
                headerRoot.Add(RABeteiligtenArt.Gegner, new List<BeteiligteTreeItem>());
                headerRoot.Add(RABeteiligtenArt.Gericht, new List<BeteiligteTreeItem>());
                headerRoot.Add(RABeteiligtenArt.Weiterer, new List<BeteiligteTreeItem>());

                RABeteiligtenArt last = RABeteiligtenArt.keine;
                for (int index = 0; index < oAkte.colAktenbeteiligte.Count; index++)
                {
                    if (index >= oAkte.colAktenbeteiligte.Count)
                    {
                        //collection changed
                        break;
                    }
                    clsAktenbeteiligter item = oAkte.colAktenbeteiligte[index];

                    // Deactivated participants are left out of both lists.
                    if (item.bDeaktiviert)
                    {
                        continue;
                    }

                    BeteiligteTreeItem itemParty = CreateParty(item);
                    // Kinds without their own group are folded in: Richter, Sachverständiger,
                    // Staatsanwaltschaft and Kuendigungsgegner join Gegner; Anwalt,
                    // Arbeitsrichter, KuendigenderArbeitnehmer and Anwalt_kündigender join
                    // Mandant; any other kind joins the group of the participant handled just
                    // before it.
                    if (!headerRoot.ContainsKey(item.lBeteiligtenArt))
                    {
                        if (item.lBeteiligtenArt == RABeteiligtenArt.Richter ||
                            item.lBeteiligtenArt == RABeteiligtenArt.Sachverständiger ||
                            item.lBeteiligtenArt == RABeteiligtenArt.Staatsanwaltschaft ||
                            item.lBeteiligtenArt == RABeteiligtenArt.Kuendigungsgegner)
                        {
                            headerRoot[RABeteiligtenArt.Gegner].Add(itemParty);
                            last = RABeteiligtenArt.Gegner;
                            BeteiligteSelectable.Add(itemParty);
                        }
                        else if (item.lBeteiligtenArt == RABeteiligtenArt.Anwalt ||
                            item.lBeteiligtenArt == RABeteiligtenArt.Arbeitsrichter ||
                            item.lBeteiligtenArt == RABeteiligtenArt.KuendigenderArbeitnehmer ||
                            item.lBeteiligtenArt == RABeteiligtenArt.Anwalt_kündigender)
                        {
                            headerRoot[RABeteiligtenArt.Mandant].Add(itemParty);
                            last = RABeteiligtenArt.Mandant;
                            BeteiligteSelectable.Add(itemParty);
                        }
                        else
                        {
                            //unbekannte Beteiligteart
                            headerRoot[last].Add(itemParty);
                            BeteiligteSelectable.Add(itemParty);
                        }
                    }
                    else
                    {
                        headerRoot[item.lBeteiligtenArt].Add(itemParty);
                        last = item.lBeteiligtenArt;
                        BeteiligteSelectable.Add(itemParty);
                    }

                    //Vertreter suchen
                    List<BeteiligteTreeItem> vertreter = CheckForVertreter(itemParty, last, item);
                    // Representatives are added right after their principal, in the same group and
                    // in the flat list.
                    if (vertreter != null)
                    {
                        foreach (BeteiligteTreeItem vert in vertreter)
                        {
                            headerRoot[last].Add(vert);
                            BeteiligteSelectable.Add(vert);
                        }
                    }
                }

                //HeaderItems zusammensuchen
                for (int index = 0; index < headerRoot.Count; index++)
                {
                    if (index >= headerRoot.Count)
                    {
                        //collection changed
                        break;
                    }
                    // Each group gets a header node from CreateParty(kind) with its members as
                    // children; groups left empty produce no header.
                    KeyValuePair<RABeteiligtenArt, List<BeteiligteTreeItem>> pair = headerRoot.ToList()[index];

                    BeteiligteTreeItem party = CreateParty(pair.Key);
                    for (int rang = 0; rang < pair.Value.Count; rang++)
                    {
                        if (rang >= pair.Value.Count)
                        {
                            break;
                        }
                        BeteiligteTreeItem vip = pair.Value[rang];

                        // Parent links each member to its header node in the tree.
                        vip.Parent = party;
                        party.Children.Add(vip);
                    }
                    if (party.Children.Count > 0)
                    {
                        BeteiligtenList.Add(party);
                    }
                }

                _lastBeEntry = string.Empty;
            }
            catch (Exception ex)
            {
                WriteLogFile("UpdateBeteiligtenList-" + ex.ToString());
            }
        }

        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Header captions per group kind; other kinds get an empty caption, which
        /// UpdateBeteiligtenList never asks for since it only walks its five groups.
        /// </summary>
        private BeteiligteTreeItem CreateParty(RABeteiligtenArt ba)
        {
            switch (ba)
            {
                case RABeteiligtenArt.Gegner:
                    return new BeteiligteTreeItem(null, "Gegner", null);
                case RABeteiligtenArt.Gericht:
                    return new BeteiligteTreeItem(null, "Behörden/Gerichte", null);
                case RABeteiligtenArt.Weiterer:
                    return new BeteiligteTreeItem(null, "Weitere Beteiligte", null);
                case RABeteiligtenArt.Mandant:
                    return new BeteiligteTreeItem(null, "Mandant/Auftraggeber", null);
                case RABeteiligtenArt.RS:
                    return new BeteiligteTreeItem(null, "Rechtsschutz", null);
                default:
                    return new BeteiligteTreeItem(null, "", null);
            }
        }

        /// <summary>
        /// Builds one participant: name from its address record, Id from its Kennzeichen, or else M
        /// or G plus rank for clients and opponents. Ids end with a space and are compared after
        /// Trim. Example: a client of rank 2 without Kennzeichen gets "M2 "; other kinds without
        /// Kennzeichen keep a null Id and are never matched by Kürzel.
        /// </summary>
        private BeteiligteTreeItem CreateParty(clsAktenbeteiligter item)
        {
            BeteiligteTreeItem bt = new BeteiligteTreeItem();
            Adresse adr = GetAdress(item.lAdressnummer.ToString(), Pool);

            if (adr != null)
            {
                bt.Name = adr.Vor_Nachname;
            }

            if (!string.IsNullOrEmpty(item.sKennzeichen))
            {
                bt.Id = item.sKennzeichen + " ";
            }
            else if (item.lBeteiligtenArt == RABeteiligtenArt.Mandant)
            {
                bt.Id = "M" + item.lRangfolge.ToString() + " ";
            }
            else if (item.lBeteiligtenArt == RABeteiligtenArt.Gegner)
            {
                bt.Id = "G" + item.lRangfolge.ToString() + " ";
            }

            return bt;
        }


        /// <summary>
        /// Reads one address by number from the given pool path into a fresh Adresse passed by
        /// reference.
        /// </summary>
        private Adresse GetAdress(string adressNr, string poolPath)
        {
            AdressenClass adrClass = new AdressenClass();
            Adresse adr = new Adresse();
            adrClass.AdressDLL_NeuerDatenPath = poolPath;
            adrClass.GetAdresse(adressNr, ref adr, "", "", true, true);
            return adr;
        }

        /// <summary>
        /// Reads the participant's address and turns its comma-separated Ver field into
        /// representative items: only entries starting with "A" count, and the first run of digits
        /// in each is the representative's address number. Example: Ver "A17,X3,A204" yields items
        /// for addresses 17 and 204. Each copies the principal's Id, so a Kürzel match reaches the
        /// principal first because it is listed earlier.
        /// </summary>
        private List<BeteiligteTreeItem> CheckForVertreter(BeteiligteTreeItem parent, RABeteiligtenArt beteiligtenArt, clsAktenbeteiligter item)
        {
            List<BeteiligteTreeItem> items;

            int searchAdress = item.lAdressnummer;
            Adresse adr = GetAdress(searchAdress.ToString(), Pool);

            if (adr == null)
            {
                return null;
            }

            if (string.IsNullOrEmpty(adr.Ver))
            {
                return null;
            }

            string[] vertreters = adr.Ver.Split(',');
            items = new List<BeteiligteTreeItem>();

            foreach (string vertreter in vertreters)
            {
                if (vertreter.StartsWith("A"))
                {
                    BeteiligteTreeItem item2 = new BeteiligteTreeItem();

                    string adressStr = System.Text.RegularExpressions.Regex.Match(vertreter, @"\d+").Value;
                    Adresse vertreterAdr = GetAdress(adressStr, Pool);

                    if (adr != null)
                    {
                        item2.Name = vertreterAdr.Vor_Nachname;
                    }

                    // Zusatz marks the item as a representative while Name keeps the
                    // representative's own name.
                    item2.Zusatz = " (Vertreter)";
                    item2.Id = parent.Id;
                    items.Add(item2);
                }
            }

            return items;
        }

        /// <summary>
        /// Selects in beteiligteBox the first participant whose trimmed Id equals
        /// SelectedDksKuerzel; does nothing before the lists or the template exist and leaves the
        /// selection unchanged when nothing matches.
        /// </summary>
        private void ChangesAbsenderFromDkz()
        {
            if (this.BeteiligteSelectable == null)
            {
                return;
            }
            foreach (BeteiligteTreeItem item in BeteiligteSelectable)
            {
                if (item.Id != null)
                {
                    if (this.SelectedDksKuerzel == item.Id.Trim())
                    {
                        if (this.beteiligteBox == null)
                        {
                            return;
                        }
                        this.beteiligteBox.SelectedItem = item;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same error-panel hiding as in DocumentSaveDialogControl_Loaded, for the date box passed
        /// as sender.
        /// </summary>
        private void RaDateTimeBoxDt_Loaded(object sender, RoutedEventArgs e)
        {
            FrameworkElement errorPanel;
            errorPanel = Utilities.GetDescendantFromName(sender as DependencyObject, "ErrorPanel");
            errorPanel.Height = 0;
            (errorPanel.ToolTip as ToolTip).Height = 0;
        }

        /// <summary>
        /// Preselects the folder whose Id equals SelectedUnterordner, like ComboTree_Loaded but
        /// without expanding the folders.
        /// </summary>
        private void ComboTreeOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            if (this.SelectedUnterordner != null && SelectedAkte != null)
            {
                foreach (Folder folder in this.comboTree.UnterordnerSelectable)
                {
                    if (folder.Id == this.SelectedUnterordner)
                    {
                        this.comboTree.SelectedItem = folder;
                    }
                }
            }
        }

        /// <summary>
        /// Re-assigns CaseFile from SelectedAkte; the setter returns at once when the value is
        /// unchanged.
        /// </summary>
        private void CaseFileBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            CaseFile = SelectedAkte;
        }

        /// <summary>
        /// Shows the stored sender text when no entry is selected.
        /// </summary>
        private void BeteiligteBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            if (!string.IsNullOrEmpty(this.SelectedBeteiligter))
            {
                if (this.beteiligteBox.SelectedIndex == -1)
                {
                    this.beteiligteBox.Text = this.SelectedBeteiligter;
                }
            }
        }

        private void DksKuerzelBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            //Zurordnung Absender anhand Dokumentenkuerzel
            if (!string.IsNullOrEmpty(this.SelectedDksKuerzel))
            {
                ChangesAbsenderFromDkz();
            }
        }

        /// <summary>
        /// Per-box versions of the seeding in DocumentSaveDialogControl_Loaded for Bemerkung,
        /// Schlagwort, Rubrik and status: each loads its stored value and, when no list entry
        /// matches, shows the selected value as text.
        /// </summary>
        private void BemerkungComfoBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            if (!string.IsNullOrEmpty(this.SelectedBemerkung))
            {
                InitializComfoBox("Bemerkung");
                if (bemerkungComfoBox.SelectedIndex == -1)
                {
                    bemerkungComfoBox.Text = (bemerkungComfoBox.SelectedValue == null) ? string.Empty : bemerkungComfoBox.SelectedValue.ToString();
                }
            }
        }

        private void SchlagwortComfoBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            InitializComfoBox("Schlagwort");
            if (schlagwortComfoBox.SelectedIndex == -1)
            {
                schlagwortComfoBox.Text = schlagwortComfoBox.SelectedValue.ToString();
            }
        }

        private void RubrikComfoBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            InitializComfoBox("Rubrik");

            if (rubrikComfoBox != null)
            {
                if (rubrikComfoBox.SelectedIndex == -1)
                {
                    rubrikComfoBox.Text = rubrikComfoBox.SelectedValue == null ? string.Empty : rubrikComfoBox.SelectedValue.ToString();
                }
            }
        }

        private void DokumentstatusComfoBoxOnLoaded(object sender, RoutedEventArgs routedEventArgs)
        {
            InitializComfoBox("DokumentStatus");

            if (dokumentstatusComfoBox != null)
            {
                if (dokumentstatusComfoBox.SelectedIndex == -1)
                {
                    dokumentstatusComfoBox.Text = dokumentstatusComfoBox.SelectedValue == null ? string.Empty : dokumentstatusComfoBox.SelectedValue.ToString();
                }
            }
        }

        /// <summary>
        /// Enter without modifiers moves focus to the next element in tab order and marks the key
        /// handled so the box does not act on it too; Enter with any modifier passes through.
        /// </summary>
        private void Control_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return && Keyboard.Modifiers == ModifierKeys.None)
            {
                TraversalRequest tRequest = new TraversalRequest(FocusNavigationDirection.Next);
                UIElement keyboardFocus = Keyboard.FocusedElement as UIElement;
                if (keyboardFocus != null)
                {
                    keyboardFocus.MoveFocus(tRequest);
                    e.Handled = true;
                }
            }
        }

        private void Kuerzel_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return && Keyboard.Modifiers == ModifierKeys.None)
            {
                if (beteiligteBox == null) { return; }
                e.Handled = true;
                beteiligteBox.Focus();
            }
        }

        /// <summary>
        /// Enter moves to the Kürzel box without marking the key handled, so the direction box
        /// still processes the Enter.
        /// </summary>
        private void DksWeg_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return && Keyboard.Modifiers == ModifierKeys.None)
            {
                if (dksKuerzelBox == null) { return; }
                dksKuerzelBox.Focus();
            }
            else if (e.Key == Key.Tab && Keyboard.Modifiers == ModifierKeys.None)
            {
                // Tab is swallowed and replaced by a synthetic Return raised on the focused
                // element; when that element is inside the direction box, the Return bubbles back
                // into this handler and moves focus to the Kürzel box.
                e.Handled = true;
                //Tab Richtung-Kuerzel geht nicht, um SelectedKuerzel zu übertragen
                Keyboard.FocusedElement.RaiseEvent(
                    new KeyEventArgs(Keyboard.PrimaryDevice, PresentationSource.FromVisual((Visual)Keyboard.FocusedElement), 0, Key.Return) { RoutedEvent = Keyboard.KeyDownEvent });//hier Uebertragung Kuerzel
            }
        }

        /// <summary>
        /// Fixed Enter order for these boxes: Schlagwort to Rubrik, Rubrik to Versandweg, status to
        /// Postkorb, each marking the key handled.
        /// </summary>
        private void Schlagwort_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return && Keyboard.Modifiers == ModifierKeys.None)
            {
                if (rubrikComfoBox == null) { return; }
                e.Handled = true;
                rubrikComfoBox.Focus();
            }
        }

        private void Rubrik_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return && Keyboard.Modifiers == ModifierKeys.None)
            {
                if (versandwegBox == null) { return; }
                e.Handled = true;
                versandwegBox.Focus();
            }
        }

        private void Dokumentstatus_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return && Keyboard.Modifiers == ModifierKeys.None)
            {
                if (postkorbBox == null) { return; }
                e.Handled = true;
                postkorbBox.Focus();
            }
        }
        //ComboBoxen + Datum Featured übernahme
        private void BemerkungComfoBox_PreviewLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            this.SelectedBemerkung = bemerkungComfoBox.Text;
        }
        /// <summary>
        /// The displayed text, not the selected item, goes into SelectedBeteiligter, so typed free
        /// text is kept.
        /// </summary>
        private void BeteiligteBox_PreviewLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            this.SelectedBeteiligter = beteiligteBox.Text;
        }
        private void DokumentstatusComfoBox_PreviewLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
        }
        private void RubrikComfoBox_PreviewLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
        }
        private void SchlagwortComfoBox_PreviewLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            this.SelectedSchlagwort = schlagwortComfoBox.Text;
        }

        /// <summary>
        /// The handler is copied to a local first, so one removed between the check and the call
        /// cannot lead to a null call.
        /// </summary>
        private void DoPropertyChanged(string name)
        {
            var handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
        /// <summary>
        /// Selects the entry in one box that matches its stored value. The switch picks the box and
        /// writes the stored value into SelectedValue; the shared part then resolves that value
        /// against the mask definition lines to a SelectedIndex. An unknown name leaves box as a
        /// fresh, empty instance, so nothing further happens.
        /// </summary>
        private void InitializComfoBox(string comfoname)
        {
            char[] separator = { '\t' };
            string[] sSplit;
            RaComfoBoxEx box = new RaComfoBoxEx();

            switch (comfoname)
            {
                case "Schlagwort":
                    box = schlagwortComfoBox;
                    schlagwortComfoBox.SelectedValue = SelectedSchlagwort;
                    break;
                case "Rubrik":
                    box = rubrikComfoBox;
                    // An empty Rubrik leaves the box's current value untouched.
                    if (!string.IsNullOrEmpty(this.SelectedRubrik))
                    {
                        rubrikComfoBox.SelectedValue = SelectedRubrik;
                    }
                    break;
                case "Bemerkung":
                    box = bemerkungComfoBox;
                    bemerkungComfoBox.SelectedValue = SelectedBemerkung;
                    break;
                case "DokumentStatus":
                    {
                        try
                        {
                            // Walks the status rows comparing the second column with
                            // SelectedDokumentStatus and uses the count of rows passed, starting
                            // from -1, as the index; errors here are ignored so the shared part
                            // still runs.
                            box = dokumentstatusComfoBox;
                            int count = -1;
                            foreach (DataRow Row in dokumentstatusComfoBox.DisplayEntries.Rows)
                            {
                                if (Row.ItemArray[1].ToString() == this.SelectedDokumentStatus)
                                {
                                    break;
                                }
                                count += 1;
                            }
                            dokumentstatusComfoBox.SelectedIndex = count;
                           
                        }
                        catch (Exception)
                        {

                        }
                    }
                    break;
            }

            // Only string values are resolved; a null or non-string SelectedValue skips the mask
            // lookup.
            if (!string.IsNullOrEmpty(box.SelectedValue as string))
            {
                try
                {
                    var maskData = Selvolio.RaComfoBox.DataProvider.Model.RaComfoBoxDefinitionServiceFactory.Create(box.MaskId).GetDefinitionById(box.MaskId);
                    
                    // Only the part before the first tab is matched against the lines.
                    sSplit = box.SelectedValue.ToString().Split(separator);

                    // Several lines starting with the value: the one equal to it ignoring case is
                    // chosen, else the selection stays. Example: "Brief" with lines Brief,
                    // Briefkopf, Akte picks index 0. Exactly one line starting with it: that
                    // line's index is used even if it only shares the prefix.
                    if (maskData.Lines.Count(l => l.StartsWith(sSplit[0])) > 1)
                    {
                        //More to one entrys starting with the input
                        var correctLine = maskData.Lines.FirstOrDefault(l => l.Equals(sSplit[0], System.StringComparison.OrdinalIgnoreCase));
                        if (correctLine != null)
                        {
                            box.SelectedIndex = maskData.Lines.ToList().IndexOf(correctLine);
                        }
                    }
                    else if (maskData.Lines.Count(l => l.StartsWith(sSplit[0])) == 1)
                    {
                        //One entry starts with the input
                        var correctLine = maskData.Lines.FirstOrDefault(l => l.StartsWith(sSplit[0]));
                        if (correctLine != null)
                        {
                            box.SelectedIndex = maskData.Lines.ToList().IndexOf(correctLine);
                        }
                    }

                    if (comfoname.Equals("Rubrik"))
                    {
                        // A Rubrik entry with an empty second column counts as no Rubrik unless
                        // the mask defines a default value; the label then shows the box text.
                        if (rubrikComfoBox.SelectedItem != null && string.IsNullOrEmpty(rubrikComfoBox.SelectedItem.Row.ItemArray[1].ToString())
                               && string.IsNullOrEmpty(maskData.DefaultValue))
                        {
                            rubrikComfoBox.SelectedItem = null;
                            rubrikComfoBox.SelectedIndex = -1;
                        }
                        box = rubrikComfoBox;
                        rubrikText.Text = box.Text;
                    }
                }
                catch (Exception ex)
                {
                    WriteLogFile("InitializComfoBox-"+ex.ToString());
                }
            }
        }

        /// <summary>
        /// Appends one time-stamped line to a per-day file in the configured log path; the day in
        /// yyyyMMdd form is part of the file name, so a new file starts each day.
        /// </summary>
        private void WriteLogFile(string logMessage)
        {
            string destination = RARuntime.Instance.RAPlatz.LogfilePath;       // 'wohin?
            string testDateiname = @"\WPFSaveDialog_";   // 'Dateiname
            using (StreamWriter sw = new StreamWriter(destination + testDateiname + DateTime.Now.ToString("yyyyMMdd") + ".LOG", true))
            {
                sw.WriteLine(DateTime.Now.ToString() + "-" + logMessage);
            }
        }
    }
}
