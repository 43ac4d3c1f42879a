using Infragistics.Collections;
using Infragistics.Controls.Editors;
using Infragistics.Controls.Editors.Primitives;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Media.TextFormatting;
using System.Windows.Shapes;
using System.Windows.Threading;
using Forms = System.Windows.Forms;
using Microsoft.Win32;
using Selvolio.Central.Ui.Dialogs;
using Selvolio.MasterData.DataProvider.Model;
using Selvolio.MasterData.DataProvider.Service;
using Selvolio.MasterData.View.Controls;
using Selvolio.MasterData.View.Converters;
using Selvolio.Shared.Input;
using Selvolio.Shared.ViewModel.Commands;
using galvolin.common.ramain;
using galvolin.stm;

namespace Selvolio.MasterData.View.Controls
{
    public class RaCaseFileNumberBox : XamComboEditor
    {
        /// <summary>
        /// Delay for the keyboard timer. Each keystroke restarts an 80 ms countdown, so a search is
        /// sent only after typing pauses for that long.
        /// </summary>
        private const int KeyboardDelayMiliSeconds = 80;
        /// <summary>
        /// Template part name read by SetupNoteButton. If the template has no such part, the note
        /// button setup returns without doing anything.
        /// </summary>
        private const string PART_NoteButton = "PART_btnNote";
        /// <summary>
        /// Template part name of the arrow path inside the recent button. Its fill and rotation
        /// show whether sub case files exist and whether their menu is open.
        /// </summary>
        private const string PART_btnRecentPath = "PART_btnRecentPath";
        #region members
        /// <summary>
        /// Data service used by all loads and searches. Its CaseFiles collection is the
        /// ItemsSource, so clearing it or adding to it changes the dropdown directly. Callers copy
        /// PoolName into it before each load so the load uses the control's current pool.
        /// </summary>
        private CaseFileS _Service;
        /// <summary>
        /// Set to true while OnTextChanged or OnSearchCompleted writes the chosen number back into
        /// the text box. The TextChanged that this write raises then sees the flag and starts no
        /// new search.
        /// </summary>
        private bool _selectionCompleted;
        /// <summary>
        /// Delay timer for searches. Its Tag carries the latest search text until the tick hands
        /// that text to the service.
        /// </summary>
        private DispatcherTimer _keyBoardTimer;
        /// <summary>
        /// Hook source of the hosting window, taken on Loaded so that WM_COPYDATA reaches WndProc.
        /// Its handle is also the fallback owner handle for the note program when the control has
        /// no WPF Window.
        /// </summary>
        private HwndSource hwndSource;
        /// <summary>
        /// Normalises typed numbers. Its result says whether the text needed a change and what the
        /// corrected text is.
        /// </summary>
        private Helpers.ICaseFileNrCorrector caseFileNrCorrector;
        /// <summary>
        /// Inner text box from the template part "TextBoxPresenter". It holds the typed text and
        /// stays null until OnApplyTemplate has run, so most handlers depend on the template being
        /// applied.
        /// </summary>
        private SpecializedTextBox _specializedTextBox;
        /// <summary>
        /// Watermark text block, fetched only when extended info is shown. Otherwise it stays null,
        /// and the uses outside OnApplyTemplate check for that.
        /// </summary>
        private TextBlock _watermarkTextBlock;
        private Popup _popup;
        /// <summary>
        /// Popup with the on-screen numpad. Mouse or touch down opens it when TouchBehaviour is on;
        /// a key press, a move of the main window or a loss of focus closes it.
        /// </summary>
        private Popup _numpad;
        private string _loadedCaseFile = string.Empty;
        /// <summary>
        /// Fifteen numpad buttons named NumpadButton0 to NumpadButton14. Buttons 0 to 9 carry
        /// digits or letter groups, button 10 supplies the digit font size, and the font weight of
        /// buttons 13 and 14 marks the active mode.
        /// </summary>
        private Button[] _numpadButton = new Button[15];
        /// <summary>
        /// Multi-tap timer for the letter keys. Its Tag holds the letter chosen so far; if no
        /// further tap comes within 500 ms, the tick inserts that letter.
        /// </summary>
        private DispatcherTimer _tmrNumpadButtonClick = new DispatcherTimer();
        /// <summary>
        /// Number used by the last sub case file lookup in OnTextChanged. RefreshCurrentResults
        /// reuses it to rebuild the list.
        /// </summary>
        private string lastSearchCaseFileNumber = string.Empty;
        /// <summary>
        /// Last trimmed text handled by OnTextChanged. While it is still empty, a valid number is
        /// loaded directly instead of being searched.
        /// </summary>
        private string _previousText = string.Empty;
        /// <summary>
        /// Timer for the space-key shortcut that appends a year suffix. Its Tag counts space
        /// presses that follow each other within 500 ms.
        /// </summary>
        private DispatcherTimer _spacetimer = new DispatcherTimer() { Interval = TimeSpan.FromMilliseconds(500), Tag = 0 };

        #endregion
        #region constructors
        /// <summary>
        /// Static setup. It points the default style key at this type so the control's own themed
        /// template is used, and it reads once from the runtime whether extended info is shown. If
        /// that read fails, the flag stays false and the error only goes to the console.
        /// </summary>
        static RaCaseFileNumberBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaCaseFileNumberBox), new FrameworkPropertyMetadata(typeof(RaCaseFileNumberBox)));
            try
            {
                isShowingExtendedInfo = RARuntime.Instance.get_RADat(249).Contains("Q");
            }
            catch (Exception ex)
            {
                Console.WriteLine("error loading isShowingExtendedInfo " + ex?.ToString());
            }
        }

        /// <summary>
        /// Instance setup. It wires the delay timer and the focus handlers, lets the user type
        /// values that are not in the list, binds the dropdown to the service collection and
        /// subscribes to the completion of its async searches. The window handle and the message
        /// hook need the visual tree, so they wait for Loaded.
        /// </summary>
        public RaCaseFileNumberBox()
        {
            _Service = new CaseFileS();
            _keyBoardTimer = new DispatcherTimer();
            _keyBoardTimer.Tick += _keyBoardTimer_Tick;
            _keyBoardTimer.Interval = TimeSpan.FromMilliseconds(KeyboardDelayMiliSeconds);

            GotKeyboardFocus += OnGotKeyboardFocus;
            LostKeyboardFocus += OnLostKeyboardFocus;
            // The editor does not filter its own items. The list shows exactly what the service
            // has put into CaseFiles.
            this.AllowFiltering = false;
            // Typed text that matches no item is accepted, so the text box can hold a number
            // before any search result exists.
            this.CustomValueEnteredAction = CustomValueEnteredActions.Allow;
            this.PropertyChanged += OnPropertyChanged;
            // Starting background brush, taken from the service's call with no arguments.
            // OnTextChanged restores this brush when fewer than two characters remain.
            EditAreaBackground = _Service.CaseFileBrush();
            this.ItemsSource = _Service.CaseFiles;
            // Results of LoadAsync arrive in OnSearchCompleted, which decides whether to take a
            // single result directly or to open the list.
            _Service.LoadAsyncCompleted += OnSearchCompleted;
            
            caseFileNrCorrector = new Helpers.CaseFileNrCorrector();

            // Loaded can fire more than once. SetupWndProcHandler adds the hook only while
            // hwndSource is null, but the formatted window handle is computed again each time.
            Loaded += (sender, args) =>
            {
                SetFormattedWindowHandle();
                SetupWndProcHandler();
            };
        }  
        #endregion

        #region properties
        /// <summary>
        /// Creates a command on first use that rebuilds the current sub case file list.
        /// FillCasefileResults reads ShowAbgelegteAkten, so running the command applies a changed
        /// setting to the list already shown. A setter can replace the command.
        /// </summary>
        public ICommand SortAbgelegteAktenCommand
        {
            get
            {
                if (_sortAbgelegteAktenCommand == null)
                    _sortAbgelegteAktenCommand = new RelayCommand(
                        () => 
                        {
                            RefreshCurrentResults();
                        }
                    );
                return _sortAbgelegteAktenCommand;
            }
            set
            {
                _sortAbgelegteAktenCommand = value;
            }
        }

        public ICommand UsingHintCommand { get; set; }

        /// <summary>
        /// Two-way number bound by callers. It is written from typed text, from selections and from
        /// the recent menu; its change callback does nothing.
        /// </summary>
        public string CaseFileNumber
        {
            set { SetValue(CaseFileNumberProperty, value); }
            get { return (string)GetValue(CaseFileNumberProperty); }
        }
        public static readonly DependencyProperty CaseFileNumberProperty =
            DependencyProperty.Register("CaseFileNumber", typeof(string), typeof(RaCaseFileNumberBox),
                                         new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnCaseFileNumberPropertyChanged));

        private static void OnCaseFileNumberPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        public string ShortDescription
        {
            set { SetValue(ShortDescriptionProperty, value); }
            get { return (string)GetValue(ShortDescriptionProperty); }
        }
        public static readonly DependencyProperty ShortDescriptionProperty =
            DependencyProperty.Register("ShortDescription", typeof(string), typeof(RaCaseFileNumberBox),
                                        new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        /// <summary>
        /// When false, case files flagged IsAbgelegt are kept out of sub case file lists and are
        /// removed from search results before they are shown.
        /// </summary>
        public bool ShowAbgelegteAkten
        {
            set { SetValue(ShowAbgelegteAktenProperty, value); }
            get { return (bool)GetValue(ShowAbgelegteAktenProperty); }
        }
        public static readonly DependencyProperty ShowAbgelegteAktenProperty =
            DependencyProperty.Register("ShowAbgelegteAkten", typeof(bool), typeof(RaCaseFileNumberBox),
                                        new FrameworkPropertyMetadata(true, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        /// <summary>
        /// Lower bound copied into the service just before each delayed search. The next property
        /// is the matching upper bound.
        /// </summary>
        public string MinCaseFileNumber
        {
            set { SetValue(MinCaseFileNumberProperty, value); }
            get { return (string)GetValue(MinCaseFileNumberProperty); }
        }
        public static readonly DependencyProperty MinCaseFileNumberProperty =
            DependencyProperty.Register("MinCaseFileNumber", typeof(string), typeof(RaCaseFileNumberBox),
                                        new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public string MaxCaseFileNumber
        {
            set { SetValue(MaxCaseFileNumberProperty, value); }
            get { return (string)GetValue(MaxCaseFileNumberProperty); }
        }
        public static readonly DependencyProperty MaxCaseFileNumberProperty =
            DependencyProperty.Register("MaxCaseFileNumber", typeof(string), typeof(RaCaseFileNumberBox),
                                        new FrameworkPropertyMetadata(string.Empty, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        /// <summary>
        /// When true, focus-loss validation requires text that matches the number pattern and names
        /// an existing case file. When false, any text that differs from the current number passes
        /// that check.
        /// </summary>
        public bool CreatedRequiered
        {
            set { SetValue(CreatedRequieredProperty, value); }
            get { return (bool)GetValue(CreatedRequieredProperty); }
        }
        public static readonly DependencyProperty CreatedRequieredProperty =
            DependencyProperty.Register("CreatedRequiered", typeof(bool), typeof(RaCaseFileNumberBox),
                                        new PropertyMetadata(true));
        /// <summary>
        /// Copied into the service together with the number range just before each delayed search.
        /// </summary>
        public bool IncludeArchived
        {
            set { SetValue(IncludeArchivedProperty, value); }
            get { return (bool)GetValue(IncludeArchivedProperty); }
        }
        public static readonly DependencyProperty IncludeArchivedProperty =
            DependencyProperty.Register("IncludeArchived", typeof(bool), typeof(RaCaseFileNumberBox), new PropertyMetadata(false));

        /// <summary>
        /// When true, Tab or Return checks only the characters before the first letter against the
        /// pattern, and TrySelectFocusedItem writes the full typed text, letters included, into the
        /// chosen item's Number.
        /// </summary>
        public bool AllowParticipantSign
        {
            set { SetValue(AllowParticipantSignProperty, value); }
            get { return (bool)GetValue(AllowParticipantSignProperty); }
        }
        public static readonly DependencyProperty AllowParticipantSignProperty =
            DependencyProperty.Register("AllowParticipantSign", typeof(bool), typeof(RaCaseFileNumberBox), new PropertyMetadata(false));

        /// <summary>
        /// When true, external programs are started through a helper launcher on a worker thread
        /// instead of directly, and the space-key year shortcut is turned off.
        /// </summary>
        public bool UseExtenalProcStartForDictaNet
        {
            get { return (bool)GetValue(UseExternalProcStartForDictaNetProperty); }
            set { SetValue(UseExternalProcStartForDictaNetProperty, value); }
        }
        public static readonly DependencyProperty UseExternalProcStartForDictaNetProperty =
                                DependencyProperty.Register("UseExtenalProcStartForDictaNet", typeof(bool), typeof(RaCaseFileNumberBox), new PropertyMetadata(false));

        /// <summary>
        /// When true, each gain of keyboard focus fills the text box with the last case file number
        /// the runtime returns.
        /// </summary>
        public bool CaseFileProposal
        {
            get { return (bool)GetValue(CaseFileProposalProperty); }
            set { SetValue(CaseFileProposalProperty, value); }
        }
        public static readonly DependencyProperty CaseFileProposalProperty =
            DependencyProperty.Register("CaseFileProposal", typeof(bool), typeof(RaCaseFileNumberBox), new PropertyMetadata(false));
        public bool IncludeUserCaseFiles
        {
            get { return (bool)GetValue(IncludeUserCaseFilesProperty); }
            set { SetValue(IncludeUserCaseFilesProperty, value); }
        }
        public static readonly DependencyProperty IncludeUserCaseFilesProperty =
            DependencyProperty.Register("IncludeUserCaseFiles", typeof(bool), typeof(RaCaseFileNumberBox), new PropertyMetadata(false, OnIncludeUserCaseFilesChanged));

        /// <summary>
        /// Passes the new value straight to the service so that later searches use it. The pattern
        /// checks both guard against a different sender type and a missing service.
        /// </summary>
        private static void OnIncludeUserCaseFilesChanged(DependencyObject dependencyObject, DependencyPropertyChangedEventArgs dependencyPropertyChangedEventArgs)
        {
            if ((dependencyObject as RaCaseFileNumberBox) is { } raCaseFileNumberBox && raCaseFileNumberBox._Service is { } service)
            {
                service.IncludeUserCaseFiles = raCaseFileNumberBox.IncludeUserCaseFiles;
            }
        }

        /// <summary>
        /// When false, OnTextChanged returns at once, so typing triggers no correction, loading,
        /// search or selection sync.
        /// </summary>
        public bool AutoSearching
        {
            get { return (bool)GetValue(AutoSearchingProperty); }
            set { SetValue(AutoSearchingProperty, value); }
        }
        public static readonly DependencyProperty AutoSearchingProperty =
            DependencyProperty.Register("AutoSearching", typeof(bool), typeof(RaCaseFileNumberBox), new PropertyMetadata(true));
        public string FilterCriteria { get; set; }
        public CaseFileM CaseFile
        {
            get { return (CaseFileM)GetValue(CaseFileProperty); }
            set { SetValue(CaseFileProperty, value); }
        }
        /// <summary>
        /// The change callback clears RaAkte for a zero number and reloads the sub case file list.
        /// </summary>
        public static readonly DependencyProperty CaseFileProperty =
            DependencyProperty.Register("CaseFile", typeof(CaseFileM), typeof(RaCaseFileNumberBox), new PropertyMetadata(new CaseFileM(), CaseFileChanged));

       
        /// <summary>
        /// Runs on every change of CaseFile. The new number, or an empty string for a null value,
        /// is converted with CaseFileNumberM.ToNumber; a result of 0 clears RaAkte. Reloading the
        /// sub case files also updates HasSubCaseFileInfos, which colours the recent button's
        /// arrow. Errors go to DebugLogEx.
        /// </summary>
        static void CaseFileChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            try
            {
                var caseFileNumber = e.NewValue == null ? string.Empty : ((CaseFileM)e.NewValue).Number;
                if (CaseFileNumberM.ToNumber(caseFileNumber) == 0)
                {
                    (d as RaCaseFileNumberBox).RaAkte = null;
                }
                (d as RaCaseFileNumberBox)?.LoadSubCaseFileInfos();
            }
            catch (Exception ex)
            {
                DebugLogEx(ex);
            }
        }

        /// <summary>
        /// If loading fails, the list becomes a new empty list. HasSubCaseFileInfos then turns
        /// false, and a double click on the recent button opens nothing.
        /// </summary>
        private void LoadSubCaseFileInfos()
        {
            try
            {
                SubCaseFilesInfos = GetSubCaseFileInfos(CaseFile.Number);
            }
            catch (Exception ex)
            {
                DebugLogEx(ex);
                SubCaseFilesInfos = new List<adrAkte>();
            }
        }

        /// <summary>
        /// An empty or null number, or a null service result, gives an empty list. Otherwise
        /// Skip(1) drops the first entry the service returns, so a result of three entries leaves
        /// two menu entries.
        /// </summary>
        private List<adrAkte> GetSubCaseFileInfos(string caseFileNr)
        {
            if (!string.IsNullOrEmpty(caseFileNr))
            {
                var subCaseFiles = AdrInAkte.Get_UnteraktenZurHauptAkte(caseFileNr);
                if (subCaseFiles == null)
                {
                    return new List<adrAkte>();
                }
                return subCaseFiles.Skip(1).ToList();
            }
            return new List<adrAkte>();
        }

        /// <summary>
        /// Assigning a different list raises PropertyChanged and recomputes HasSubCaseFileInfos as
        /// "not null and at least one entry". Assigning the same instance again does nothing, so a
        /// list changed in place raises no notification.
        /// </summary>
        private List<adrAkte> SubCaseFilesInfos
        {
            get
            {
                return subCaseFileInfosForCurrentlySelected;
            }

            set
            {
                if (ReferenceEquals(subCaseFileInfosForCurrentlySelected, value)) return;
                subCaseFileInfosForCurrentlySelected = value;
                OnPropertyChanged("SubCaseFilesInfos");
                HasSubCaseFileInfos = value is { } && value.Count > 0;
            }
        }
        /// <summary>
        /// Private wrapper over a registered dependency property. The arrow fill binding and the
        /// double-click check in SetupRecentButton read this value.
        /// </summary>
        private bool HasSubCaseFileInfos
        {
            get
            {
                return (bool)GetValue(HasSubCaseFileInfosProperty);
            }

            set
            {
                SetValue(HasSubCaseFileInfosProperty, value);
            }
        }

        public clsAkte RaAkte
        {
            get { return (clsAkte)GetValue(RaAkteProperty); }
            set { SetValue(RaAkteProperty, value); }
        }
        /// <summary>
        /// Loads the full record from the service only when the text box shows exactly
        /// CaseFile.DisplayValue; any other text, such as a partly edited number, gives a new empty
        /// object. Each read calls the service again and needs the template-applied text box.
        /// </summary>
        public clsAkte RAAkte
        {
            get 
            {
                clsAkte akte = null;
                if (this.CaseFile.DisplayValue.Equals(_specializedTextBox.Text))
                {
                    akte = _Service.LoadCaseFile( CaseFile.Number.ToString());
                }
                else
                {
                    akte = new clsAkte();
                }
                return akte;
            }
        }


        public string PoolName
        {
            get { return (string)GetValue(PoolNameProperty); }
            set { SetValue(PoolNameProperty, value); }
        }
        /// <summary>
        /// Forwards to the editor's IsTouchSupportEnabled. OnMouseDown and OnTouchDown open the
        /// numpad only while this is true.
        /// </summary>
        public bool TouchBehaviour
        {
            get 
            {
                return IsTouchSupportEnabled;
            }
            set
            {
                IsTouchSupportEnabled = value;
            }
        }

        /// <summary>
        /// Set once in the static constructor from a runtime setting and shared by all instances.
        /// When it is true, OnApplyTemplate uses the template watermark to show the selected number
        /// and its owner fields.
        /// </summary>
        private static bool isShowingExtendedInfo = false;
        public bool IsShowingExtendedInfo
        {
            get
            {
                return isShowingExtendedInfo;
            }
        }

        public TextWrapping TextWrapping
        {
            get { return (TextWrapping)GetValue(TextWrappingProperty); }
            set { SetValue(TextWrappingProperty, value); }
        }

        #endregion
        #region EventHandler
        /// <summary>
        /// Raised by OnTextChanged just before a delayed search is started, after ShortDescription
        /// has been cleared.
        /// </summary>
        public event RoutedEventHandler OnBeforeValidation;
        /// <summary>
        /// Raised after a successful selection in OnTextChanged or OnSearchCompleted, and when
        /// focus-loss validation passes.
        /// </summary>
        public event RoutedEventHandler OnValidationOK;
        /// <summary>
        /// Raised when focus-loss validation rejects the input, after the control has been cleared
        /// and before focus is pulled back.
        /// </summary>
        public event RoutedEventHandler OnValidationFailed;
        #endregion
        #region methods
        /// <summary>
        /// Sortiert die Akten nach Abgelegten und Nicht abgelegten Akten
        /// </summary>
        private ICommand _sortAbgelegteAktenCommand;

        
        /// <summary>
        /// Refreshed the current Search Results in the Dropdown. Currently only abgelegte Akten are sorted out in the list.
        /// </summary>
        private void RefreshCurrentResults()
        {
            // Repeats the last sub case file lookup. It loads the record for
            // lastSearchCaseFileNumber and, when that record has a number, refills CaseFiles
            // through FillCasefileResults, which applies ShowAbgelegteAkten. Any error is shown in
            // two message boxes, the second one with the exception message.
            try
            {
                var rootAkteAdress = _Service.LoadCaseFile(lastSearchCaseFileNumber);
                if (rootAkteAdress.sAktennummer.Length > 0)
                {
                    var result = AdrInAkte.Get_UnteraktenZurHauptAkte(rootAkteAdress.sAktennummer);
                    FillCasefileResults(result);
                }
            }

            catch(Exception ex)
            {
                System.Windows.MessageBox.Show("Oops...please let there be a stacktrace...........");
                System.Windows.MessageBox.Show(ex.Message);
            }
        }
        /// <summary>
        /// The AdrInAkte object is created on first use and then reused by every sub case file
        /// lookup of this control.
        /// </summary>
        private Lazy<AdrInAkte> lazyAdrInAkte = new Lazy<AdrInAkte>();
        private AdrInAkte AdrInAkte => lazyAdrInAkte.Value;
        /// <summary>
        /// Returns IntPtr.Zero when the control is not inside a WPF Window, so callers must check
        /// the result before using it.
        /// </summary>
        private static IntPtr GetWindowHandleFromDependencyObject(DependencyObject depObj)
        {
            var wnd = Window.GetWindow(depObj);
            if (wnd == null)
            {
                return IntPtr.Zero;
            }
            var wp = new System.Windows.Interop.WindowInteropHelper(wnd);
            return wp.Handle;
        }
        private string formattedWindowHandle;
        /// <summary>
        /// Stores the hosting window's handle as uppercase hex with at least eight digits, the form
        /// used in the new-case-file command. Without a Window the field keeps its old value, which
        /// starts as null.
        /// </summary>
        private void SetFormattedWindowHandle()
        {
            try
            {                
                var handle = GetWindowHandleFromDependencyObject(this);
                if (handle!= IntPtr.Zero)
                {
                    this.formattedWindowHandle = (handle).ToString("X8");
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Adds WndProc to the HwndSource of this visual only once. If no source is found, the
        /// exception is swallowed and hwndSource stays null, so the next Loaded tries again.
        /// </summary>
        private void SetupWndProcHandler()
        {
            try
            {
                if (hwndSource == null)
                {
                    hwndSource = HwndSource.FromVisual(this) as HwndSource;
                    hwndSource.AddHook(WndProc);
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Reacts only to WM_COPYDATA (0x000C). It reads the pointer in lParam as a null-terminated
        /// UTF-16 string and passes it on as a new case file id. It returns zero and leaves handled
        /// false, so every message still gets its normal processing.
        /// </summary>
        private IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            try
            {
                int WM_COPYDATA = 0x000C;
                if (msg == WM_COPYDATA) //=0x000C receiving data
                {
                    var caseFileId = Marshal.PtrToStringUni(lParam);
                    OnNewCaseFileCreated(caseFileId);
                }
            }
            catch (Exception)
            {
            }
            return IntPtr.Zero;
        }

        /// <summary>
        /// Loads the model for the received id from the current pool, then either replaces the
        /// entry with the same number in CaseFiles or appends it. It then selects the model,
        /// refreshes the bound properties and stores the case file in the recent list; errors are
        /// swallowed.
        /// </summary>
        private void OnNewCaseFileCreated(string caseFileId)
        {
            try
            {
                Console.WriteLine("OnNewCaseFileCreated caseFileId: " + caseFileId +"mThreadId: " + Thread.CurrentThread.ManagedThreadId);
                _Service.PoolName = PoolName;
                var newCaseFileModel = _Service.LoadCaseFileModel(caseFileId);
                // Numbers are compared ordinally, so "12/23" and "12/23 " count as different
                // entries and the second one would be appended.
                var caseFileModelWithSameNr = _Service.CaseFiles.FirstOrDefault(x => string.Equals(x.Number, newCaseFileModel.Number));
                if (caseFileModelWithSameNr is { } )
                {
                    int index = _Service.CaseFiles.IndexOf(caseFileModelWithSameNr);
                    if (index >= 0 && index < _Service.CaseFiles.Count)
                    {
                        _Service.CaseFiles[index] = newCaseFileModel;
                    }
                }
                else
                {
                    _Service.CaseFiles.Add(newCaseFileModel);
                }
                
                // Selecting the model makes the editor show it. RefreshCaseFileProperties then
                // pushes it into CaseFile and the bound properties, so SaveCurrentCaseFileToRecent
                // sees the new number.
                base.SelectedItem = newCaseFileModel;
                RefreshCaseFileProperties(newCaseFileModel);
                SaveCurrentCaseFileToRecent();
            }
            catch (Exception)
            {
            }
        }

        #region Touch Events

        /// <summary>
        /// Toggles the numpad. With touch behaviour on and the numpad closed, it closes the
        /// dropdown and opens the numpad; a click while the numpad is open, or with touch behaviour
        /// off, closes it.
        /// </summary>
        private void OnMouseDown(object sender, MouseButtonEventArgs e)
        {
            if (_numpad is { } && !_numpad.IsOpen && TouchBehaviour )
            {
                this.IsDropDownOpen = false;
                _numpad.IsOpen = true;
            }
            else
            {
                _numpad.IsOpen = false;
            }
        }

        /// <summary>
        /// Same toggle for touch input, so finger and mouse presses on the text box behave alike.
        /// </summary>
        private void OnTouchDown(object sender, TouchEventArgs e)
        {
            if (_numpad is { } && !_numpad.IsOpen && TouchBehaviour)
            {
                this.IsDropDownOpen = false;
                _numpad.IsOpen = true;
            }
            else
            {
                _numpad.IsOpen = false;
            }
        }
        #endregion
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {

        }

        /// <summary>
        /// Sets the focus to the Field beginning with the search phrase 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnPopupOpened(Object sender, EventArgs e)
        {
            // When the dropdown opens, focuses the first item whose number equals the typed text,
            // either as written or with its slashes removed; typed "1223" matches number "12/23".
            // After a match, Items[0] loses focus whenever it has it, including when Items[0] is
            // itself the match.
            bool searches = false;
            foreach (ComboEditorItem item in Items)
            {
               if ((item.Data as CaseFileM).Number.Equals(_specializedTextBox.Text) ||
                   (item.Data as CaseFileM).Number.Replace("/", string.Empty).Equals(_specializedTextBox.Text))
               {
                    item.IsFocused = true;
                    searches = true;
                    break;
               }                
            }
            if (searches && Items[0].IsFocused)
                Items[0].IsFocused = false;
        }

        private double TextWidth(string s, FontFamily font, double fontSize)
        {
            var text = new FormattedText(
                s,
                CultureInfo.CurrentCulture,
                FlowDirection.LeftToRight,
                font.GetTypefaces().First(),
                fontSize,
                Brushes.Black);
            return text.Width;
        }

        /// <summary>
        /// On gaining focus, the control may propose the last number and hides the watermark. If
        /// nothing has been typed yet and nothing is selected, a valid number is loaded directly.
        /// After 50 ms all text is selected, and the touch keyboard may be opened.
        /// </summary>
        private void OnGotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            Console.WriteLine("OnGotKeyboardFocus");
            if (this.CaseFileProposal)
            {
                this._specializedTextBox.Text = RARuntime.Instance.RALetzte_Aktennummer_holen();
            }

            if (_watermarkTextBlock is { })
            {
                _watermarkTextBlock.Visibility = Visibility.Collapsed;
            }

            string currentValue = this._specializedTextBox.Text.Trim();

            if (_previousText.Equals(string.Empty))
            {
                if (CaseFileNumberM.PatternRegex.IsMatch(currentValue)
                    && base.SelectedItems.Count == 0)
                {
                    if (LoadCaseFile(currentValue))
                    {
                        // LoadCaseFile has just put the loaded case file into SelectedItems as its
                        // only entry, so index 0 is safe here.
                        RefreshCaseFileProperties((CaseFileM)(base.SelectedItems)[0]);
                    }
                }
            }

            // The tick handler removes itself, so each gain of focus leads to one delayed
            // select-all. The Tag receives a copy of the current _selectionCompleted value.
            _selectTimer.Tick += selectTimer_Tick;
            _selectTimer.Interval = TimeSpan.FromMilliseconds(50);
            _selectTimer.Tag = _selectionCompleted;
            _selectTimer.Start();

            // Opens the touch keyboard only when the runtime setting enables it and KeyboardHelper
            // finds no physical keyboard.
            if(IsAutoOpenTouchKeyboardEnabled())
            {
                var kbdHelper = new KeyboardHelper();
                if(!kbdHelper.IsKeyboardPresent())
                {
                    kbdHelper.OpenTouchKeyboard();
                }
                else
                {
                    Console.WriteLine("keyboard found, not opening touch keyboard");
                }
            }
        }

        /// <summary>
        /// True when runtime setting 283 contains the marker string tested here. The same check
        /// decides on closing the touch keyboard in OnLostKeyboardFocus.
        /// </summary>
        private static bool IsAutoOpenTouchKeyboardEnabled()
        {
            return RARuntime.Instance.get_RADat(283).Contains("#16068");
        }

        /// <summary>
        /// Runs only when focus has left the whole control; moves between its inner parts are
        /// ignored.
        /// </summary>
        private void OnLostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            if (!IsKeyboardFocusWithin)
            {
                try
                {
                    if (_watermarkTextBlock is { })
                    {
                        _watermarkTextBlock.Visibility = Visibility.Visible;
                    }
                    // The recent menu is looked up on every focus loss. Digit keys pressed in it
                    // pick an entry through Cm_KeyDown.
                    var recentContextMenu = this.GetTemplateChild("mnuRecent") as ContextMenu;

                    recentContextMenu.KeyDown += Cm_KeyDown;
                    if (e is { })
                    {
                        // Focus moving from the control into its own text box, from the text box
                        // to nowhere, or from the text box into the recent menu is not a real
                        // exit, so validation is skipped.
                        if ((e.OldFocus == this && e.NewFocus == this._specializedTextBox) ||
                            (e.OldFocus == this._specializedTextBox && e.NewFocus == null) ||
                            (e.OldFocus == this._specializedTextBox && e.NewFocus == recentContextMenu))
                            return;
                    }
                    if (recentContextMenu.IsOpen)
                    {
                        recentContextMenu.IsOpen = false;
                    }
                    Console.WriteLine("OnLostKeyboardFocus");
                    _selectTimer.Tick -= selectTimer_Tick;
                    // Typed text that is not selected and differs from the current display value
                    // first gets its format corrected. It is then loaded directly when the list is
                    // empty, or matched against the focused or listed item otherwise.
                    if (_specializedTextBox is { } &&
                        _specializedTextBox.Text.Trim().Length > 0 &&
                        !this.CaseFile.DisplayValue.Equals(_specializedTextBox.Text) &&
                        base.SelectedItems.Count == 0)
                    {
                        CorrectCaseFileNrFormatOnTextBoxText(_specializedTextBox);
                        if (base.Items.Count == 0)
                        {
                            LoadCaseFile(_specializedTextBox.Text);
                        }
                        else
                        {
                            TrySelectFocusedItem(_specializedTextBox.Text);
                        }
                    }

                    // Exactly one selected item is pushed into CaseFile and the other bound
                    // properties.
                    if (base.SelectedItems.Count == 1)
                    {
                        RefreshCaseFileProperties((CaseFileM)(base.SelectedItems)[0]);
                    }
                    // Empty text clears the selection and all derived properties. Any other text
                    // stores the current case file in the recent list, which
                    // SaveCurrentCaseFileToRecent does only for a valid number.
                    if (_specializedTextBox is { } &&
                        _specializedTextBox.Text.Trim().Length == 0)
                    {
                        Clear();
                    }
                    else
                    {
                        SaveCurrentCaseFileToRecent();
                    }
                    if (_numpad is { } && _numpad.IsOpen)
                    {
                        _numpad.IsOpen = false;
                    }
                    // ShortDescription follows the number: an empty number gives an empty
                    // description, otherwise it is taken from CaseFile.
                    if (CaseFileNumber == null || CaseFileNumber.Length == 0)
                        ShortDescription = string.Empty;
                    else
                        ShortDescription = CaseFile.ShortDescription;

                    if (IsAutoOpenTouchKeyboardEnabled())
                    {
                        var kbdHelper = new KeyboardHelper();
                        if (!kbdHelper.IsKeyboardPresent())
                        {
                            kbdHelper.CloseTouchKeyboard();
                        }
                    }
                    // The final check can show a message, clear the control and raise
                    // OnValidationOK or OnValidationFailed.
                    AfterLostKeyboardFocus(sender, e);
                }
                catch (Exception)
                {
                }
            }
        }

        /// <summary>
        /// Lets number keys drive the recent menu. A key whose converted name parses as an integer
        /// n triggers the item at index n-1, the same entry OnRecentButtonClick labelled with icon
        /// n.
        /// </summary>
        private void Cm_KeyDown(object sender, KeyEventArgs e)
        {
            KeyConverter kc = new KeyConverter();
            int menuIndex;

            if (Int32.TryParse(kc.ConvertToString(e.Key), out menuIndex))
            {
                var menuItem = (sender as ContextMenu).Items[menuIndex - 1];
                OnMenuItemClick(menuItem, null);
            }
        }
        /// <summary>
        /// Stores the case file only when the control is enabled and the number matches the case
        /// file number pattern; failures are swallowed.
        /// </summary>
        private void SaveCurrentCaseFileToRecent()
        {
            try
            {
                if ( this.IsEnabled && CaseFile is { } && CaseFileNumberM.PatternRegex.IsMatch(CaseFile.Number))
                {
                    _Service.SaveRecent(CaseFile);
                }
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Loads the model for cfnr from the current pool and passes it to SetCaseFile, which may
        /// warn about IsAbgelegt. If CaseFile ends up null, it becomes an empty CaseFileM. A
        /// non-empty number replaces the whole selection with that single case file, so a true
        /// result lets callers read SelectedItems[0] right away.
        /// </summary>
        private bool LoadCaseFile(string cfnr)
        {
            _Service.PoolName = PoolName;
            SetCaseFile( _Service.LoadCaseFileModel(cfnr));
            if (CaseFile == null)
            {
                CaseFile = new CaseFileM();
            }
            if (CaseFile.Number.Length > 0)
            {
                base.SelectedItems.Clear();
                base.SelectedItems.Add(CaseFile);
                _loadedCaseFile = CaseFile.Number;
            }
            return CaseFile != null && CaseFile.Number.Length > 0;
        }
        /// <summary>
        /// Pushes a model into all derived state: CaseFile (through SetCaseFile), CaseFileNumber,
        /// ShortDescription, the watermark text, the background brush and the tooltip.
        /// </summary>
        private void RefreshCaseFileProperties(CaseFileM cfm)
        {
            SetCaseFile(cfm);
            CaseFileNumber = CaseFile.Number;
            ShortDescription = CaseFile.ShortDescription;
            if (_watermarkTextBlock is { })
            {
                // The watermark joins the number and the owner, section and sign fields with no
                // separators.
                _watermarkTextBlock.Text = CaseFileNumber + CaseFile.CaseOwner + CaseFile.Section + CaseFile.Sign;
            }

            if (base.IsEnabled)
            {
                // The background comes from the service for the level OPMahnstufe returns for this
                // number. It is set only while the control is enabled.
                base.EditAreaBackground = _Service.CaseFileBrush(_Service.OPMahnstufe(this.CaseFileNumber));
            }

            // Default tooltip text, kept when the number is empty.
            string caseFileDescription = "Aktennummer oder Aktenkurzbezeichnung";
            if (!string.IsNullOrEmpty(this.CaseFileNumber))
            {
                // When runtime setting 693 contains "C" (case-insensitive), the description goes
                // on its own line; otherwise it follows after four spaces. Each part is trimmed at
                // its end, so empty fields add nothing, and a level above -1 adds a final line
                // with that level. For number "12/23", owner "AB", short description "Sale" and
                // everything else empty, both forms give "12/23    AB    Sale".
                if (RARuntime.Instance.get_RADat(693).ToUpper().Contains("C"))
                {
                    caseFileDescription = CaseFileNumber +
                                    ("    " + CaseFile.CaseOwner + CaseFile.Section + CaseFile.Sign).TrimEnd() +
                                    ("    " + CaseFile.ShortDescription).TrimEnd() +
                                     (Environment.NewLine + CaseFile.Description).TrimEnd() +
                                     (_Service.OPMahnstufe(this.CaseFileNumber) > -1 ? Environment.NewLine + "Mahnstufe " + _Service.OPMahnstufe(this.CaseFileNumber).ToString() : string.Empty);
                }
                else
                {
                    caseFileDescription = CaseFileNumber +
                                    ("    " + CaseFile.CaseOwner + CaseFile.Section + CaseFile.Sign).TrimEnd() +
                                    ("    " + CaseFile.ShortDescription).TrimEnd() +
                                    ("    " + CaseFile.Description).TrimEnd() +
                                     (_Service.OPMahnstufe(this.CaseFileNumber) > -1 ? Environment.NewLine + "Mahnstufe " + _Service.OPMahnstufe(this.CaseFileNumber).ToString() : string.Empty);
                }
            }

            ToolTip = !string.IsNullOrWhiteSpace(caseFileDescription) ? caseFileDescription : null;
        }
        /// <summary>
        /// Final check after focus has left. Text that differs from CaseFile.Number passes unless
        /// CreatedRequiered is set; in that case the text must match the pattern and
        /// TrySelectCaseFile must find the case file. Failure shows a not-found notice only for
        /// text that fails the pattern, because TrySelectCaseFile shows its own message otherwise.
        /// It then clears the control, raises OnValidationFailed and pulls focus back.
        /// </summary>
        private void AfterLostKeyboardFocus(object sender, EventArgs e)
        {
            if (!IsKeyboardFocusWithin)
            {
                bool hasSucceeded = true;
                if (_specializedTextBox.Text.Trim().Length > 0 && !this.CaseFile.Number.Equals(_specializedTextBox.Text))
                {
                    if (CreatedRequiered)
                    {
                        hasSucceeded = CaseFileNumberM.PatternRegex.IsMatch(_specializedTextBox.Text);
                        if (hasSucceeded)
                        {
                            hasSucceeded = TrySelectCaseFile(_specializedTextBox.Text);
                        }
                    }
                }
                if (hasSucceeded)
                {
                    if (this.OnValidationOK != null)
                    {
                        this.OnValidationOK(this, new RoutedEventArgs());                        
                    }
                }
                else
                {
                    if (!hasSucceeded)
                    {
                        if (_specializedTextBox.Text.Trim().Length > 0 &&
                            !CaseFileNumberM.PatternRegex.IsMatch(_specializedTextBox.Text))
                        {
                            RARuntime.Instance.RAMsgBoxEx("Zur Eingabe \"" + _specializedTextBox.Text.Trim() + "\" wurden keine Akten gefunden.", "Hinweis",
                                                            Forms.MessageBoxButtons.OK);
                        }
                        Clear();
                        if (this.OnValidationFailed != null)
                        {
                            this.OnValidationFailed(this, new RoutedEventArgs());
                        }
                        if (base.Focusable)
                        {
                            // Focus comes back to the control so the rejected entry can be
                            // corrected right away.
                            base.Focus();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Resolves typed text to a case file and selects it. The support number is accepted
        /// without loading. A load with an empty sAktennummer fails with the user's permission hint
        /// text if there is one, or with a generic not-created message. Text ending in "/50" skips
        /// that failure and goes on. A missing sub case file fails with its own message.
        /// </summary>
        private bool TrySelectCaseFile(string caseFileText)
        {
            // support cases are handled differently
            if (caseFileText == CaseFileNrForSupportMessages )
            {
                base.SelectedItem = new CaseFileM { Number = CaseFileNrForSupportMessages, Description = CaseFileForSupportMessagesName, ShortDescription = CaseFileForSupportMessagesName };
                return true;
            }
            var caseFileSucceeded = true;
            var raAkte = _Service.LoadCaseFile(caseFileText, out var isUnterakteMissing);
            if (raAkte.sAktennummer.Length == 0 && !caseFileText.EndsWith("/50"))
            {
                string msg;
                if (raAkte.Vertrauensstellung.Vorhanden && raAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten.Length > 0)
                {
                    msg = raAkte.Vertrauensstellung.BerechtigungenAktuellerBenutzer.TextVorschlagKeineBerechtigungAktendaten;
                }
                else
                {
                    msg = "Akte " + caseFileText.Trim() + " ist nicht angelegt.";
                }

                RARuntime.Instance.RAMsgBoxEx(msg, "Hinweis", Forms.MessageBoxButtons.OK);
                caseFileSucceeded = false;
            }
            else
            {
                if (isUnterakteMissing)
                {
                    RARuntime.Instance.RAMsgBoxEx("Die Unterakte " + caseFileText + " ist nicht angelegt.", "Hinweis", Forms.MessageBoxButtons.OK);
                    return false;
                }
            }
            if (caseFileSucceeded)
            {
                // The selected item is a new CaseFileM built from the loaded record, not an entry
                // from CaseFiles.
                var caseFile = new CaseFileM(raAkte);
                base.SelectedItem = caseFile;
            }

            return caseFileSucceeded;
        }

        

        /// <summary>
        /// Clears the selection and refreshes from an empty CaseFileM. This resets the number, the
        /// description and the watermark, puts the default tooltip back and recomputes the
        /// background for the empty number.
        /// </summary>
        private void Clear()
        {
            base.SelectedItems.Clear();
            var firstNotItem = new CaseFileM();
            RefreshCaseFileProperties(firstNotItem);
        }

        /// <summary>
        /// Looks up the template parts and wires their handlers. The three context menu items are
        /// cast and subscribed without null checks, so the template must contain parts with those
        /// names.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            _popup = this.GetTemplateChild("Popup") as Popup;
            if (_popup is { })
            {
                _popup.Opened += OnPopupOpened;
            }
            _specializedTextBox = this.GetTemplateChild("TextBoxPresenter") as SpecializedTextBox;
            if (_specializedTextBox is { })
            {
                _specializedTextBox.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden;
                _specializedTextBox.TextChanged += OnTextChanged;
                _specializedTextBox.PreviewKeyDown += OnPreviewKeyDown;
                _specializedTextBox.PreviewTouchDown += OnTouchDown;
                _specializedTextBox.PreviewMouseLeftButtonDown += OnMouseDown;
            }

            if(IsShowingExtendedInfo)
            {
                // With extended info on, the watermark is fully opaque and serves as an info line.
                // It stays hidden while the control has focus and is shown again when focus
                // leaves.
                _watermarkTextBlock = this.GetTemplateChild("WaterMark") as TextBlock;
                _watermarkTextBlock.Opacity = 1;
                _watermarkTextBlock.Visibility = Visibility.Collapsed;
            }
            
            var window = Window.GetWindow(this);
            if (window is { })
            {
                // Tab and Return are caught at window level before they tunnel down to the text
                // box. HandleWindowPreviewKeyDown therefore validates whenever focus is anywhere
                // inside the control.
                window.PreviewKeyDown += HandleWindowPreviewKeyDown;
            }

            //holt sich alle Buttons für die Zifferntastatur
            _numpad = this.GetTemplateChild("VirtualNumPad") as Popup;
            if (_numpad is { })
            {
                // Buttons missing from the template stay null in the array; only the buttons that
                // were found get the click handler.
                for (int i = 0; i < 15; i++)
                {
                    _numpadButton[i] = this.GetTemplateChild("NumpadButton" + i) as Button;
                    if (_numpadButton[i] is { })
                        _numpadButton[i].Click += OnNumpadButtonClick;
                }
                if (!DesignerProperties.GetIsInDesignMode(this))
                {
                    // A move of the main window closes the numpad through window_Moved. This
                    // wiring is skipped in the designer.
                    if (Application.Current is { } && Application.Current.MainWindow is { })
                        Application.Current.MainWindow.LocationChanged += window_Moved;
                }
            }
            SetupRecentButton();

            SetupNoteButton();

            (this.GetTemplateChild("mnuUsingHint") as MenuItem).Click += OnContextMenuItemClick;
            (this.GetTemplateChild("mnuNewCaseFile") as MenuItem).Click += OnContextMenuItemClick;
            (this.GetTemplateChild("mnuSearchCaseFile") as MenuItem).Click += OnContextMenuItemClick;
            DropDownOpening += OnDropDownOpening;

        }
        /// <summary>
        /// Special number that TrySelectCaseFile accepts without a database lookup and shows with
        /// the fixed name below. OnTextChanged also skips sub case file lookups for it.
        /// </summary>
        private static readonly string CaseFileNrForSupportMessages = "1000/50";
        private static readonly string CaseFileForSupportMessagesName = "Akte der Supportmeldungen";
        private Button _recentbtn;
        /// <summary>
        /// The recent button goes through MultiClickHelper, which splits single clicks (recent
        /// list) from double clicks (sub case files). Double clicks are allowed only while
        /// HasSubCaseFileInfos is true. The arrow fill is bound to that flag: a custom colour when
        /// it is true, black otherwise, and black if the conversion throws.
        /// </summary>
        private void SetupRecentButton()
        {
            try
            {
                _recentbtn = this.GetTemplateChild("btnRecent") as Button;
                if (_recentbtn is { })
                {
                    var multiClickHelper = new View.Helpers.MultiClickHelper<RoutedEventArgs>();

                    _recentbtn.Click += multiClickHelper.OnClick;
                    multiClickHelper.CanExecDoubleClick = () => HasSubCaseFileInfos;
                    multiClickHelper.SingleClick += OnRecentButtonClick;
                    multiClickHelper.DoubleClick += OnRecentButtonDoubleClick;
                }
                recentBtnPath = this.GetTemplateChild(PART_btnRecentPath) as System.Windows.Shapes.Path;
                if (recentBtnPath is { })
                {
                    // The rotation origin sits at the centre, so the 180° turn in
                    // SetupRotateArrowIfContextMenuIsOpen flips the arrow in place.
                    recentBtnPath.RenderTransformOrigin = new Point(0.5, 0.5);
                    var defaultArrowBrush = new SolidColorBrush(Colors.Black);
                    var hasSubCaseFilesArrowBrush = new SolidColorBrush(Color.FromArgb(255, 107, 176, 167));

                    Binding fillBinding = new Binding();
                    fillBinding.Source = this;
                    fillBinding.Path = new PropertyPath("HasSubCaseFileInfos");
                    fillBinding.Converter = new FuncConverter(o =>
                    {
                        try 
                        {
                            return (bool)o ? hasSubCaseFilesArrowBrush : defaultArrowBrush; 
                        }
                        catch (Exception ex) 
                        {
                          DebugLogEx(ex);
                          return defaultArrowBrush;
                        }
                    });
                    BindingOperations.SetBinding(recentBtnPath, Shape.FillProperty, fillBinding);
                }
            }
            catch (Exception ex)
            {
                DebugLogEx(ex);
            }
        }

        private static void DebugLogEx(Exception ex)
        {

        }

        /// <summary>
        /// Starts the note program for the current case file and waits for it on a worker thread;
        /// while a run is still pending, another click does nothing. If the program exits with 0
        /// and the same number is still selected, the case file is loaded again, so CaseFile and
        /// the note button's background follow the new data.
        /// </summary>
        private async Task StartNoteAppWithCaseFileAsync()
        {
            try
            {
                if (notizRunner is { } && !notizRunner.IsCompleted)
                {
                    return;
                }

                var caseFileNrAtNotizEditStart = CaseFile?.Number ?? String.Empty;
                var startNoteWindowHandle = IntPtr.Zero;
                if (Window.GetWindow(this) == null)
                {
                    // Without a WPF Window, the handle of the hook source is used. This needs
                    // Loaded to have set hwndSource.
                    startNoteWindowHandle = hwndSource.Handle;
                }
                else
                {
                    var wndHelper = new System.Windows.Interop.WindowInteropHelper(Window.GetWindow(this));
                    startNoteWindowHandle = wndHelper.Handle;
                }

                var startInfo = BuildNoteAppProcessStartInfo(caseFileNrAtNotizEditStart, startNoteWindowHandle);
                if (UseExtenalProcStartForDictaNet) {
                    notizRunner = Task.Run(() => StartAndWaitForProcessDictaNet(startInfo));
                }
                else {
                    notizRunner = Task.Run(() => StartAndWaitForProcess(startInfo));
                }
                // The await resumes on the UI thread, so LoadCaseFile can touch the control
                // afterwards.
                if (await notizRunner == 0)
                {
                    var caseFileNrAtNotizEditEnd = CaseFile?.Number ?? String.Empty;
                    if (!string.IsNullOrWhiteSpace(caseFileNrAtNotizEditStart) &&
                         string.Equals(caseFileNrAtNotizEditStart, caseFileNrAtNotizEditEnd))
                    {
                        LoadCaseFile(caseFileNrAtNotizEditStart);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorDialog.Show("StartNoteAppWithCaseFileAsync", ex, "Fehler Start Notizfenster");
            }
        }

        /// <summary>
        /// Starts the process and blocks until it exits, then returns its exit code. Callers run it
        /// through Task.Run so the UI thread is not blocked.
        /// </summary>
        private int StartAndWaitForProcess(ProcessStartInfo startInfo)
        {
            var process = new Process { StartInfo = startInfo };
            process.Start();
            process.WaitForExit();
            return process.ExitCode;
        }

        /// <summary>
        /// Alternative launch. It writes the file name and the arguments as two lines into a
        /// uniquely named temp file, then starts the helper launcher from the current directory
        /// with that file path in quotes. It waits for the launcher and returns the launcher's exit
        /// code. The cursor changes go through Dispatcher.Invoke because this runs on a worker
        /// thread.
        /// </summary>
        private int StartAndWaitForProcessDictaNet(ProcessStartInfo startInfo)
        {
            Dispatcher.Invoke(() => Cursor = Cursors.AppStarting);
            string pathStartInfoRaExeExt = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "StartProc_" + Guid.NewGuid().ToString("N").ToUpper() + ".txt");
            using (StreamWriter outfile = new StreamWriter(pathStartInfoRaExeExt))
            {
                outfile.WriteLine(startInfo.FileName);
                outfile.WriteLine(startInfo.Arguments);
            }
            Process process = Process.Start(new ProcessStartInfo { UseShellExecute = true, CreateNoWindow = true, WindowStyle = ProcessWindowStyle.Hidden,
                FileName = System.IO.Path.Combine(Directory.GetCurrentDirectory(), "Selvolio.ProcStart.exe"), Arguments = "\"" + pathStartInfoRaExeExt + "\"" });
            process.WaitForExit();
            Dispatcher.Invoke(() => Cursor = Cursors.Arrow);
            return process.ExitCode;
        }

        /// <summary>
        /// Builds the note program's command line. If the program exists in the runtime's exe
        /// folder, it is started directly with only the case file and window arguments. Otherwise a
        /// program under the drive root from the registry is started with "/XShellEx=" plus the
        /// original path. For number "12/23" and handle 0x1A2B the direct case gives the arguments
        /// " /A:12/23 /X:HWND00001A2B".
        /// </summary>
        private ProcessStartInfo BuildNoteAppProcessStartInfo(string caseFileNr, IntPtr windowHandle)
        {
            var arguments = string.Empty;
            var notizPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sExePath) + "32Notiz.exe";
            var execPath = notizPath;
            if (!File.Exists(notizPath))
            {
                // The registry value is lower-cased and cut to its first three characters when it
                // is longer than that, so "d:\apps\x" becomes the drive root "d:\".
                var drive = ((string) Registry.CurrentUser.OpenSubKey(@"Software\SELVOLIO\SELVOLIO\Global")
                    .GetValue("EXERA", "")).ToLower();
                if (!string.IsNullOrEmpty(drive) && drive.Length > 3)
                {
                    drive = drive.Substring(0, 3);
                }

                notizPath = System.IO.Path.Combine(drive, @"ra\winexe\rmx.32ra.exe");
                arguments = "/XShellEx=" + execPath;
            }
            if(caseFileNr is { } && caseFileNr.Length > 0)
            {
                arguments += " /A:" + caseFileNr;
            }
            if(windowHandle != IntPtr.Zero)
            {
                arguments += " /X:HWND" + windowHandle.ToString("X8");
            }
            return new ProcessStartInfo(notizPath, arguments);
        }

        private Task<int> notizRunner;
        /// <summary>
        /// Cancels opening the dropdown while the service list is empty, so an empty popup is not
        /// shown.
        /// </summary>
        private void OnDropDownOpening(object sender, CancelEventArgs cancelEventArgs)
        {
            if (_Service != null && _Service.CaseFiles != null && _Service.CaseFiles.Count == 0)
            {
                cancelEventArgs.Cancel = true;
            }
        }

        private void OnContextMenuItemClick(object sender, RoutedEventArgs e)
        {
            try
            {
                // Dispatches on the name of the template menu item; other names are ignored.
                switch ((sender as MenuItem).Name)
                {
                    case "mnuUsingHint":
                        MessageDialog.Show("Content:BedienhinweisAktenNr", "");
                        break;
                    case "mnuNewCaseFile":
                        // Asks the runtime to create a new case file. When the window handle is
                        // known, it appears twice in the command string; otherwise a shorter form
                        // without it is sent.
                        if (!string.IsNullOrEmpty(this.formattedWindowHandle))
                        {
                        RARuntime.Instance.RASendTo32RA(string.Empty, "/M:A10A/Y:HWND" + this.formattedWindowHandle + " /L:" + this.formattedWindowHandle, "");
                        }
                        else
                        {
                            RARuntime.Instance.RASendTo32RA(string.Empty, "/M:A10A/Y:", "");
                        }
                        break;
                    case "mnuSearchCaseFile":
                        // Opens the search program through the main program path. With the helper
                        // launcher setting it runs on a worker thread through the temp-file
                        // launcher; otherwise it is started directly without waiting.
                        if (UseExtenalProcStartForDictaNet) {
                            Task.Run(() => StartAndWaitForProcessDictaNet(new ProcessStartInfo(
                            GetPathExeRa(true), " /XShellEx=" + RARuntime.Instance.RAPlatz.sExePath + "//32agrx.exe")));
                        }
                        else {
                            Process.Start(GetPathExeRa(true), " /XShellEx=" + RARuntime.Instance.RAPlatz.sExePath + "//32agrx.exe");
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                // Any error shows the full exception text under a warning image.
                SharedProperties.ImageSource = "Warning";
                MessageDialog.Show(ex.ToString(), "Aktennummerneingabe");
            }
        }

        /// <summary>
        /// Builds the main program path from the first three characters of the registry value plus
        /// a fixed folder; "d:\x" gives "d:\ra\". With with32RaExe the executable name is appended.
        /// If that file is missing, the local install drive is used instead, and the "ra\" segment
        /// is added only when the path does not contain it yet. An empty registry value gives an
        /// empty path.
        /// </summary>
        private static string GetPathExeRa(bool with32RaExe)
        {
            string exeRaPath = String.Empty;
            String exeAnsicht = String.Empty;
            new RAclsRegistry().QueryUserInformationString("Global", "Exera", ref exeAnsicht);
            if (!string.IsNullOrEmpty(exeAnsicht))
            {
                exeRaPath = RARuntime.Instance.RAAddBackSlash(exeAnsicht);
                exeRaPath = exeRaPath.Substring(0, 3) + @"ra\";
                if (with32RaExe) {
                    exeRaPath = exeRaPath + @"Winexe\rmx.32ra.exe";
                    if (RARuntime.Instance.get_RAFileExist(exeRaPath) == 0) {
                        exeRaPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sLocalInstallDrive);
                        if (!exeRaPath.ToLower().Contains(@"\ra\"))
                            exeRaPath = exeRaPath + @"ra\";
                        exeRaPath = exeRaPath + @"Winexe\rmx.32ra.exe";
                    }
                }
            }
            return exeRaPath;
        }

        /// <summary>
        /// Validates on Tab or Return only while keyboard focus is inside this control; other
        /// controls of the window are not affected.
        /// </summary>
        private void HandleWindowPreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key.Equals(Key.Tab) || e.Key.Equals(Key.Return))
            {
                if (IsKeyboardFocusWithin)
                {
                    ValidateInput(_specializedTextBox);
                }
            }
        }
        #region button to open recent list
        /// <summary>
        /// A WPF popup does not move with its window, so the numpad is closed when the main window
        /// moves.
        /// </summary>
        private void window_Moved(object sender, EventArgs e)
        {
            if (_numpad is { } && _numpad.IsOpen)
            {
                _numpad.IsOpen = false;
            }
        }

       
        /// <summary>
        /// Sets up the note button. It is visible according to IsCaseFileEmptyToVisibilityConverter
        /// on CaseFile, and its background is white without a note and light yellow when CaseFile
        /// has a non-blank Note. Its command starts the note program without awaiting it; errors
        /// are handled inside that method.
        /// </summary>
        private void SetupNoteButton()
        {
            try
            {
                var btnNote = this.GetTemplateChild(PART_NoteButton) as Button;
                if(btnNote == null) return;

                var ccb = new Binding();
                ccb.Source = this;
                ccb.Path = new PropertyPath("CaseFile");
                ccb.Converter = new IsCaseFileEmptyToVisibilityConverter();
                BindingOperations.SetBinding(btnNote,
                    Button.VisibilityProperty,
                    ccb);
                var yellow = Color.FromArgb(255, 255, 255, 156);
                var hasNoNoteBackground = new SolidColorBrush(Colors.White);
                var hasNoteBackground = new SolidColorBrush(yellow);

                var backgroundBinding = new Binding();
                backgroundBinding.Source = this;
                backgroundBinding.Path = new PropertyPath("CaseFile");
                backgroundBinding.TargetNullValue = this.Background;
                backgroundBinding.Converter = new FuncConverter(obj =>
                {
                    try
                    {
                        return string.IsNullOrWhiteSpace((obj as CaseFileM)?.Note)
                            ? hasNoNoteBackground
                            : hasNoteBackground;

                    }
                    catch (Exception ex)
                    {
                        DebugLogEx(ex);
                        return hasNoNoteBackground;
                    }
                });
                BindingOperations.SetBinding(
                    btnNote,
                    BackgroundProperty,
                    backgroundBinding);

                btnNote.Command = new RelayCommand(() =>
                {
                    StartNoteAppWithCaseFileAsync();
                });
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Time the sub case file menu last closed. A double click whose first click came at or
        /// before this time is ignored, so the click that closed the menu does not open it again.
        /// </summary>
        private System.DateTime lastSubCaseContextMenuClosedTime = DateTime.MinValue;
        private string lastCaseFileNumber = string.Empty;
        private List<adrAkte> subCaseFileInfosForCurrentlySelected = new List<adrAkte>();
        /// <summary>
        /// Set when the recent menu closes while the mouse is over the recent button, so the click
        /// that closed it does not reopen it at once. Both click handlers reset it in their finally
        /// blocks.
        /// </summary>
        private bool recentContextMenuClosedThroughRecentBtnClick;
        private ContextMenu recentContextMenu;
        private System.Windows.Shapes.Path recentBtnPath;

        /// <summary>
        /// Builds and opens the recent menu. The last two template items, including the clear
        /// entry, are kept, and one numbered item for each recent entry is inserted before them.
        /// The menu opens only if there is at least one entry.
        /// </summary>
        private void OnRecentButtonClick(object sender, Helpers.ClickEventArgs<RoutedEventArgs> e)
        {
            try
            {
                if (recentContextMenuClosedThroughRecentBtnClick || (recentContextMenu is { } && recentContextMenu.IsOpen))
                    return;

                if (this.recentContextMenu == null)
                {
                    this.recentContextMenu = GetTemplateChild("mnuRecent") as ContextMenu;
                    // The menu is cached after the first lookup, so the Closed handler is attached
                    // only once.
                    new Helpers.ContextMenuHelper(this.recentContextMenu, this.Dispatcher).Closed += (s2, e2) =>
                    {
                        try
                        {
                            if (this._recentbtn is { })
                            {
                                recentContextMenuClosedThroughRecentBtnClick = this._recentbtn.IsMouseOver;
                            }
                        }
                        catch (Exception ex)
                        {
                            DebugLogEx(ex);
                        }
                    };
                }

                if (recentContextMenu == null)
                    return;

                // Removing before adding keeps exactly one subscription across repeated clicks;
                // the clear item is handled the same way below.
                recentContextMenu.ContextMenuOpening -= OnContextMenuOpening;
                recentContextMenu.ContextMenuOpening += OnContextMenuOpening;
                recentContextMenu.Placement = System.Windows.Controls.Primitives.PlacementMode.Bottom;
                recentContextMenu.PlacementTarget = sender as System.Windows.Controls.Button;
                var recentClearMenu = GetTemplateChild("mnuRecentClearAll") as MenuItem;
                recentClearMenu.Click -= OnMenuItemClick;
                recentClearMenu.Click += OnMenuItemClick;

                // Removes items from the front until only the two template items are left,
                // dropping the entries from the last opening.
                while (recentContextMenu.Items.Count > 2)
                {
                    recentContextMenu.Items.RemoveAt(0);
                }
                _Service.PoolName = PoolName;
                var lastCaseFiles = _Service.LoadAllRecentRaw();
                for (int i = 0; i < lastCaseFiles.Length; i++)
                {
                    // Each entry goes just before the two fixed items. With three entries, they
                    // land at indices 0, 1 and 2 with icons "1", "2" and "3", which is the order
                    // Cm_KeyDown relies on.
                    int idx = recentContextMenu.Items.Count - 2;

                    var item = new MenuItem();
                    item.Header = lastCaseFiles[i];
                    item.Icon = (i + 1).ToString();
                    recentContextMenu.Items.Insert(idx, item);

                    (recentContextMenu.Items[idx] as MenuItem).Click += OnMenuItemClick;
                }
                recentContextMenu.IsOpen = lastCaseFiles.Length > 0;
            }
            catch (Exception ex)
            {
                DebugLogEx(ex);
            }
            finally
            {
                ResetRecentContextMenuClosedThroughRecentBtnClick();
            }
        }

        private void ResetRecentContextMenuClosedThroughRecentBtnClick()
        {
            recentContextMenuClosedThroughRecentBtnClick = false;
        }

        /// <summary>
        /// A double click builds a fresh menu listing the sub case files below the button, with the
        /// arrow turned while it is open. It does nothing when there are no sub case files or when
        /// the double click began before the last menu closed.
        /// </summary>
        private void OnRecentButtonDoubleClick(object sender, Helpers.ClickEventArgs<RoutedEventArgs> e)
        {
            try
            {
                if (null != e && e.FirstClickTime <= lastSubCaseContextMenuClosedTime) return;
                if (!HasSubCaseFileInfos) return;
                
                var subCaseFilesContextMenu = new ContextMenu();
                subCaseFilesContextMenu.Placement = PlacementMode.Bottom;
                subCaseFilesContextMenu.PlacementTarget = sender as UIElement;
                subCaseFilesContextMenu.Closed += (s, e2) =>
                {
                    try
                    {
                        lastSubCaseContextMenuClosedTime = DateTime.Now;
                    }
                    catch (Exception ex)
                    {
                        DebugLogEx(ex);
                    }
                };
                
                AddSubCaseFileInfosItems(subCaseFilesContextMenu);
                SetupRotateArrowIfContextMenuIsOpen(subCaseFilesContextMenu);
                subCaseFilesContextMenu.IsOpen = true;
            }
            catch (Exception ex)
            {
                DebugLogEx(ex);
            }
            finally
            {
                ResetRecentContextMenuClosedThroughRecentBtnClick();
            }
        }

        /// <summary>
        /// Each item keeps its adrAkte in DataContext. A click loads that sub case file's Akte
        /// number and, on success, refreshes all derived properties.
        /// </summary>
        private void AddSubCaseFileInfosItems(ContextMenu contextMenu)
        {
            foreach (var raSubCaseFile in SubCaseFilesInfos)
            {
                var item = new MenuItem
                {
                    Header = raSubCaseFile.Akte,
                    DataContext = raSubCaseFile
                };

                item.Click += (s, e2) =>
                {
                    var raSubCaseFile2 = (s as MenuItem).DataContext as adrAkte;
                    if (LoadCaseFile(raSubCaseFile2.Akte))
                    {
                        RefreshCaseFileProperties(CaseFile);
                    }
                };
                contextMenu.Items.Add(item);
            }
        }

        /// <summary>
        /// Turns the arrow by 180° while the menu is open and removes the transform when it closes.
        /// </summary>
        private void SetupRotateArrowIfContextMenuIsOpen(ContextMenu contextMenu)
        {
            try
            {
                contextMenu.Opened += (s, e2) =>
                {
                    try
                    {
                        if (null != recentBtnPath)
                        {
                            recentBtnPath.RenderTransform = new RotateTransform(180);
                        }
                    }
                    catch (Exception ex)
                    {
                        DebugLogEx(ex);
                    }
                };

                contextMenu.Closed += (s, e2) =>
                {
                    try
                    {
                        if (null != recentBtnPath)
                        {
                            recentBtnPath.RenderTransform = null;
                        }
                    }
                    catch (Exception ex)
                    {
                        DebugLogEx(ex);
                    }
                };
            }
            catch (Exception ex)
            {
                DebugLogEx(ex);
            }
        }

        private void OnContextMenuOpening(object sender, ContextMenuEventArgs e)
        {
            e.Handled = true;
        }

        /// <summary>
        /// Handles recent menu items. The clear entry is recognised by its header text and empties
        /// the stored list. For other items, the header up to the first space is the number, so
        /// "12/23 Sale" gives "12/23". After loading and validating, the menu closes and a one-shot
        /// 50 ms timer sends a Tab so focus moves on.
        /// </summary>
        private void OnMenuItemClick(object sender, RoutedEventArgs e)
        {
            string caseFileNr = (sender as MenuItem).Header.ToString();
            if (caseFileNr.Equals("Verlauf löschen"))
            {
                _Service.ClearAllRecent();
                return;
            }
            CaseFileNumber = caseFileNr.Contains(" ") ? caseFileNr.Substring(0, caseFileNr.IndexOf(" ")) : caseFileNr;
            if (LoadCaseFile(CaseFileNumber))
            {
                RefreshCaseFileProperties(CaseFile);
            }
            ValidateInput(_specializedTextBox);
            ((sender as MenuItem).Parent as ContextMenu).IsOpen = false;
            DispatcherTimer setFocus = new DispatcherTimer();
            setFocus.Interval = TimeSpan.FromMilliseconds(50);
            setFocus.Tick += timer_Tick;
            setFocus.Start();
        }

        /// <summary>
        /// One-shot tick that feeds a synthetic Tab key-down into InputManager, so focus moves as
        /// if the user had pressed Tab. It is skipped when there is no active input source.
        /// </summary>
        private void timer_Tick(object sender, EventArgs e)
        {
            DispatcherTimer timer = sender as DispatcherTimer;
            timer.Stop();
            timer.Tick -= timer_Tick;
            if (Keyboard.PrimaryDevice.ActiveSource != null)
            {
                KeyEventArgs e2 = new KeyEventArgs(Keyboard.PrimaryDevice, Keyboard.PrimaryDevice.ActiveSource, 0, Key.Tab) { RoutedEvent = Keyboard.KeyDownEvent };
                InputManager.Current.ProcessInput(e2);
            }
        }
        /// <summary>
        /// Numpad input. "OK" closes the numpad and selects all text, and a button with Viewbox
        /// content deletes the last character. "0-9" and "A-Z" relabel buttons 0 to 9, and letter
        /// groups use multi-tap. Any other label, such as a digit, is inserted as it stands.
        /// </summary>
        private void OnNumpadButtonClick(object sender, RoutedEventArgs e)
        {
            string[] keys = { ".", "A-B-C-Ä", "D-E-F", "G-H-I", "J-K-L", "M-N-O-Ö", "P-Q-R-S", "T-U-V-Ü", "W-X-Y-Z", "" };
            string content = (sender as Button).Content.ToString();
            if (content.Equals("OK"))
            {
                _numpad.IsOpen = false;
                _specializedTextBox.SelectAll();
            }
            else if ((sender as Button).Content.GetType() == typeof(Viewbox))
            {
                if (_specializedTextBox.Text.Length > 0)
                {
                    _specializedTextBox.Text = _specializedTextBox.Text.Remove(_specializedTextBox.Text.Length - 1);
                    _specializedTextBox.SelectionStart = _specializedTextBox.Text.Length;
                    _specializedTextBox.SelectionLength = 0;
                }
            }
            else
            {
                if (content.Equals("0-9"))
                {
                    for (int i = 0; i < 10; i++)
                    {
                        _numpadButton[i].FontSize = _numpadButton[10].FontSize;
                        _numpadButton[i].Content = i.ToString();
                    }
                    _numpadButton[13].FontWeight = FontWeights.SemiBold;
                    _numpadButton[14].FontWeight = FontWeights.Normal;
                }
                else if (content.Equals("A-Z"))
                {
                    for (int i = 0; i < 10; i++)
                    {
                        _numpadButton[i].Content = keys[i];
                        _numpadButton[i].FontSize = 22;
                    }
                    _numpadButton[13].FontWeight = FontWeights.Normal;
                    _numpadButton[14].FontWeight = FontWeights.SemiBold;
                }
                else if (keys.Contains(content) && content.Contains("-"))
                {
                    // Multi-tap: a first tap on "D-E-F" sets Tag to "D" and starts the 500 ms
                    // window, a second tap within it moves to "E" and restarts the window, and a
                    // third moves to "F". A tap on another group while the window runs finds no
                    // match and starts at that group's first letter.
                    if (_tmrNumpadButtonClick.IsEnabled)
                    {
                        _tmrNumpadButtonClick.Stop();
                        string[] charMap = content.Split('-');
                        int charId = 0;
                        for (int i = 0; i < charMap.Length; i++)
                        {
                            if (charMap[i].Equals(_tmrNumpadButtonClick.Tag.ToString()))
                            {
                                charId = i + 1;
                                break;
                            }
                        }
                        if (charId < charMap.Length)
                        {
                            _tmrNumpadButtonClick.Tag = charMap[charId];
                            _tmrNumpadButtonClick.Start();
                        }
                    }
                    else
                    {
                        _tmrNumpadButtonClick.Tag = content.Split('-')[0];
                        _tmrNumpadButtonClick.Interval = TimeSpan.FromMilliseconds(500);
                        if (null == _evtFunction) {
                            _evtFunction = OnKeyboardClicked;
                        }
                        _tmrNumpadButtonClick.Tick += _evtFunction;
                        _tmrNumpadButtonClick.Start();
                    }
                }
                else
                {
                    _specializedTextBox.SelectedText = content;
                    _specializedTextBox.SelectionStart = _specializedTextBox.Text.Length;
                    _specializedTextBox.SelectionLength = 0;
                }
            }
        }
        /// <summary>
        /// The handler is kept in a field so that OnKeyboardClicked can remove the same delegate it
        /// was added with.
        /// </summary>
        private System.EventHandler _evtFunction;
        /// <summary>
        /// When the multi-tap window ends, the chosen letter replaces the selection and the caret
        /// moves to the end of the text.
        /// </summary>
        private void OnKeyboardClicked(object sender, EventArgs e)
        {
            (sender as DispatcherTimer).Stop();
            (sender as DispatcherTimer).Tick -= _evtFunction;
            _specializedTextBox.SelectedText = (sender as DispatcherTimer).Tag.ToString();
            _specializedTextBox.SelectionStart = _specializedTextBox.Text.Length;
            _specializedTextBox.SelectionLength = 0;

        }
        /// <summary>
        /// Replaces CaseFiles with full models loaded one by one for each adrAkte entry, which
        /// costs one service call per entry. IsAbgelegt entries are dropped unless
        /// ShowAbgelegteAkten is true.
        /// </summary>
        private void FillCasefileResults(System.Collections.Generic.List<adrAkte> matches)
        {
            _Service.CaseFiles.Clear();
            for (int i = 0; i < matches.Count; i++)
            {
                CaseFileM tmp = new CaseFileM(_Service.LoadCaseFile(matches[i].Akte));
                if (!tmp.IsAbgelegt)
                {
                    _Service.CaseFiles.Add(tmp);
                }
                else
                {
                    if (tmp.IsAbgelegt && ShowAbgelegteAkten)
                        _Service.CaseFiles.Add(tmp);
                }
            }
        }
        /// <summary>
        /// handles the user's search input async
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnTextChanged(object sender, TextChangedEventArgs e)
        {
            if (!AutoSearching)
            {
                return;
            }
            string text = (sender as TextBox).Text.Trim();
            // With fewer than two characters, the background goes back to the default brush.
            if (text.Length < 2)
            {
                base.EditAreaBackground = _Service.CaseFileBrush();
            }
            // A text ending in "-" starts a range. When the corrector left the whole text
            // unchanged, only the part before the first "-" is corrected and the "-" is added
            // back.
            var formatFixResult = caseFileNrCorrector.Correct(text);
            if(!formatFixResult.NeededFixing && formatFixResult.FixedCaseFileNr.EndsWith("-"))
            {
                text = caseFileNrCorrector.Correct(text.Split('-')[0]).FixedCaseFileNr + "-";
            }

            // For range starts, the pattern is checked on the part before "-"; otherwise it is
            // checked on the whole text.
            var isValidCaseFLieNr = CaseFileNumberM.PatternRegex.IsMatch(text.EndsWith("-") ? text.Split('-')[0] : text);
             // The first text typed into an empty box that is a valid number, with nothing
             // selected, is loaded directly. The single "&" evaluates both sides, but the outcome
             // is the same as with "&&".
             if (_previousText.Equals(string.Empty) & isValidCaseFLieNr
                    && base.SelectedItems.Count == 0 )
            {
                if (LoadCaseFile(text))
                {
                    RefreshCaseFileProperties((CaseFileM)(base.SelectedItems)[0]);
                }
            }
            else if (isValidCaseFLieNr && base.SelectedItems.Count == 0 && !string.Equals(text,CaseFileNrForSupportMessages) )
            {
                // Later valid numbers, with nothing selected and other than the support number,
                // look up the sub case files of their main number. When there are any, they become
                // the dropdown list, the text is restored and the handler returns before
                // _previousText is updated.
                _Service.PoolName = PoolName;
                // Without "-" the raw, untrimmed text box text is used; with "-" only the part
                // before it is used.
                string effectiveCaseFileNr = !text.Contains("-") ? _specializedTextBox.Text : text.Split('-')[0];

                // speichern für ändern nach Abgelegte Akten
                lastSearchCaseFileNumber = effectiveCaseFileNr;
                var rootAkteAdress = _Service.LoadCaseFile(effectiveCaseFileNr);
                if ( rootAkteAdress.sAktennummer.Length > 0 )
                {
                    var result = AdrInAkte.Get_UnteraktenZurHauptAkte(rootAkteAdress.sAktennummer);
                    if (result != null && result.Count > 0)
                    {
                        FillCasefileResults(result);
                        base.IsDropDownOpen = true;
                        _specializedTextBox.Text = text;
                        _specializedTextBox.CaretIndex = _specializedTextBox.Text.Length;
                        return;
                    }
                }
            }
            _previousText = text;
            // Text starting with a digit is only copied into CaseFileNumber and handling stops
            // there. The selection sync and the delayed search below run only for empty text or
            // text that starts with another character.
            if (text.Length > 0 && Char.IsNumber(text, 0))
            {
                this.CaseFileNumber = text;
                return;
            }

            // An item picked in the editor becomes CaseFile, and the selection is cleared. The
            // text is set to the bare number with _selectionCompleted guarding the nested
            // TextChanged, the text is selected again after a delay, and OnValidationOK is raised.
            if (base.SelectedItems.Count > 0)
            {
                // Selected entries can be a CaseFileM or a ComboEditorItem wrapping one; both
                // forms are unpacked.
                if (base.SelectedItems[0] is CaseFileM)
                {
                    if (CaseFile.Equals(base.SelectedItems[0]))
                    {
                        return;
                    }
                    SetCaseFile((CaseFileM)base.SelectedItems[0]);
                }
                else
                {
                    SetCaseFile((base.SelectedItems[0] as ComboEditorItem).Data as CaseFileM);
                }
                this.CaseFileNumber = CaseFile.Number;
                this.ShortDescription = CaseFile.ShortDescription;
                _selectionCompleted = true;
                base.SelectedItem = null;
                base.SelectedItems.Clear();
                
                if (_numpad is { } && _numpad.IsOpen)
                {
                    _numpad.IsOpen = false;
                }
                text = CaseFile.Number;
                (sender as TextBox).Text = text;
                var focused = _specializedTextBox.IsKeyboardFocused;
                if (focused && CaseFileNumberM.PatternRegex.IsMatch(text))
                {
                    _selectTimer.Tick += selectTimer_Tick;
                    _selectTimer.Tag = _selectionCompleted;
                    _selectTimer.Start();
                }
                _selectionCompleted = false;
                if (this.OnValidationOK != null)
                {
                    this.OnValidationOK(this, new RoutedEventArgs());
                }
            }
            else
            {
                // With nothing selected and no write-back in progress, the dropdown closes and a
                // delayed search starts with the current range, archive flag and pool.
                if (!_selectionCompleted)
                {
                    base.IsDropDownOpen = false;
                    ShortDescription = string.Empty;
                    if (this.OnBeforeValidation != null)
                    {
                        this.OnBeforeValidation(this, new RoutedEventArgs());
                    }
                    _Service.MinCaseFileNumber = this.MinCaseFileNumber;
                    _Service.MaxCaseFileNumber = this.MaxCaseFileNumber;
                    _Service.IncludeArchived = this.IncludeArchived;
                    _Service.PoolName = PoolName;
                    LoadAsyncWithKeyboardDelay((sender as TextBox).Text);
                }
            }
        }

        /// <summary>
        /// Stop then Start restarts the countdown. If "a", "b" and "c" are typed 50 ms apart, only
        /// one search is sent, for the final text.
        /// </summary>
        private void LoadAsyncWithKeyboardDelay(string searchText)
        {
            _keyBoardTimer.Stop();
            //Mini timer to make sure that the correct value is loaded
            _keyBoardTimer.Tag = searchText;
            _keyBoardTimer.Start();
        }

        /// <summary>
        /// One-shot tick that hands the latest text to LoadAsync; its results arrive in
        /// OnSearchCompleted.
        /// </summary>
        private void _keyBoardTimer_Tick(object sender, EventArgs e)
        {
            _keyBoardTimer.Stop();
            _Service.LoadAsync(_keyBoardTimer.Tag.ToString());
        }

        /// <summary>
        /// Any key closes the numpad, and any key other than Space cancels a pending year suffix;
        /// errors are swallowed.
        /// </summary>
        private void OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (_numpad is { })
                {
                    _numpad.IsOpen = false;
                }
                if (!e.Key.Equals(Key.Space))
                {
                    if (_spacetimer.IsEnabled)
                    {
                        _spacetimer.Stop();
                    }
                }
                TextBox tb = sender as TextBox;
                switch (e.Key)
                {
                    // In purely numeric text, ".", "," or the numpad decimal key inserts "/" at
                    // the caret instead of itself, so "1223" with the caret after "12" becomes
                    // "12/23".
                    case Key.OemPeriod:
                    case Key.OemComma:
                    case Key.Decimal:
                        long dummy;
                        if (_specializedTextBox.IsKeyboardFocused && Int64.TryParse(tb.Text, out dummy))
                        {
                            int tStart = tb.SelectionStart;
                            tb.Text = tb.Text.Insert(tStart, "/");
                            tb.SelectionStart = tStart + 1;
                            e.Handled = true;
                        }
                        break;
                    case Key.Tab:
                    case Key.Return:
                        // Shift+Tab moves focus backwards; Tab and Return move it forwards.
                        FocusNavigationDirection direction = e.Key == Key.Tab && (Keyboard.Modifiers).HasFlag(ModifierKeys.Shift)
                            ? FocusNavigationDirection.Previous
                            : FocusNavigationDirection.Next;
                        ValidateInput(sender as TextBox);
                        // Focus moves on at once when no number is set, or when a selected item's
                        // short description does not start with the fixed trust prefix. Otherwise
                        // the typed text is resolved again before focus can move.
                        if ( string.IsNullOrEmpty(this.CaseFileNumber) ||
                             (this.SelectedItem != null && ! ((CaseFileM) this.SelectedItem).ShortDescription.StartsWith("Vertrauensstellung liegt vo")))
                        {
                            MoveKeyboardFocus(direction);
                        }
                        else
                        {
                            bool clear = true;
                            // fixes 16023
                            string caseCaseFileInputText = this._specializedTextBox.Text;
                            if (AllowParticipantSign)
                            {
                                // With AllowParticipantSign, only the characters before the first
                                // letter are checked, so "12/23AB" checks "12/23".
                                caseCaseFileInputText = new string(this._specializedTextBox.Text.TakeWhile(c => !char.IsLetter(c)).ToArray());
                            }
                            if (CaseFileNumberM.PatternRegex.IsMatch(caseCaseFileInputText))
                            {
                                var caseFileSucceeded = TrySelectCaseFile(_specializedTextBox.Text);
                                if (caseFileSucceeded)
                                {
                                    MoveKeyboardFocus(direction);
                                }
                                // The control is cleared when the lookup fails. Text that fails
                                // the pattern shows a notice and is cleared as well, because clear
                                // stays true.
                                clear = !caseFileSucceeded;
                            }
                            else
                            {
                                RARuntime.Instance.RAMsgBoxEx("Zur Eingabe \"" + _specializedTextBox.Text.Trim() + "\" wurden keine Akten gefunden.", "Hinweis",
                                                Forms.MessageBoxButtons.OK);
                            }
                            if (clear)
                            {
                                Clear();
                            }
                        }
                        // Tab and Return are marked handled at the end of the case, so the default
                        // focus navigation does not run on top of MoveKeyboardFocus.
                        e.Handled = true;
                        break;
                    // Space in purely numeric text counts presses and swallows the key; after 500
                    // ms without another space, the year suffix is inserted. Non-numeric text gets
                    // an ordinary space.
                    case Key.Space:
                        if (UseExtenalProcStartForDictaNet) {
                            break;
                        }
                        if (_spacetimer.IsEnabled)
                        {
                            _spacetimer.Stop();
                        }
                        else
                        {
                            // When no series is running, the count restarts at 0 and the increment
                            // below makes it 1.
                            _spacetimer.Tag = 0;
                        }
                        if (Int64.TryParse(tb.Text, out dummy))
                        {
                            _spacetimer.Tick -= _spacetimer_Tick;
                            _spacetimer.Tick += _spacetimer_Tick;
                            _spacetimer.Tag = (int)_spacetimer.Tag + 1;
                            _spacetimer.Start();
                            e.Handled = true;
                        }
                        break;
                    // F3 shows the current pool name in a message dialog.
                    case Key.F3:
                        MessageDialog.Show("Pool: " + PoolName, "Debugmeldung");
                        break;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Moves focus from whatever element currently holds keyboard focus; nothing happens when
        /// no UIElement has it.
        /// </summary>
        private static void MoveKeyboardFocus(FocusNavigationDirection direction = FocusNavigationDirection.Next)
        {
            TraversalRequest request = new TraversalRequest(direction);
            UIElement elementWithFocus = Keyboard.FocusedElement as UIElement;
            if (elementWithFocus is { })
            {
                elementWithFocus.MoveFocus(request);
            }
        }


        /// <summary>
        /// Inserts a slash and the last two digits of a year. With current year Y, one press gives
        /// Y, two give Y-1, and three or more give Y-2, because the count is capped at 3. The count
        /// then resets.
        /// </summary>
        private void _spacetimer_Tick(object sender, EventArgs e)
        {
            _spacetimer.Stop();
            _specializedTextBox.SelectedText = "/" + (DateTime.Today.Year - Math.Min(3, (int)_spacetimer.Tag) + 1).ToString().Substring(2);
            _specializedTextBox.SelectionStart = _specializedTextBox.Text.Length;
            _spacetimer.Tag = 0;
        }

        /// <summary>
        /// Corrects the format of the typed text, then selects a matching focused or listed item.
        /// Empty text clears the number, the selection, the tooltip and the watermark. When the
        /// number equals the text, the background is recomputed. Errors are swallowed.
        /// </summary>
        private void ValidateInput(TextBox tb)
        {
            try
            {
                var caseFileInputText = CorrectCaseFileNrFormatOnTextBoxText(tb);
                TrySelectFocusedItem(caseFileInputText);

                // when User deleted all text
                if (caseFileInputText.Length == 0)
                {
                    CaseFileNumber = string.Empty;
                    base.SelectedItem = null;
                    base.SelectedItems.Clear();
                    ToolTip = string.Empty;
                    if (_watermarkTextBlock is { })
                    {
                        _watermarkTextBlock.Text = string.Empty;
                    }
                }
                if (this.IsEnabled && this.CaseFileNumber.Equals(_specializedTextBox.Text))
                {
                    base.EditAreaBackground = _Service.CaseFileBrush(_Service.OPMahnstufe(this.CaseFileNumber));
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Adds the focused dropdown item to the selection unless the input is a range search (a
        /// "-" that is not at the end) or an association search ending in "/50". An item whose
        /// number equals the input, ignoring case, is taken even then. Otherwise a valid number is
        /// looked up case-insensitively in CaseFiles. An item is never added to the selection
        /// twice.
        /// </summary>
        private void TrySelectFocusedItem(string caseFileInputText)
        {
            try
            {
                var focusedItem = Items.Where(item => item.IsFocused).Select(item => item.Data).FirstOrDefault() as CaseFileM;
                bool isValidCashFileNrPattern = CaseFileNumberM.PatternRegex.IsMatch(caseFileInputText);
                bool isRangeSearch = isValidCashFileNrPattern && caseFileInputText.Contains('-') && !caseFileInputText.EndsWith("-");
                bool isAssociationSearch = isValidCashFileNrPattern && caseFileInputText.EndsWith("/50");
                if (focusedItem != null && (!isRangeSearch && !isAssociationSearch)
                    || string.Equals(focusedItem?.Number, caseFileInputText, StringComparison.OrdinalIgnoreCase))
                {
                    if (AllowParticipantSign)
                    {
                        // Overwrites the item's Number with the full typed text, so any sign
                        // letters typed after the number stay on it.
                        focusedItem.Number = caseFileInputText;
                    }
                    if (!base.SelectedItems.Contains(focusedItem))
                    {
                        base.SelectedItems.Add(focusedItem);
                    }
                }
                else if (_Service.CaseFiles != null && isValidCashFileNrPattern)
                {
                    var matchingCaseFileInsideList = _Service.CaseFiles.FirstOrDefault(c => string.Equals(c.Number, caseFileInputText, StringComparison.OrdinalIgnoreCase));
                    if (matchingCaseFileInsideList != null && !base.SelectedItems.Contains(matchingCaseFileInsideList))
                    {
                        base.SelectedItems.Add(matchingCaseFileInsideList);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns null for a missing box or text. Otherwise it writes the corrected text back only
        /// when a change was needed and returns the box's text, which is left untrimmed when no
        /// change was made.
        /// </summary>
        private string CorrectCaseFileNrFormatOnTextBoxText(TextBox textBox)
        {
            if(textBox == null || textBox.Text == null)
            {
                return null;
            }
            var formatFixResult = caseFileNrCorrector.Correct(textBox.Text.Trim());

            if (formatFixResult.NeededFixing)
            {
                textBox.Text = formatFixResult.FixedCaseFileNr;
            }

            return textBox.Text;
        }

        /// <summary>
        /// One-shot timer shared by focus gain and selection write-back. Its Tag carries a copy of
        /// _selectionCompleted.
        /// </summary>
        private DispatcherTimer _selectTimer = new DispatcherTimer();

        /// <summary>
        /// The tick unsubscribes itself and stops. If the control itself holds focus, focus goes to
        /// the inner text box; all text is selected and the dropdown is closed, so the next
        /// keystroke replaces the number.
        /// </summary>
        private void selectTimer_Tick(object sender, EventArgs e)
        {
            DispatcherTimer timer = (DispatcherTimer)sender;
            timer.Tick -= selectTimer_Tick;
            timer.Stop();
            bool selctionCompleted = (bool)timer.Tag;
            if (base.IsFocused)
            {
                _specializedTextBox.Focus();
            }
            _specializedTextBox.SelectAll();

            base.IsDropDownOpen = false;
        }

        /// <summary>
        /// Sets the Focus to the beginning of the ComboboxItem search result.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnSearchCompleted(object sender, EventArgs e)
        {
            // no not open list for cases where the input was selected by a user, a user may want to enter a shortcut and the list will popup
            //above his input. When the TextBox no longer has Focus when the search resutls are back do not open the ItemrList
            if (!_specializedTextBox.IsKeyboardFocused)
            {
                return;
            }
            // the currrently selected Aktennumer isn't reloaded, when the entered text represents exactly the aktennumber
            // the _selectionCompleted values indicates that a Result was selected in the List.
            ObservableCollection<CaseFileM> casefiles = (sender as ICaseFileService).CaseFiles;
            try
            {
                if (casefiles.Count > 0)
                {
                    // A single result whose display text equals the typed text is taken directly.
                    // CaseFile is set and the text is replaced by the bare number, with
                    // _selectionCompleted guarding the nested TextChanged, and OnValidationOK is
                    // raised.
                    if (casefiles.Count == 1 && casefiles[0].DisplayValue.Equals(_specializedTextBox.Text))
                    {                        
                        CaseFile = casefiles[0];
                        this.ShortDescription = CaseFile.ShortDescription;
                        _selectionCompleted = true;
                        _specializedTextBox.Text = CaseFile.Number;
                        _selectionCompleted = false;
                        if (this.OnValidationOK != null)
                        {
                            this.OnValidationOK(this, new RoutedEventArgs());
                        }
                        // The dropdown stays closed when the text starts with one to five digits,
                        // a slash and two digits, as in "123/45"; other text, such as a short
                        // name, opens it.
                        base.IsDropDownOpen = !new Regex(@"^\d{1,5}?\/\d{2}").IsMatch(_specializedTextBox.Text);
                    }
                    else
                    {
                        base.IsDropDownOpen = true;
                        // With several results the list opens. When ShowAbgelegteAkten is off,
                        // IsAbgelegt entries are then removed; ToList copies them first, so the
                        // removal does not disturb the enumeration.
                        if (!ShowAbgelegteAkten)
                        {
                            foreach (var cf in _Service.CaseFiles.Where(x => x.IsAbgelegt).ToList())
                            {
                                _Service.CaseFiles.Remove(cf);
                            }
                        }
                    }
                }
                else
                {
                    base.IsDropDownOpen = false;
                }
            }
            catch
            {
                throw;
            }
        }

        #endregion
        #endregion helper
        #region public properties.Von TextBoxPresenter
        /// <summary>
        /// Passes straight through to the inner text box, so the template must be applied first;
        /// the next two properties work the same way.
        /// </summary>
        public int SelectionStart
        {
            get
            {
                return _specializedTextBox.SelectionStart;
            }
            set
            {
                _specializedTextBox.SelectionStart = value;
            }
        }
        public int SelectionLength
        {
            get
            {
                return _specializedTextBox.SelectionLength;
            }
            set
            {
                _specializedTextBox.SelectionLength = value;
            }
        }
        public string SelectedText
        {
            get
            {
                return _specializedTextBox.SelectedText;
            }
            set
            {
                _specializedTextBox.SelectedText = value;
            }
        }
        #endregion
        #region privates
        /// <summary>
        /// Ignores null. It shows the IsAbgelegt notice once for each change of number:
        /// lastCaseFileNumber remembers the last number set, so setting the same archived file
        /// again stays silent, while setting another file and then returning shows the notice
        /// again.
        /// </summary>
        private void SetCaseFile(CaseFileM caseFile)
        {
            if (caseFile != null)
            {
                if (caseFile.IsAbgelegt && caseFile.Number != lastCaseFileNumber)
                {
                    // popup and don't state as there are multiple variations currently with different consecutive buttons (ok only, ok and recall)                    
                    string msg = "Die Akte " + caseFile.Number + " ist abgelegt.";
                    RARuntime.Instance.RAMsgBoxEx(msg, "Hinweis", Forms.MessageBoxButtons.OK);
                    lastCaseFileNumber = caseFile.Number;
                }

                if (caseFile.Number != lastCaseFileNumber)
                {
                    // update to prevent popup multiple times on apropiate aktennummern
                    lastCaseFileNumber = caseFile.Number;
                }
                CaseFile = caseFile;
            }
        }
        #endregion privates
        #region dependencyProps
        /// <summary>
        /// RaAkte defaults to null, and CaseFileChanged clears it again whenever the number
        /// converts to 0.
        /// </summary>
        public static readonly DependencyProperty RaAkteProperty =
            DependencyProperty.Register("RaAkte", typeof(clsAkte), typeof(RaCaseFileNumberBox), new PropertyMetadata(null));
        public static readonly DependencyProperty PoolNameProperty =
            DependencyProperty.Register("PoolName", typeof(String), typeof(RaCaseFileNumberBox), new PropertyMetadata(null));
        /// <summary>
        /// Defaults to false, so the recent button's arrow starts with the plain black brush and
        /// double clicks are refused.
        /// </summary>
        private static readonly DependencyProperty HasSubCaseFileInfosProperty =
          DependencyProperty.Register("HasSubCaseFileInfos", typeof(bool), typeof(RaCaseFileNumberBox), new PropertyMetadata(false));
        /// <summary>
        /// Wrapping defaults to Wrap.
        /// </summary>
        public static readonly DependencyProperty TextWrappingProperty =
            DependencyProperty.Register("TextWrapping", typeof(TextWrapping), typeof(RaCaseFileNumberBox), new PropertyMetadata(TextWrapping.Wrap));
        #endregion
    }
}
