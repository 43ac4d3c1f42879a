/*
 * Shows PDF files in a templated WPF control through PDFTron viewers hosted in an AnimationView
 * with three PdfViewUserControl slots, so a horizontal mouse or touch swipe can move to a
 * neighbouring document. The constructor initializes PDFNet, fills the three-entry Documents list
 * and builds the relay commands. OnApplyTemplate then takes the PART_ children, wires their
 * handlers and creates the host. Toolbar input, public methods and commands run through
 * Execute/CanExecute pairs that act on the lazily found active viewer, whose callbacks feed zoom
 * and page values back into dependency properties and the Can* flags. SetZoomValue keeps the
 * viewer, slider, zoom text and neighbouring viewers on one zoom.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using pdftron;
using pdftron.PDF;
using pdftron.PDF.Tools;
using Selvolio.Shared.View.Controls.Enums;
using Selvolio.Shared.View.Controller;
using Selvolio.Shared.ViewModel.Commands;
using Infragistics.Windows;

namespace Selvolio.Shared.View.Controls
{
	// Declares the named template parts that OnApplyTemplate looks up. A part the template omits
	// stays null and its property setter wires nothing, so the control still loads without it. The
	// Obsolete attribute has its error flag set, so C# code that names this type fails to compile.
	[TemplatePart(Name = "PART_ContentHost", Type = typeof(ContentControl))]
	[TemplatePart(Name = "PART_ButtonGoToFirstPage", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonGoToLastPage", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonGoToPreviousPage", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonGoToNextPage", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonZoomIn", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonZoomOut", Type = typeof(Button))]
	[TemplatePart(Name = "PART_TextBoxCurrentPage", Type = typeof(TextBox))]
	[TemplatePart(Name = "PART_LabelPageCount", Type = typeof(Label))]
	[TemplatePart(Name = "PART_SliderZoom", Type = typeof(Slider))]
	[TemplatePart(Name = "PART_TextBoxZoom", Type = typeof(TextBox))]
	[TemplatePart(Name = "PART_ButtonViewModeFitPage", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonViewModeFitWidth", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonClose", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ToggleButtonPresentationModeSinglePage", Type = typeof(System.Windows.Controls.Primitives.ToggleButton))]
	[TemplatePart(Name = "PART_ToggleButtonPresentationModeSingleContinuous", Type = typeof(System.Windows.Controls.Primitives.ToggleButton))]
	[TemplatePart(Name = "PART_ToggleButtonPresentationModeFacing", Type = typeof(System.Windows.Controls.Primitives.ToggleButton))]
	[TemplatePart(Name = "PART_ToggleButtonPresentationModeFacingContinuous", Type = typeof(System.Windows.Controls.Primitives.ToggleButton))]
	[TemplatePart(Name = "PART_ToggleButtonPresentationModeFacingCover", Type = typeof(System.Windows.Controls.Primitives.ToggleButton))]
	[TemplatePart(Name = "PART_ToggleButtonPresentationModeFacingCoverContinuous", Type = typeof(System.Windows.Controls.Primitives.ToggleButton))]
	[TemplatePart(Name = "PART_ButtonRotateClockwise", Type = typeof(Button))]
	[TemplatePart(Name = "PART_ButtonRotateCounterClockwise", Type = typeof(Button))]

	[Description("Contoso PDF Viewer (using PDFTron libraries).")]
	[Obsolete("Please use PreviewControl instead.", true)]
	public class PreviewControlEx : Control
	{
		#region Constants

		// Minimum horizontal travel, in device-independent units as returned by GetPosition, for a
		// mouse or touch release to count as a swipe. The same 100 also scales zoom factors to
		// percent in the zoom text box and back again, so a factor of 1.25 is shown as 125 and
		// typed 150 becomes 1.5.
		private const double SwipeDeltaX = 100.0;
		// Vertical drift must stay below this for a swipe. A drag with dX = -150 and dY = 60 fails
		// the test and is ignored, while dY = 20 passes.
		private const double SwipeDeltaY = 50.0;

		// Sentinel meaning no left-button press is pending. It lies far outside the control, so a
		// real press inside the content host does not produce it, and MouseUp compares against it
		// to skip releases that had no matching press.
		private static readonly Point DefaultMouseStartPoint = new Point(-2000.0, -2000.0);

		#endregion
		#region Attributes (private)

		// Cleared while SetZoomValue writes the slider, so the slider's ValueChanged handler does
		// not feed that same value back into SetZoomValue and recurse.
		private bool canSliderForwardValue = true;
		// Position of the last left-button press on the content host, relative to this control, or
		// the sentinel when no press is pending.
		private Point mouseStartPoint = DefaultMouseStartPoint;
		// Start point of each finger currently down, keyed by TouchDevice.Id. TouchUp uses it to
		// measure the swipe of that finger and treats more than one entry as a multi-finger
		// gesture.
		private readonly Dictionary<int, TouchPoint> touchStartPoints = new Dictionary<int, TouchPoint>();
		// Set once parentControl_Loaded has hooked the viewer's mouse-wheel and save events.
		// Loaded can fire again whenever the host is re-added to a visual tree, and this flag
		// keeps those handlers from being attached twice.
		private bool isParentControlLoadedAndEventsInitialized;
		// Separate flag for the CurrentView subscriptions, because CurrentView can still be null
		// on the first Loaded. Those handlers are attached on the first Loaded where the view
		// exists, and only on that one.
		private bool isParentControlLoadedAndEventsInitialized2;

		#endregion
		#region Constructors

        static PreviewControlEx()
        {
            // Makes WPF look up the default style keyed by this type, so the control's look and
            // its PART_ elements come from that theme style instead of from Control's style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(PreviewControlEx), new FrameworkPropertyMetadata(typeof(PreviewControlEx)));
        }

        public PreviewControlEx()
		{
			// Order matters here: PDFNet is initialized and given its temp path before any viewer
			// exists, Documents is filled before OnApplyTemplate hands it to the AnimationView as
			// ItemsSource, and the commands exist before a PagePresentationMode change, whose
			// callback executes them.
			LicenseControls();
			InitializePdfNet();
			InitializeData();
			InitializeEvents();
			InitializeCommands();
		}

        #endregion

        #region Public event

        // Declared as a public delegate field rather than an event, so outside code can replace it
        // with = as well as add to it. PdfControl forwards the active viewer's page changes here
        // through a null-conditional invoke.
        public PDFViewWPF.CurrentPageNumberChangedHandler CurrentPageNumberChanged;
        // Raised by OnSaveModifiedDocument with this control as sender whenever the active viewer
        // reports a modified document to save.
        public event EventHandler<Shared.View.Controls.EventArgs.SaveModifiedDocumentEventArgs> SaveModifiedDocument;
        // Forwarded from the active viewer's SetDoc callback, which is hooked the first time
        // PdfControl locates that viewer.
        public event PDFViewWPF.OnSetdocHandler SetDoc;
        // Raised at the end of PdfControl_CurrentZoomChanged, after ZoomFactor and the Can* flags
        // already reflect the viewer's new zoom.
        public event PDFViewWPF.CurrentZoomChangedHandler CurrentZoomChanged;

        #endregion

        #region Template 

        // Template part that shows the AnimationView host, an invalid-document visual or an
        // empty-document visual; OpenPdf and ShowEmptyDocument swap its Content between these.
        private ContentControl contentHost;
        // AnimationView created by GetHostContent. Its current, next and previous document
        // controls are searched for the viewers. It stays null until the template supplies
        // PART_ContentHost, and until then PdfControl returns null.
        private AnimationView parentControl;
        // Cached by the ToolManager getter from the active viewer on first read.
        private ToolManager toolManager;
        // Viewer cache filled by the PdfControl getter; once set, it is returned without searching
        // the visual tree again.
        private PdfViewUserControl activePdfControl;
        // Neighbouring viewers, also cached on their first successful lookup. SetZoomValue copies
        // each zoom change into them, so the neighbouring documents share the current zoom.
        private PdfViewUserControl nextDocumentPdfControl;
        private PdfViewUserControl previousDocumentPdfControl;

        // Template part fields. The matching private properties below move event handlers from the
        // old part to the new one whenever a template is applied.
        private Button buttonGoToFirstPage;
        private Button buttonGoToLastPage;
        private Button buttonGoToPreviousPage;
        private Button buttonGoToNextPage;
        private Button buttonZoomIn;
        private Button buttonZoomOut;
        private TextBox textBoxCurrentPage;
        private Slider sliderZoom;
        private TextBox textBoxZoom;
        private Button buttonViewModeFitPage;
        private Button buttonViewModeFitWidth;
        private System.Windows.Controls.Primitives.ToggleButton toggleButtonPresentationModeSinglePage;
        private System.Windows.Controls.Primitives.ToggleButton toggleButtonPresentationModeSingleContinuous;
        private System.Windows.Controls.Primitives.ToggleButton toggleButtonPresentationModeFacing;
        private System.Windows.Controls.Primitives.ToggleButton toggleButtonPresentationModeFacingContinuous;
        private System.Windows.Controls.Primitives.ToggleButton toggleButtonPresentationModeFacingCover;
        private System.Windows.Controls.Primitives.ToggleButton toggleButtonPresentationModeFacingCoverContinuous;
        private Button buttonRotateClockwise;
        private Button buttonRotateCounterClockwise;

        #region Properties (dependency)

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="AllowRotation" /> property.
        /// </summary>
        public static readonly DependencyProperty AllowRotationProperty =
            DependencyProperty.Register("AllowRotation", typeof(bool), typeof(PreviewControlEx),
                                        new PropertyMetadata(true, OnAllowRotationPropertyChanged));

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="SwipeDirection" /> property.
        /// </summary>
        public static readonly DependencyProperty SwipeDirectionProperty =
            DependencyProperty.Register("SwipeDirection", typeof(PreviewSwipeDirections), typeof(PreviewControlEx),
                                        new PropertyMetadata(PreviewSwipeDirections.None));

        /// <summary>
        ///     Die Eigenschaft SwipeDirection liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public PreviewSwipeDirections SwipeDirection
        {
            // Bound into the AnimationView's SwipeDirectionProperty by GetHostContent.
            // ShowDocument swaps slots itself only for SwipeLeft or SwipeRight and otherwise
            // routes the path through CurrentDocument.
            get { return (PreviewSwipeDirections)GetValue(SwipeDirectionProperty); }
            set { SetValue(SwipeDirectionProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CurrentDocument" /> property.
        /// </summary>
        public static readonly DependencyProperty CurrentDocumentProperty =
            DependencyProperty.Register("CurrentDocument", typeof(string), typeof(PreviewControlEx),
                                        new PropertyMetadata(string.Empty, OnCurrentDocumentPropertyChanged));

        /// <summary>
        ///     Die Eigenschaft CurrentDocument liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public string CurrentDocument
        {
            // Setting a non-empty path writes it into the next Documents slot and opens it;
            // setting null or empty shows the empty-document template. The default is an empty
            // string, so no callback fires until a value is actually set.
            get { return (string)GetValue(CurrentDocumentProperty); }
            set { SetValue(CurrentDocumentProperty, value); }
        }

        /// <summary>
        ///     Wird die Eigenschaft für das aktuelle Dokument verändert wird diese Methode aufgerufen.
        /// </summary>
        /// <param name="d">Das DependencyObject für welches das Dokument geändert wird.</param>
        /// <param name="e">Die Parameter für die Änderung der Eigenschaft.</param>
        private static void OnCurrentDocumentPropertyChanged(DependencyObject d,
                                                             DependencyPropertyChangedEventArgs e)
        {
            // The pattern match guards against a call for another DependencyObject and gives the
            // typed control used inside the lambda.
            if(!(d is PreviewControlEx control))
            {
                return;
            }

            // Dispatcher.Invoke runs the body synchronously on the control's UI thread, so a set
            // from another thread still touches Documents and the viewer on that thread, and the
            // setter returns only after the file was handled.
            control.Dispatcher.Invoke(
                    () =>
                    {
                        string newDocument = e.NewValue as string;
                        if(!string.IsNullOrEmpty(newDocument))
                        {
                            // Targets the slot after the selected one, wrapping round the three
                            // entries: with SelectedIndex 2 the index is (2+1)%3 = 0.
                            // SelectedIndex itself is not changed here, unlike in ShowDocument.
                            var index = (control.parentControl.SelectedIndex + 1) % control.Documents.Count;
                            control.Documents[index] = newDocument;
                            // The load result is dropped here, but OpenPdf has already written it
                            // into IsInvalidDocument and switched the host content.
                            control.OpenPdf(newDocument);
                        }
                        else
                        {
                            // An empty value closes the current file and shows
                            // EmptyDocumentTemplate, provided one is set.
                            control.ShowEmptyDocument();
                        }
                    });
        }

        // Returns the first Documents index whose path equals item with ordinal, case-insensitive
        // comparison, so "Report.PDF" matches "report.pdf". Returns -1 for a null list, a null or
        // empty item, or no match.
        protected Int32 GetDocumentIndex(String item)
        {
            if (Documents == null || String.IsNullOrEmpty(item))
            {
                return -1;
            }
            for (var index = 0; index < Documents.Count; index++)
            {
                // ElementAt on a List indexes directly. An empty slot cannot match, because item
                // was already checked to be non-empty.
                if (Documents.ElementAt(index).Equals(item, StringComparison.OrdinalIgnoreCase))
                {
                    return index;
                }
            }

            return -1;
        }


        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="PageViewMode" /> property.
        /// </summary>
        public static readonly DependencyProperty PageViewModeProperty =
            DependencyProperty.Register("PageViewMode", typeof(PdfPageViewMode), typeof(PreviewControlEx),
                                        new PropertyMetadata(PdfPageViewMode.FitWidth));

        /// <summary>
        ///     Die Eigenschaft PageViewMode liest/schreibt den Wert für den "PageViewMode" oder speichert diesen.
        /// </summary>
        public PdfPageViewMode PageViewMode
        {
            // Read only when a file is opened: OpenPdf casts it to PDFViewWPF.PageViewMode, so a
            // change has no effect until the next OpenPdf call.
            get { return (PdfPageViewMode)GetValue(PageViewModeProperty); }
            set { SetValue(PageViewModeProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="PagePresentationMode" /> property.
        /// </summary>
        public static readonly DependencyProperty PagePresentationModeProperty =
            DependencyProperty.Register("PagePresentationMode", typeof(PDFViewWPF.PagePresentationMode), typeof(PreviewControlEx),
                                        new PropertyMetadata(PDFViewWPF.PagePresentationMode.e_facing_continuous,
                                                             OnPagePresentationModeChanged));

        /// <summary>
        ///     Die Eigenschaft PagePresentationMode liest/schreibt den Wert für den "PagePresentationMode" oder speichert diesen.
        /// </summary>
        public PDFViewWPF.PagePresentationMode PagePresentationMode
        {
            // The default is facing-continuous, but a default value triggers no callback; the mode
            // reaches the viewer only when the property is actually set.
            get { return (PDFViewWPF.PagePresentationMode)GetValue(PagePresentationModeProperty); }
            set { SetValue(PagePresentationModeProperty, value); }
        }

        /// <summary>
        ///     Wird die Eigenschaft für den Anzeige-Modus verändert wird diese Methode aufgerufen.
        /// </summary>
        /// <param name="d">Das DependencyObject für welches die Anzeige-Modus geändert wird.</param>
        /// <param name="e">Die Parameter für die Änderung der Eigenschaft.</param>
        private static void OnPagePresentationModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var newPageViewMode = d as PreviewControlEx;
            if (newPageViewMode == null)
            {
                return;
            }

            // Each mode maps to the command of the same name, which calls the viewer's matching
            // Page* method. The commands are executed directly with a null parameter. An unknown
            // value falls to default and changes nothing.
            switch ((PDFViewWPF.PagePresentationMode)e.NewValue)
            {
                case PDFViewWPF.PagePresentationMode.e_single_page:
                    {
                        newPageViewMode.PresentationModeSinglePageCommand.Execute(null);
                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_single_continuous:
                    {
                        newPageViewMode.PresentationModeSingleContinuousCommand.Execute(null);
                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing:
                    {
                        newPageViewMode.PresentationModeFacingCommand.Execute(null);
                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing_continuous:
                    {
                        newPageViewMode.PresentationModeFacingContinuousCommand.Execute(null);
                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing_cover:
                    {
                        newPageViewMode.PresentationModeFacingCoverCommand.Execute(null);
                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing_continuous_cover:
                    {
                        newPageViewMode.PresentationModeFacingCoverContinuousCommand.Execute(null);
                        break;
                    }
                default:
                    {
                        break;
                    }
            }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="PageBorderVisibility" /> property.
        /// </summary>
        public static readonly DependencyProperty PageBorderVisibilityProperty =
            DependencyProperty.Register("PageBorderVisibility", typeof(bool), typeof(PreviewControlEx),
                                        new PropertyMetadata(true));

        /// <summary>
        ///     Die Eigenschaft PageBorderVisibility liest/schreibt den Wert für den "PageBorderVisibility" oder speichert diesen.
        /// </summary>
        public bool PageBorderVisibility
        {
            // Like PageViewMode, applied to the viewer only inside OpenPdf, so a change becomes
            // visible after the next file is opened.
            get { return (bool)GetValue(PageBorderVisibilityProperty); }
            set { SetValue(PageBorderVisibilityProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="SuppressContextMenu" /> property.
        /// </summary>
        public static readonly DependencyProperty SuppressContextMenuProperty =
            DependencyProperty.Register("SuppressContextMenu", typeof(bool), typeof(PreviewControlEx),
                                        new PropertyMetadata(false));


        /// <summary>
        ///     Die Eigenschaft SuppressContextMenu liest/schreibt den Wert für den "SuppressContextMenu" oder speichert diesen.
        /// </summary>
        public bool SuppressContextMenu
        {
            get { return (bool)GetValue(SuppressContextMenuProperty); }
            set { SetValue(SuppressContextMenuProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="EmptyDocumentTemplate" /> property.
        /// </summary>
        public static readonly DependencyProperty EmptyDocumentTemplateProperty =
            DependencyProperty.Register("EmptyDocumentTemplate", typeof(DataTemplate), typeof(PreviewControlEx), new PropertyMetadata(null));

        /// <summary>
        ///     Die Eigenschaft EmptyDocumentTemplate liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public DataTemplate EmptyDocumentTemplate
        {
            // Loaded fresh by ShowEmptyDocument on each use. When it is null, ShowEmptyDocument
            // leaves the current content and the open file untouched.
            get { return (DataTemplate)GetValue(EmptyDocumentTemplateProperty); }
            set { SetValue(EmptyDocumentTemplateProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="EmptyDocumentDataContext" /> property.
        /// </summary>
        public static readonly DependencyProperty EmptyDocumentDataContextProperty =
            DependencyProperty.Register("EmptyDocumentDataContext", typeof(object), typeof(PreviewControlEx),
                                        new PropertyMetadata(null));

        /// <summary>
        ///     Die Eigenschaft EmptyDocumentDataContext liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public DataTemplate EmptyDocumentDataContext
        {
            // Read by the binding that ShowEmptyDocument places on the empty-document visual's
            // DataContext, found through a FindAncestor search for this control.
            get { return (DataTemplate)GetValue(EmptyDocumentDataContextProperty); }
            set { SetValue(EmptyDocumentDataContextProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="InvalidDocumentTemplate" /> property.
        /// </summary>
        public static readonly DependencyProperty InvalidDocumentTemplateProperty =
            DependencyProperty.Register("InvalidDocumentTemplate", typeof(DataTemplate), typeof(PreviewControlEx), new PropertyMetadata(null));

        /// <summary>
        ///     Die Eigenschaft InvalidDocumentTemplate liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public DataTemplate InvalidDocumentTemplate
        {
            // Shown by OpenPdf when a file fails to load. Without it, the viewer host itself stays
            // in the content host after the failure.
            get { return (DataTemplate)GetValue(InvalidDocumentTemplateProperty); }
            set { SetValue(InvalidDocumentTemplateProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="IsInvalidDocument" /> property.
        /// </summary>
        public static readonly DependencyProperty IsInvalidDocumentProperty =
            DependencyProperty.Register("IsInvalidDocument", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft IsInvalidDocument liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsInvalidDocument
        {
            // Set by OpenPdf to the inverse of the load result. It feeds IsInvalidOrEmptyDocument,
            // which disables most commands while it is true.
            get { return (bool)GetValue(IsInvalidDocumentProperty); }
            protected set { SetValue(IsInvalidDocumentProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanZoomIn" /> property.
        /// </summary>
        public static readonly DependencyProperty CanZoomInProperty =
            DependencyProperty.Register("CanZoomIn", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanZoomIn liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanZoomIn
        {
            // The Can* flags are snapshots written by UpdateValidActions for bindings. They stay
            // as they are until that method runs again after a page, zoom, document or
            // AllowRotation change.
            get { return (bool)GetValue(CanZoomInProperty); }
            protected set { SetValue(CanZoomInProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanZoomOut" /> property.
        /// </summary>
        public static readonly DependencyProperty CanZoomOutProperty =
            DependencyProperty.Register("CanZoomOut", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanZoomOut liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanZoomOut
        {
            get { return (bool)GetValue(CanZoomOutProperty); }
            protected set { SetValue(CanZoomOutProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanZoom" /> property.
        /// </summary>
        public static readonly DependencyProperty CanZoomProperty =
            DependencyProperty.Register("CanZoom", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanZoom liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanZoom
        {
            // Public setter, unlike the other Can* flags; UpdateValidActions sets it to CanZoomIn
            // || CanZoomOut.
            get { return (bool)GetValue(CanZoomProperty); }
            set { SetValue(CanZoomProperty, value); }
        }

        public bool AllowRotation
        {
            // Default true. It gates all four rotate commands, and a change immediately recomputes
            // the Can* flags through OnAllowRotationPropertyChanged.
            get { return (bool)GetValue(AllowRotationProperty); }
            set { SetValue(AllowRotationProperty, value); }
        }

        /// <summary>
        ///     Wird die Eigenschaft AllowRotation verändert wird diese Methode aufgerufen.
        /// </summary>
        /// <param name="d">Das <see cref="DependencyObject" /> für welches die Allow-Rotation geändert wird.</param>
        /// <param name="e">Die Parameter für die Änderung der Eigenschaft.</param>
        private static void OnAllowRotationPropertyChanged(DependencyObject d,
                                                         DependencyPropertyChangedEventArgs e)
        {
            PreviewControlEx control = d as PreviewControlEx;
            if(control == null)
            {
                return;
            }
            // Recomputes CanRotate, and with it every other Can* flag, from the current viewer
            // state.
            control.UpdateValidActions();
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanRotate" /> property.
        /// </summary>
        public static readonly DependencyProperty CanRotateProperty =
            DependencyProperty.Register("CanRotate", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanRotate liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanRotate
        {
            get { return (bool)GetValue(CanRotateProperty); }
            protected set { SetValue(CanRotateProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanGoToNextPage" /> property.
        /// </summary>
        public static readonly DependencyProperty CanGoToNextPageProperty =
            DependencyProperty.Register("CanGoToNextPage", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanGoToNextPage liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanGoToNextPage
        {
            get { return (bool)GetValue(CanGoToNextPageProperty); }
            protected set { SetValue(CanGoToNextPageProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanGoToPreviousPage" /> property.
        /// </summary>
        public static readonly DependencyProperty CanGoToPreviousPageProperty =
            DependencyProperty.Register("CanGoToPreviousPage", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanGoToPreviousPage liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanGoToPreviousPage
        {
            get { return (bool)GetValue(CanGoToPreviousPageProperty); }
            protected set { SetValue(CanGoToPreviousPageProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanGoToFirstPage" /> property.
        /// </summary>
        public static readonly DependencyProperty CanGoToFirstPageProperty =
            DependencyProperty.Register("CanGoToFirstPage", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanGoToFirstPage liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanGoToFirstPage
        {
            get { return (bool)GetValue(CanGoToFirstPageProperty); }
            protected set { SetValue(CanGoToFirstPageProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanGoToLastPage" /> property.
        /// </summary>
        public static readonly DependencyProperty CanGoToLastPageProperty =
            DependencyProperty.Register("CanGoToLastPage", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanGoToLastPage liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanGoToLastPage
        {
            get { return (bool)GetValue(CanGoToLastPageProperty); }
            protected set { SetValue(CanGoToLastPageProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CanGoToPage" /> property.
        /// </summary>
        public static readonly DependencyProperty CanGoToPageProperty =
            DependencyProperty.Register("CanGoToPage", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(false));

        /// <summary>
        ///     Die Eigenschaft CanGoToPage liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool CanGoToPage
        {
            // Derived in UpdateValidActions from first-or-last availability, so for a loaded
            // document it is true exactly when there is more than one page.
            get { return (bool)GetValue(CanGoToPageProperty); }
            set { SetValue(CanGoToPageProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="ZoomFactorMin" /> property.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorMinProperty =
            DependencyProperty.Register("ZoomFactorMin", typeof(double), typeof(PreviewControlEx),
                                        new PropertyMetadata(0.01, (o, e) =>
                                        {
                                            var control = o as PreviewControlEx;
                                            if (control == null || control.PdfControl == null)
                                            {
                                                return;
                                            }

                                            // Pushes the new limit into an already located viewer.
                                            // If no viewer exists yet, the PdfControl getter
                                            // copies ZoomFactorMin when it first finds one, so an
                                            // earlier value still applies.
                                            control.PdfControl.ZoomFactorMin = (double) e.NewValue;
                                        }));

        /// <summary>
        ///     Die Eigenschaft ZoomFactorMin liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public double ZoomFactorMin
        {
            // Default 0.01. It is the floor ExecuteZoomOutCommand clamps to and the value
            // CanExecuteZoomOutCommand compares against.
            get { return (double)GetValue(ZoomFactorMinProperty); }
            set { SetValue(ZoomFactorMinProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="ZoomFactorMax" /> property.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorMaxProperty =
            DependencyProperty.Register("ZoomFactorMax", typeof(double), typeof(PreviewControlEx),
                                        new PropertyMetadata(64.0, (o, e) =>
                                        {
                                            var control = o as PreviewControlEx;
                                            if (control == null || control.PdfControl == null)
                                            {
                                                return;
                                            }

                                            // Same pattern as ZoomFactorMin: an existing viewer
                                            // gets the limit now, a later one gets it when
                                            // PdfControl first finds it.
                                            control.PdfControl.ZoomFactorMax = (double)e.NewValue;
                                        }));

        /// <summary>
        ///     Die Eigenschaft ZoomFactorMax liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public double ZoomFactorMax
        {
            // Default 64. ExecuteZoomInCommand clamps to it, so a zoom of 60 times 1.25 = 75
            // becomes 64.
            get { return (double)GetValue(ZoomFactorMaxProperty); }
            set { SetValue(ZoomFactorMaxProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="ZoomFactor" /> property.
        /// </summary>
        public static readonly DependencyProperty ZoomFactorProperty =
            DependencyProperty.Register("ZoomFactor", typeof(double), typeof(PreviewControlEx),
                                        new PropertyMetadata(1.0, OnZoomFactorChanged));

        /// <summary>
        ///     Die Eigenschaft ZoomFactor liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public double ZoomFactor
        {
            // Default 1.0. Written from outside, it moves the viewer through OnZoomFactorChanged;
            // written by PdfControl_CurrentZoomChanged, it mirrors the viewer's own zoom.
            get { return (double)GetValue(ZoomFactorProperty); }
            set { SetValue(ZoomFactorProperty, value); }
        }

        private static void OnZoomFactorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = d as PreviewControlEx;
            if (control == null || control.PdfControl == null)
            {
                return;
            }

            // Skips values within 0.0001 of the viewer's zoom. This ends the loop when
            // PdfControl_CurrentZoomChanged copies viewer.Zoom back into ZoomFactor: this callback
            // then finds the viewer already at that value and returns.
            if (Math.Abs(control.PdfControl.GetZoom() - (double) e.NewValue) < 0.0001)
            {
                return;
            }

            // SetZoomValue applies the zoom to the viewer and also updates the slider, the zoom
            // text and both neighbouring viewers.
            control.SetZoomValue((double) e.NewValue);
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="PageCount" /> property.
        /// </summary>
        public static readonly DependencyProperty PageCountProperty =
            DependencyProperty.Register("PageCount", typeof(int), typeof(PreviewControlEx), new PropertyMetadata(0));

        /// <summary>
        ///     Die Eigenschaft PageCount liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public int PageCount
        {
            // Written from the viewer in PdfControl_OnSetDoc, and forced to 1 when an invalid or
            // empty document visual is shown.
            get { return (int)GetValue(PageCountProperty); }
            set { SetValue(PageCountProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="CurrentPage" /> property.
        /// </summary>
        public static readonly DependencyProperty CurrentPageProperty =
            DependencyProperty.Register("CurrentPage", typeof(int), typeof(PreviewControlEx),
                                        new PropertyMetadata(1, (o, e) =>
                                        {
                                            var control = o as PreviewControlEx;

                                            if (control == null)
                                            {
                                                return;
                                            }

                                            // Only a real change navigates.
                                            // PdfControl_CurrentPageNumberChanged also writes
                                            // here, so a viewer reporting page 3 leads to
                                            // GotoPage("3") on a viewer already showing page 3.
                                            // Setting it while no document path is set is refused
                                            // by CanExecuteGoToPageCommand.
                                            if ((int) e.OldValue != (int) e.NewValue)
                                            {
                                                // Goes through GotoPage and its string parsing, so
                                                // the int becomes text and is parsed back; values
                                                // below 1 are ignored there.
                                                control.GotoPage(e.NewValue.ToString());
                                            }

                                        }));

        /// <summary>Die Eigenschaft CurrentPage liest/schreibt den Wert oder speichert diesen.</summary>
        public int CurrentPage
        {
            get { return (int)GetValue(CurrentPageProperty); }
            set { SetValue(CurrentPageProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonGoToFirstPageVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonGoToFirstPageVisibleProperty =
            DependencyProperty.Register("IsButtonGoToFirstPageVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonGoToFirstPageVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonGoToFirstPageVisible
        {
            // The Is*Visible flags default to true, but InitializeData sets each of them to false
            // in the constructor. This class only writes them; a template can bind to them to show
            // or hide its parts.
            get { return (bool)GetValue(IsButtonGoToFirstPageVisibleProperty); }
            set { SetValue(IsButtonGoToFirstPageVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonGoToLastPageVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonGoToLastPageVisibleProperty =
            DependencyProperty.Register("IsButtonGoToLastPageVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonGoToLastPageVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonGoToLastPageVisible
        {
            get { return (bool)GetValue(IsButtonGoToLastPageVisibleProperty); }
            set { SetValue(IsButtonGoToLastPageVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonGoToPreviousPageVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonGoToPreviousPageVisibleProperty =
            DependencyProperty.Register("IsButtonGoToPreviousPageVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonGoToPreviousPageVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonGoToPreviousPageVisible
        {
            get { return (bool)GetValue(IsButtonGoToPreviousPageVisibleProperty); }
            set { SetValue(IsButtonGoToPreviousPageVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonGoToNextPageVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonGoToNextPageVisibleProperty =
            DependencyProperty.Register("IsButtonGoToNextPageVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonGoToNextPageVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonGoToNextPageVisible
        {
            get { return (bool)GetValue(IsButtonGoToNextPageVisibleProperty); }
            set { SetValue(IsButtonGoToNextPageVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonZoomInVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonZoomInVisibleProperty =
            DependencyProperty.Register("IsButtonZoomInVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonZoomInVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonZoomInVisible
        {
            get { return (bool)GetValue(IsButtonZoomInVisibleProperty); }
            set { SetValue(IsButtonZoomInVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonCloseVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonCloseVisibleProperty =
            DependencyProperty.Register("IsButtonCloseVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonCloseVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonCloseVisible
        {
            get { return (bool)GetValue(IsButtonCloseVisibleProperty); }
            set { SetValue(IsButtonCloseVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonZoomOutVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonZoomOutVisibleProperty =
            DependencyProperty.Register("IsButtonZoomOutVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonZoomOutVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonZoomOutVisible
        {
            get { return (bool)GetValue(IsButtonZoomOutVisibleProperty); }
            set { SetValue(IsButtonZoomOutVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsTextBoxCurrentPageVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsTextBoxCurrentPageVisibleProperty =
            DependencyProperty.Register("IsTextBoxCurrentPageVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsTextBoxCurrentPageVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsTextBoxCurrentPageVisible
        {
            get { return (bool)GetValue(IsTextBoxCurrentPageVisibleProperty); }
            set { SetValue(IsTextBoxCurrentPageVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsLabelPageCountVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsLabelPageCountVisibleProperty =
            DependencyProperty.Register("IsLabelPageCountVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsLabelPageCountVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsLabelPageCountVisible
        {
            get { return (bool)GetValue(IsLabelPageCountVisibleProperty); }
            set { SetValue(IsLabelPageCountVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsSliderZoomVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsSliderZoomVisibleProperty =
            DependencyProperty.Register("IsSliderZoomVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsSliderZoomVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsSliderZoomVisible
        {
            get { return (bool)GetValue(IsSliderZoomVisibleProperty); }
            set { SetValue(IsSliderZoomVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsTextBoxZoomVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsTextBoxZoomVisibleProperty =
            DependencyProperty.Register("IsTextBoxZoomVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsTextBoxZoomVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsTextBoxZoomVisible
        {
            get { return (bool)GetValue(IsTextBoxZoomVisibleProperty); }
            set { SetValue(IsTextBoxZoomVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonViewModeFitPageVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonViewModeFitPageVisibleProperty =
            DependencyProperty.Register("IsButtonViewModeFitPageVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonViewModeFitPageVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonViewModeFitPageVisible
        {
            get { return (bool)GetValue(IsButtonViewModeFitPageVisibleProperty); }
            set { SetValue(IsButtonViewModeFitPageVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonViewModeFitWidthVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonViewModeFitWidthVisibleProperty =
            DependencyProperty.Register("IsButtonViewModeFitWidthVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonViewModeFitWidthVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonViewModeFitWidthVisible
        {
            get { return (bool)GetValue(IsButtonViewModeFitWidthVisibleProperty); }
            set { SetValue(IsButtonViewModeFitWidthVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonPresentationModeSinglePageVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonPresentationModeSinglePageVisibleProperty =
            DependencyProperty.Register("IsToggleButtonPresentationModeSinglePageVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonPresentationModeSinglePageVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonPresentationModeSinglePageVisible
        {
            get { return (bool)GetValue(IsToggleButtonPresentationModeSinglePageVisibleProperty); }
            set { SetValue(IsToggleButtonPresentationModeSinglePageVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonPresentationModeSingleContinuousVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonPresentationModeSingleContinuousVisibleProperty =
            DependencyProperty.Register("IsToggleButtonPresentationModeSingleContinuousVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonPresentationModeSingleContinuousVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonPresentationModeSingleContinuousVisible
        {
            get { return (bool)GetValue(IsToggleButtonPresentationModeSingleContinuousVisibleProperty); }
            set { SetValue(IsToggleButtonPresentationModeSingleContinuousVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonPresentationModeFacingVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonPresentationModeFacingVisibleProperty =
            DependencyProperty.Register("IsToggleButtonPresentationModeFacingVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonPresentationModeFacingVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonPresentationModeFacingVisible
        {
            get { return (bool)GetValue(IsToggleButtonPresentationModeFacingVisibleProperty); }
            set { SetValue(IsToggleButtonPresentationModeFacingVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonPresentationModeFacingContinuousVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonPresentationModeFacingContinuousVisibleProperty =
            DependencyProperty.Register("IsToggleButtonPresentationModeFacingContinuousVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonPresentationModeFacingContinuousVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonPresentationModeFacingContinuousVisible
        {
            get { return (bool)GetValue(IsToggleButtonPresentationModeFacingContinuousVisibleProperty); }
            set { SetValue(IsToggleButtonPresentationModeFacingContinuousVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonPresentationModeFacingCoverVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonPresentationModeFacingCoverVisibleProperty =
            DependencyProperty.Register("IsToggleButtonPresentationModeFacingCoverVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonPresentationModeFacingCoverVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonPresentationModeFacingCoverVisible
        {
            get { return (bool)GetValue(IsToggleButtonPresentationModeFacingCoverVisibleProperty); }
            set { SetValue(IsToggleButtonPresentationModeFacingCoverVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonPresentationModeFacingCoverContinuousVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonPresentationModeFacingCoverContinuousVisibleProperty =
            DependencyProperty.Register("IsToggleButtonPresentationModeFacingCoverContinuousVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonPresentationModeFacingCoverContinuousVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonPresentationModeFacingCoverContinuousVisible
        {
            get { return (bool)GetValue(IsToggleButtonPresentationModeFacingCoverContinuousVisibleProperty); }
            set { SetValue(IsToggleButtonPresentationModeFacingCoverContinuousVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonRotateClockwiseVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonRotateClockwiseVisibleProperty =
            DependencyProperty.Register("IsButtonRotateClockwiseVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonRotateClockwiseVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonRotateClockwiseVisible
        {
            get { return (bool)GetValue(IsButtonRotateClockwiseVisibleProperty); }
            set { SetValue(IsButtonRotateClockwiseVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsButtonRotateCounterClockwiseVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsButtonRotateCounterClockwiseVisibleProperty =
            DependencyProperty.Register("IsButtonRotateCounterClockwiseVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsButtonRotateCounterClockwiseVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsButtonRotateCounterClockwiseVisible
        {
            get { return (bool)GetValue(IsButtonRotateCounterClockwiseVisibleProperty); }
            set { SetValue(IsButtonRotateCounterClockwiseVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonPanToolVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonPanToolVisibleProperty =
            DependencyProperty.Register("IsToggleButtonPanToolVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonPanToolVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonPanToolVisible
        {
            get { return (bool)GetValue(IsToggleButtonPanToolVisibleProperty); }
            set { SetValue(IsToggleButtonPanToolVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonTextSelectRectVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonTextSelectRectVisibleProperty =
            DependencyProperty.Register("IsToggleButtonTextSelectRectVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonTextSelectRectVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonTextSelectRectVisible
        {
            get { return (bool)GetValue(IsToggleButtonTextSelectRectVisibleProperty); }
            set { SetValue(IsToggleButtonTextSelectRectVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonTextSelectStructVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonTextSelectStructVisibleProperty =
            DependencyProperty.Register("IsToggleButtonTextSelectStructVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonTextSelectStructVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonTextSelectStructVisible
        {
            get { return (bool)GetValue(IsToggleButtonTextSelectStructVisibleProperty); }
            set { SetValue(IsToggleButtonTextSelectStructVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonAnnotationEditToolVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonAnnotationEditToolVisibleProperty =
            DependencyProperty.Register("IsToggleButtonAnnotationEditToolVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonAnnotationEditToolVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonAnnotationEditToolVisible
        {
            get { return (bool)GetValue(IsToggleButtonAnnotationEditToolVisibleProperty); }
            set { SetValue(IsToggleButtonAnnotationEditToolVisibleProperty, value); }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty"/> for the <see cref="IsToggleButtonStickyNoteVisible"/> property.
        /// </summary>
        public static readonly DependencyProperty IsToggleButtonStickyNoteVisibleProperty =
            DependencyProperty.Register("IsToggleButtonStickyNoteVisible", typeof(bool), typeof(PreviewControlEx), new PropertyMetadata(true));

        /// <summary>
        /// Die Eigenschaft IsToggleButtonStickyNoteVisible liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public bool IsToggleButtonStickyNoteVisible
        {
            get { return (bool)GetValue(IsToggleButtonStickyNoteVisibleProperty); }
            set { SetValue(IsToggleButtonStickyNoteVisibleProperty, value); }
        }

        #endregion

        #region Properties (other)

        // The AnimationView built once by GetHostContent and kept, so OpenPdf and later template
        // parts can put it back into the content host after an empty or invalid visual replaced
        // it.
        private FrameworkElement pdfViewer;

        // Re-evaluated on every read. It is null before a viewer is found or while the viewer
        // holds no document, which makes the page navigation checks return false.
        private PDFDoc Document
        {
            get
            {
                return GetActiveDocument();
            }
        }

        // Three entries, one per AnimationView item, created in InitializeData. Entries are paths
        // or empty strings, and this class only overwrites them in place, so the modulo arithmetic
        // on Count in ShowDocument keeps pointing at a valid slot.
        protected List<string> Documents { get; private set; }

        public ToolManager ToolManager
        {
            get
            {
                // Lazily cached from the active viewer, so it is meant to be read only after the
                // template and host exist, because PdfControl is null before then.
                return toolManager ?? (toolManager = PdfControl.ToolManager);
            }
        }

        private PdfViewUserControl PdfControl
        {
            get
            {
                // Returns the cached viewer, or null while no AnimationView exists; otherwise it
                // searches the visual tree of the current slot.
                if(activePdfControl != null || parentControl == null)
                {
                    return activePdfControl;
                }

                var dependencyObject = parentControl.CurrentDocumentControl;
                // OnDpSearchCallback accepts every candidate, so whichever PdfViewUserControl
                // descendant the utility returns first is used.
                activePdfControl = Utilities.GetDescendantFromType<PdfViewUserControl>(dependencyObject, false, OnDpSearchCallback);
                // The forwarding lambdas are attached only here, on the first successful lookup,
                // so each viewer event reaches this control's public handlers once.
                activePdfControl.CurrentPageNumberChanged += (viewer, page, pages) => CurrentPageNumberChanged?.Invoke(viewer, page, pages);
                activePdfControl.SetDoc += (viewer) => SetDoc?.Invoke(viewer);
                // Copies the current zoom limits, so values set before the viewer existed still
                // apply to it.
                activePdfControl.ZoomFactorMin = ZoomFactorMin;
                activePdfControl.ZoomFactorMax = ZoomFactorMax;

                return activePdfControl;
            }
        }

        private PdfViewUserControl PdfControlNextDocument
        {
            get
            {
                if(nextDocumentPdfControl != null || parentControl == null)
                {
                    return nextDocumentPdfControl;
                }

                var dependencyObject = parentControl.NextDocumentControl;
                // No events are hooked on the neighbouring viewers; in this class they only
                // receive zoom values from SetZoomValue.
                nextDocumentPdfControl = Utilities.GetDescendantFromType<PdfViewUserControl>(dependencyObject, false, OnDpSearchCallback);

                return nextDocumentPdfControl;
            }
        }

        private PdfViewUserControl PdfControlPreviousDocument
        {
            get
            {
                if(previousDocumentPdfControl != null || parentControl == null)
                {
                    return previousDocumentPdfControl;
                }

                var dependencyObject = parentControl.PreviousDocumentControl;
                // Previous neighbour, found the same way from the host's PreviousDocumentControl
                // and cached once found.
                previousDocumentPdfControl = Utilities.GetDescendantFromType<PdfViewUserControl>(dependencyObject, false, OnDpSearchCallback);

                return previousDocumentPdfControl;
            }
        }

        protected bool IsInvalidOrEmptyDocument
        {
            // True when the last load failed or no path is set. Every CanExecute except the
            // view-mode and presentation-mode ones starts with this check.
            get { return IsInvalidDocument || string.IsNullOrEmpty(CurrentDocument); }
        }

        private ContentControl ContentHost
        {
            get
            {
                return contentHost;
            }

            // Builds the AnimationView only for the first non-null template part and hands the
            // same instance to every later one, so reapplying the template keeps the open viewers
            // and the Documents list.
            set
            {
                contentHost = value;

                if(contentHost == null)
                {
                    return;
                }

                if(pdfViewer == null)
                {
                    pdfViewer = GetHostContent();
                }

                contentHost.Content = pdfViewer;
            }
        }

        private Button ButtonGoToFirstPage
        {
            get
            {
                return buttonGoToFirstPage;
            }

            // Detaches the handler from the previous template's button before storing the new one,
            // so a reapplied template leaves no click wired to a discarded part and the handler is
            // not attached twice. The other part properties below follow the same pattern.
            set
            {
                if(buttonGoToFirstPage != null)
                {
                    buttonGoToFirstPage.Click -= buttonGoToFirstPage_Click;
                }

                buttonGoToFirstPage = value;

                if(buttonGoToFirstPage != null)
                {
                    buttonGoToFirstPage.Click += buttonGoToFirstPage_Click;
                }
            }
        }

        private Button ButtonGoToLastPage
        {
            get
            {
                return buttonGoToLastPage;
            }

            set
            {
                if(buttonGoToLastPage != null)
                {
                    buttonGoToLastPage.Click -= buttonGoToLastPage_Click;
                }

                buttonGoToLastPage = value;

                if(buttonGoToLastPage != null)
                {
                    buttonGoToLastPage.Click += buttonGoToLastPage_Click;
                }
            }
        }

        private Button ButtonGoToPreviousPage
        {
            get
            {
                return buttonGoToPreviousPage;
            }

            set
            {
                if(buttonGoToPreviousPage != null)
                {
                    buttonGoToPreviousPage.Click -= buttonGoToPreviousPage_Click;
                }

                buttonGoToPreviousPage = value;

                if(buttonGoToPreviousPage != null)
                {
                    buttonGoToPreviousPage.Click += buttonGoToPreviousPage_Click;
                }
            }
        }

        private Button ButtonGoToNextPage
        {
            get
            {
                return buttonGoToNextPage;
            }

            set
            {
                if(buttonGoToNextPage != null)
                {
                    buttonGoToNextPage.Click -= buttonGoToNextPage_Click;
                }

                buttonGoToNextPage = value;

                if(buttonGoToNextPage != null)
                {
                    buttonGoToNextPage.Click += buttonGoToNextPage_Click;
                }
            }
        }

        private Button ButtonZoomIn
        {
            get
            {
                return buttonZoomIn;
            }

            set
            {
                if(buttonZoomIn != null)
                {
                    buttonZoomIn.Click -= buttonZoomIn_Click;
                }

                buttonZoomIn = value;

                if(buttonZoomIn != null)
                {
                    buttonZoomIn.Click += buttonZoomIn_Click;
                }
            }
        }

        // Plain auto-property: the close button gets no handler here, so its behaviour can only
        // come from the template, for example a binding to ButtonCloseCommand.
        private Button ButtonClose { get; set; }

        private Button ButtonZoomOut
        {
            get
            {
                return buttonZoomOut;
            }

            set
            {
                if(buttonZoomOut != null)
                {
                    buttonZoomOut.Click -= buttonZoomOut_Click;
                }

                buttonZoomOut = value;

                if(buttonZoomOut != null)
                {
                    buttonZoomOut.Click += buttonZoomOut_Click;
                }
            }
        }

        private TextBox TextBoxCurrentPage
        {
            get
            {
                return textBoxCurrentPage;
            }

            // KeyDown is used rather than text changes, so the page is applied only when Return or
            // Tab is pressed.
            set
            {
                if(textBoxCurrentPage != null)
                {
                    textBoxCurrentPage.KeyDown -= textBoxCurrentPage_KeyDown;
                }

                textBoxCurrentPage = value;

                if(textBoxCurrentPage != null)
                {
                    textBoxCurrentPage.KeyDown += textBoxCurrentPage_KeyDown;
                }
            }
        }

        private Label LabelPageCount { get; set; }

        private Slider SliderZoom
        {
            get
            {
                return sliderZoom;
            }

            // ValueChanged drives SetZoomValue directly with the slider value as a zoom factor,
            // because SetZoomValue writes the factor back to the slider unchanged.
            set
            {
                if(sliderZoom != null)
                {
                    sliderZoom.ValueChanged -= sliderZoom_ValueChanged;
                }

                sliderZoom = value;

                if(sliderZoom != null)
                {
                    sliderZoom.ValueChanged += sliderZoom_ValueChanged;
                }
            }
        }

        // Entered text is read as a percentage: Return or Tab applies it through
        // ExecuteSetZoomCommand, which divides by 100.
        private TextBox TextBoxZoom
        {
            get
            {
                return textBoxZoom;
            }

            set
            {
                if(textBoxZoom != null)
                {
                    textBoxZoom.KeyDown -= textBoxZoom_KeyDown;
                }

                textBoxZoom = value;

                if(textBoxZoom != null)
                {
                    textBoxZoom.KeyDown += textBoxZoom_KeyDown;
                }
            }
        }

        private Button ButtonViewModeFitPage
        {
            get
            {
                return buttonViewModeFitPage;
            }

            set
            {
                if(buttonViewModeFitPage != null)
                {
                    buttonViewModeFitPage.Click -= buttonViewModeFitPage_Click;
                }

                buttonViewModeFitPage = value;

                if(buttonViewModeFitPage != null)
                {
                    buttonViewModeFitPage.Click += buttonViewModeFitPage_Click;
                }
            }
        }

        private Button ButtonViewModeFitWidth
        {
            get
            {
                return buttonViewModeFitWidth;
            }

            set
            {
                if(buttonViewModeFitWidth != null)
                {
                    buttonViewModeFitWidth.Click -= buttonViewModeFitWidth_Click;
                }

                buttonViewModeFitWidth = value;

                if(buttonViewModeFitWidth != null)
                {
                    buttonViewModeFitWidth.Click += buttonViewModeFitWidth_Click;
                }
            }
        }

        // The presentation-mode toggles call their commands on Click;
        // UpdatePresentationModeButtonStates sets their IsChecked from the viewer's actual mode.
        private System.Windows.Controls.Primitives.ToggleButton ToggleButtonPresentationModeSinglePage
        {
            get
            {
                return toggleButtonPresentationModeSinglePage;
            }

            set
            {
                if(toggleButtonPresentationModeSinglePage != null)
                {
                    toggleButtonPresentationModeSinglePage.Click -= toggleButtonPresentationModeSinglePage_Click;
                }

                toggleButtonPresentationModeSinglePage = value;

                if(toggleButtonPresentationModeSinglePage != null)
                {
                    toggleButtonPresentationModeSinglePage.Click += toggleButtonPresentationModeSinglePage_Click;
                }
            }
        }


        private System.Windows.Controls.Primitives.ToggleButton ToggleButtonPresentationModeSingleContinuous
        {
            get
            {
                return toggleButtonPresentationModeSingleContinuous;
            }

            set
            {
                if(toggleButtonPresentationModeSingleContinuous != null)
                {
                    toggleButtonPresentationModeSingleContinuous.Click -= toggleButtonPresentationModeSingleContinuous_Click;
                }

                toggleButtonPresentationModeSingleContinuous = value;

                if(toggleButtonPresentationModeSingleContinuous != null)
                {
                    toggleButtonPresentationModeSingleContinuous.Click += toggleButtonPresentationModeSingleContinuous_Click;
                }
            }
        }

        private System.Windows.Controls.Primitives.ToggleButton ToggleButtonPresentationModeFacing
        {
            get
            {
                return toggleButtonPresentationModeFacing;
            }

            set
            {
                if(toggleButtonPresentationModeFacing != null)
                {
                    toggleButtonPresentationModeFacing.Click -= toggleButtonPresentationModeFacing_Click;
                }

                toggleButtonPresentationModeFacing = value;

                if(toggleButtonPresentationModeFacing != null)
                {
                    toggleButtonPresentationModeFacing.Click += toggleButtonPresentationModeFacing_Click;
                }
            }
        }

        private System.Windows.Controls.Primitives.ToggleButton ToggleButtonPresentationModeFacingContinuous
        {
            get
            {
                return toggleButtonPresentationModeFacingContinuous;
            }

            set
            {
                if(toggleButtonPresentationModeFacingContinuous != null)
                {
                    toggleButtonPresentationModeFacingContinuous.Click -= toggleButtonPresentationModeFacingContinuous_Click;
                }

                toggleButtonPresentationModeFacingContinuous = value;

                if(toggleButtonPresentationModeFacingContinuous != null)
                {
                    toggleButtonPresentationModeFacingContinuous.Click += toggleButtonPresentationModeFacingContinuous_Click;
                }
            }
        }

        private System.Windows.Controls.Primitives.ToggleButton ToggleButtonPresentationModeFacingCover
        {
            get
            {
                return toggleButtonPresentationModeFacingCover;
            }

            set
            {
                if(toggleButtonPresentationModeFacingCover != null)
                {
                    toggleButtonPresentationModeFacingCover.Click -= toggleButtonPresentationModeFacingCover_Click;
                }

                toggleButtonPresentationModeFacingCover = value;

                if(toggleButtonPresentationModeFacingCover != null)
                {
                    toggleButtonPresentationModeFacingCover.Click += toggleButtonPresentationModeFacingCover_Click;
                }
            }
        }

        private System.Windows.Controls.Primitives.ToggleButton ToggleButtonPresentationModeFacingCoverContinuous
        {
            get
            {
                return toggleButtonPresentationModeFacingCoverContinuous;
            }

            set
            {
                if(toggleButtonPresentationModeFacingCoverContinuous != null)
                {
                    toggleButtonPresentationModeFacingCoverContinuous.Click -= toggleButtonPresentationModeFacingCoverContinuous_Click;
                }

                toggleButtonPresentationModeFacingCoverContinuous = value;

                if(toggleButtonPresentationModeFacingCoverContinuous != null)
                {
                    toggleButtonPresentationModeFacingCoverContinuous.Click += toggleButtonPresentationModeFacingCoverContinuous_Click;
                }
            }
        }


        // Rotation clicks pass through CanExecute first, so they do nothing while AllowRotation is
        // false or no valid document is loaded.
        private Button ButtonRotateClockwise
        {
            get
            {
                return buttonRotateClockwise;
            }

            set
            {
                if(buttonRotateClockwise != null)
                {
                    buttonRotateClockwise.Click -= buttonRotateClockwise_Click;
                }

                buttonRotateClockwise = value;

                if(buttonRotateClockwise != null)
                {
                    buttonRotateClockwise.Click += buttonRotateClockwise_Click;
                }
            }
        }

        private Button ButtonRotateCounterClockwise
        {
            get
            {
                return buttonRotateCounterClockwise;
            }

            set
            {
                if(buttonRotateCounterClockwise != null)
                {
                    buttonRotateCounterClockwise.Click -= buttonRotateCounterClockwise_Click;
                }

                buttonRotateCounterClockwise = value;

                if(buttonRotateCounterClockwise != null)
                {
                    buttonRotateCounterClockwise.Click += buttonRotateCounterClockwise_Click;
                }
            }
        }

        #endregion

        #region Events (controls)

        // Each click handler checks the matching CanExecute before Execute, because the buttons
        // are not bound to the RelayCommands; a click then does nothing when the action is not
        // currently possible.
        private void buttonGoToPreviousPage_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteGoToPreviousPageCommand())
            {
                ExecuteGoToPreviousPageCommand();
            }
        }

        private void buttonGoToNextPage_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteGoToNextPageCommand())
            {
                ExecuteGoToNextPageCommand();
            }
        }

        private void buttonGoToLastPage_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteGoToLastPageCommand())
            {
                ExecuteGoToLastPageCommand();
            }
        }

        private void buttonGoToFirstPage_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteGoToFirstPageCommand())
            {
                ExecuteGoToFirstPageCommand();
            }
        }

        private void buttonZoomIn_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteZoomInCommand())
            {
                ExecuteZoomInCommand();
            }
        }

        private void buttonZoomOut_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteZoomOutCommand())
            {
                ExecuteZoomOutCommand();
            }
        }

        // Only Return or Tab commit the typed page; other keys just edit the text. A non-numeric
        // or non-positive entry fails CanExecuteGoToPageCommand and is ignored, leaving the text
        // as typed.
        private void textBoxCurrentPage_KeyDown(object sender, KeyEventArgs e)
        {
            if(e.Key != Key.Return && e.Key != Key.Tab)
            {
                return;
            }

            if(CanExecuteGoToPageCommand(TextBoxCurrentPage.Text))
            {
                ExecuteGoToPageCommand(TextBoxCurrentPage.Text);
            }
        }

        // Skips the change caused by SetZoomValue writing the slider; a user drag passes the
        // slider value straight on as a zoom factor.
        private void sliderZoom_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            if(canSliderForwardValue)
            {
                SetZoomValue(SliderZoom.Value);
            }
        }

        // Same Return or Tab commit as the page box. CanExecuteSetZoomCommand checks only the
        // document, so the text is parsed in ExecuteSetZoomCommand, which ignores non-positive or
        // unparsable input.
        private void textBoxZoom_KeyDown(object sender, KeyEventArgs e)
        {
            if(e.Key != Key.Return && e.Key != Key.Tab)
            {
                return;
            }

            if(CanExecuteSetZoomCommand(TextBoxZoom.Text))
            {
                ExecuteSetZoomCommand(TextBoxZoom.Text);
            }
        }

        // The view-mode checks always return true, so these clicks reach the viewer even with no
        // document loaded.
        private void buttonViewModeFitPage_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteViewModeFitPageCommand())
            {
                ExecuteViewModeFitPageCommand();
            }
        }

        private void buttonViewModeFitWidth_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteViewModeFitWidthCommand())
            {
                ExecuteViewModeFitWidthCommand();
            }
        }

        // Presentation-mode checks also always return true; the click goes straight to the
        // viewer's Page* method.
        private void toggleButtonPresentationModeSinglePage_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecutePresentationModeSinglePageCommand())
            {
                ExecutePresentationModeSinglePageCommand();
            }
        }

        private void toggleButtonPresentationModeSingleContinuous_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecutePresentationModeSingleContinuousCommand())
            {
                ExecutePresentationModeSingleContinuousCommand();
            }
        }

        private void toggleButtonPresentationModeFacing_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecutePresentationModeFacingCommand())
            {
                ExecutePresentationModeFacingCommand();
            }
        }

        private void toggleButtonPresentationModeFacingContinuous_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecutePresentationModeFacingContinuousCommand())
            {
                ExecutePresentationModeFacingContinuousCommand();
            }
        }

        private void toggleButtonPresentationModeFacingCover_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecutePresentationModeFacingCoverCommand())
            {
                ExecutePresentationModeFacingCoverCommand();
            }
        }

        private void toggleButtonPresentationModeFacingCoverContinuous_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecutePresentationModeFacingCoverContinuousCommand())
            {
                ExecutePresentationModeFacingCoverContinuousCommand();
            }
        }

        private void buttonRotateClockwise_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteRotateClockwiseCommand())
            {
                ExecuteRotateClockwiseCommand();
            }
        }

        private void buttonRotateCounterClockwise_Click(object sender, RoutedEventArgs e)
        {
            if(CanExecuteRotateCounterClockwiseCommand())
            {
                ExecuteRotateCounterClockwiseCommand();
            }
        }

        #endregion

        #region ICommands

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="ShowNextDocumentCommand" /> property.
        /// </summary>
        public static readonly DependencyProperty ShowNextDocumentCommandProperty =
            DependencyProperty.Register("ShowNextDocumentCommand", typeof(ICommand), typeof(PreviewControlEx),
                                        new PropertyMetadata(null));

        // Supplied from outside. The swipe handlers call CanExecute and Execute with this control
        // as parameter when a leftward swipe happens while the viewer cannot scroll further right.
        public ICommand ShowNextDocumentCommand
        {
            get
            {
                return (ICommand)GetValue(ShowNextDocumentCommandProperty);
            }

            set
            {
                SetValue(ShowNextDocumentCommandProperty, value);
            }
        }

        // Public entry for a command handler to hand over the next file; a null or empty path is
        // ignored.
        public void ShowNextDocument(string document)
        {
            if(!string.IsNullOrEmpty(document))
            {
                ShowDocument(document);
            }
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="ShowPreviousDocumentCommand" /> property.
        /// </summary>
        public static readonly DependencyProperty ShowPreviousDocumentCommandProperty =
            DependencyProperty.Register("ShowPreviousDocumentCommand", typeof(ICommand), typeof(PreviewControlEx),
                                        new PropertyMetadata(null));

        public ICommand ShowPreviousDocumentCommand
        {
            get
            {
                return (ICommand)GetValue(ShowPreviousDocumentCommandProperty);
            }

            set
            {
                SetValue(ShowPreviousDocumentCommandProperty, value);
            }
        }

        // Uses the same ShowDocument as ShowNextDocument, so the new file is placed in the slot
        // after the selected one whatever the swipe direction.
        public void ShowPreviousDocument(string document)
        {
            if(!string.IsNullOrEmpty(document))
            {
                ShowDocument(document);
            }
        }

        /// <summary>
        /// Zeigt das übergebene Dokument an
        /// </summary>
        /// <param name="filePath">Der Pfad zur Datei</param>
        private void ShowDocument(string filePath)
        {
            // Computed before the switch; SelectedIndex 2 gives (2+1)%3 = 0, SelectedIndex 0 gives
            // 1.
            var nextIndex = (parentControl.SelectedIndex + 1) % Documents.Count;
            switch (SwipeDirection)
            {
                case PreviewSwipeDirections.SwipeRight:
                case PreviewSwipeDirections.SwipeLeft:
                    // only show next document if current animation is killed
                    if (!parentControl.IsAnimating)
                    {
                        // Clears every slot first, so only the newly shown file remains listed,
                        // then writes its path into the next slot before SelectedIndex changes to
                        // it.
                        ResetOldDocuments();
                        Documents[nextIndex] = filePath;
                        // ZoomFactor is saved before SelectedIndex changes and re-applied after
                        // opening, so the new document keeps the zoom of the one swiped away.
                        var oldZoom = ZoomFactor;
                        parentControl.SelectedIndex = nextIndex;
                        // Opens directly through the viewer's own OpenPdf rather than this class's
                        // OpenPdf, so IsInvalidDocument and the invalid-document template are not
                        // touched on this path.
                        PdfControl.OpenPdf(filePath);
                        SetZoomValue(oldZoom);
                    }
                    break;
                default:
                    // Any other SwipeDirection, including None, sets CurrentDocument, whose
                    // callback writes the slot and opens through this class's OpenPdf. Setting the
                    // same path again raises no change callback, so the file is not reopened.
                    CurrentDocument = filePath;
                    break;
            }
        }

        /// <summary>
        /// The CommandRelay for the GoToNextPage command.
        /// </summary>
        protected RelayCommand GoToNextPageCommand { get; private set; }
        protected virtual void ExecuteGoToNextPageCommand()
        {
            PdfControl.NextPage();
        }

        protected virtual bool CanExecuteGoToNextPageCommand()
        {
            // Requires a set path, a loaded PDFDoc and a current page below the page count, so it
            // is false on page 5 of 5. GoToLastPage uses the identical test.
            return !IsInvalidOrEmptyDocument && Document != null && PdfControl.GetCurrentPageNumber() < PdfControl.GetPageCount();
        }

        // The public methods repeat the CanExecute check, so code calling them directly gets the
        // same guard as the toolbar buttons.
        public void GoToNextPage()
        {
            if(CanExecuteGoToNextPageCommand())
            {
                ExecuteGoToNextPageCommand();
            }
        }

        /// <summary>
        /// The CommandRelay for the GoToPreviousPage command.
        /// </summary>
        protected RelayCommand GoToPreviousPageCommand { get; private set; }
        protected virtual void ExecuteGoToPreviousPageCommand()
        {
            PdfControl.PrevPage();
        }

        protected virtual bool CanExecuteGoToPreviousPageCommand()
        {
            // Allowed from page 2 upward; GoToFirstPage uses the identical test.
            return !IsInvalidOrEmptyDocument && Document != null && PdfControl.GetCurrentPageNumber() > 1;
        }

        public void GoToPreviousPage()
        {
            if(CanExecuteGoToPreviousPageCommand())
            {
                ExecuteGoToPreviousPageCommand();
            }
        }

        /// <summary>
        /// The CommandRelay for the GoToLastPage command.
        /// </summary>
        protected RelayCommand GoToLastPageCommand { get; private set; }
        protected virtual void ExecuteGoToLastPageCommand()
        {
            PdfControl.LastPage();
        }

        protected virtual bool CanExecuteGoToLastPageCommand()
        {
            return !IsInvalidOrEmptyDocument && Document != null && PdfControl.GetCurrentPageNumber() < PdfControl.GetPageCount();
        }

        public void GoToLastPage()
        {
            if(CanExecuteGoToLastPageCommand())
            {
                ExecuteGoToLastPageCommand();
            }
        }

        /// <summary>
        /// The CommandRelay for the GoToFirstPage command.
        /// </summary>
        protected RelayCommand GoToFirstPageCommand { get; private set; }
        protected virtual void ExecuteGoToFirstPageCommand()
        {
            PdfControl.FirstPage();
        }

        protected virtual bool CanExecuteGoToFirstPageCommand()
        {
            return !IsInvalidOrEmptyDocument && Document != null && PdfControl.GetCurrentPageNumber() > 1;
        }

        public void GoToFirstPage()
        {
            if(CanExecuteGoToFirstPageCommand())
            {
                ExecuteGoToFirstPageCommand();
            }
        }

        // Takes text, as from the page box or the CurrentPage callback: " 7 " goes to page 7,
        // while "0", "-2" or "x" do nothing.
        public void GotoPage(string pageNumber)
        {
            if(CanExecuteGoToPageCommand(pageNumber))
            {
                ExecuteGoToPageCommand(pageNumber);
            }
        }

        /// <summary>
        /// The CommandRelay for the GoToPage command.
        /// </summary>
        protected RelayCommand<string> GoToPageCommand { get; private set; }
        protected virtual void ExecuteGoToPageCommand(string pageNumber)
        {
            // Parses and checks positivity again, so calling Execute without CanExecute still
            // ignores non-positive numbers. A number above the page count is passed to the viewer
            // as it is.
            var extractPageNumber = ExtractPageNumber(pageNumber);
            if(extractPageNumber > 0)
            {
                PdfControl.SetCurrentPage(extractPageNumber);
            }
        }

        protected virtual bool CanExecuteGoToPageCommand(string pageNumber)
        {
            return !IsInvalidOrEmptyDocument && ExtractPageNumber(pageNumber) > 0;
        }

        /// <summary>
        ///     The <see cref="DependencyProperty" /> for the <see cref="ButtonCloseCommand" /> property.
        /// </summary>
        public static readonly DependencyProperty ButtonCloseCommandProperty =
            DependencyProperty.Register("ButtonCloseCommand", typeof(ICommand), typeof(PreviewControlEx),
                                        new PropertyMetadata(null));

        /// <summary>
        /// Die Eigenschaft ButtonCloseCommand liest/schreibt den Wert oder speichert diesen.
        /// </summary>
        public ICommand ButtonCloseCommand
        {
            // Held for the template to bind; this class does not execute it.
            get
            {
                return (ICommand)GetValue(ButtonCloseCommandProperty);
            }

            set
            {
                SetValue(ButtonCloseCommandProperty, value);
            }
        }

        /// <summary>
        /// The CommandRelay for the ZoomIn command.
        /// </summary>
        protected RelayCommand ZoomInCommand { get; private set; }
        protected virtual void ExecuteZoomInCommand()
        {
            // Steps by a factor of 1.25 from the viewer's current zoom rather than from
            // ZoomFactor, capped at ZoomFactorMax: 1.0 gives 1.25, and 60 gives 75, which is cut
            // to 64.
            double newZoom = PdfControl.GetZoom() * 1.25;
            if(newZoom > ZoomFactorMax)
            {
                newZoom = ZoomFactorMax;
            }

            SetZoomValue(newZoom);
        }

        protected virtual bool CanExecuteZoomInCommand()
        {
            // Compares ZoomFactor, not the viewer's zoom; the two agree once
            // PdfControl_CurrentZoomChanged has copied the viewer's value.
            return !IsInvalidOrEmptyDocument && ZoomFactor < ZoomFactorMax;
        }

        public void ZoomIn()
        {
            if(CanExecuteZoomInCommand())
            {
                ExecuteZoomInCommand();
            }
        }

        public void ZoomOut()
        {
            if (CanExecuteZoomOutCommand())
            {
                ExecuteZoomOutCommand();
            }
        }

        /// <summary>
        /// The CommandRelay for the ZoomOut command.
        /// </summary>
        public RelayCommand ZoomOutCommand { get; private set; }
        protected virtual void ExecuteZoomOutCommand()
        {
            // Divides by 1.25 and floors at ZoomFactorMin: 1.0 gives 0.8, and 0.012 gives 0.0096,
            // which is raised to 0.01.
            double newZoom = PdfControl.GetZoom() / 1.25;
            if(newZoom < ZoomFactorMin)
            {
                newZoom = ZoomFactorMin;
            }

            SetZoomValue(newZoom);
        }

        protected virtual bool CanExecuteZoomOutCommand()
        {
            // Mirrors the zoom-in check against the lower limit; with ZoomFactor at 0.01 it is
            // false.
            return !IsInvalidOrEmptyDocument && ZoomFactor > ZoomFactorMin;
        }

        /// <summary>
        /// The CommandRelay for the SetZoom command.
        /// </summary>
        protected RelayCommand<string> SetZoomCommand { get; private set; }
        protected virtual void ExecuteSetZoomCommand(string zoomValue)
        {
            var extractedZoomValue = ExtractZoomValue(zoomValue);
            if(extractedZoomValue > 0)
            {
                // The text is a percentage: "150" parses to 150 and becomes factor 1.5, with
                // SwipeDeltaX supplying the 100. Text that does not parse, or is zero or negative,
                // changes nothing.
                SetZoomValue(extractedZoomValue / SwipeDeltaX);
            }
        }

        protected virtual bool CanExecuteSetZoomCommand(string zoomValue)
        {
            // Checks only for a document; the text itself is validated in ExecuteSetZoomCommand.
            return !IsInvalidOrEmptyDocument;
        }

        /// <summary>
        /// The CommandRelay for the ViewModeFitPage command.
        /// </summary>
        protected RelayCommand ViewModeFitPageCommand { get; private set; }
        protected virtual void ExecuteViewModeFitPageCommand()
        {
            // Sets fit-page mode on the viewer for the current file only. PageViewMode is not
            // updated, so the next OpenPdf applies that property's mode again.
            PdfControl.SetPageViewMode(PDFViewWPF.PageViewMode.e_fit_page);
        }

        protected virtual bool CanExecuteViewModeFitPageCommand()
        {
            // Always true: view-mode and presentation-mode actions are allowed with no document
            // and go straight to the viewer.
            return true;
        }

        /// <summary>
        /// The CommandRelay for the ViewModeFitWidth command.
        /// </summary>
        public RelayCommand ViewModeFitWidthCommand { get; private set; }
        protected virtual void ExecuteViewModeFitWidthCommand()
        {
            PdfControl.SetPageViewMode(PDFViewWPF.PageViewMode.e_fit_width);
        }

        protected virtual bool CanExecuteViewModeFitWidthCommand()
        {
            return true;
        }

        /// <summary>
        /// The CommandRelay for the PresentationModeSinglePage command.
        /// </summary>
        protected RelayCommand PresentationModeSinglePageCommand { get; private set; }
        protected virtual void ExecutePresentationModeSinglePageCommand()
        {
            // Presentation changes go straight to the viewer; the PagePresentationMode property is
            // not written back, so it can differ from the viewer's mode after a toolbar click.
            PdfControl.PageSingle();
        }

        protected virtual bool CanExecutePresentationModeSinglePageCommand()
        {
            return true;
        }

        /// <summary>
        /// The CommandRelay for the PresentationModeSingleContinuous command.
        /// </summary>
        protected RelayCommand PresentationModeSingleContinuousCommand { get; private set; }
        protected virtual void ExecutePresentationModeSingleContinuousCommand()
        {
            PdfControl.PageSingleContinuous();
        }

        protected virtual bool CanExecutePresentationModeSingleContinuousCommand()
        {
            return true;
        }

        /// <summary>
        /// The CommandRelay for the PresentationModeFacing command.
        /// </summary>
        protected RelayCommand PresentationModeFacingCommand { get; private set; }
        protected virtual void ExecutePresentationModeFacingCommand()
        {
            PdfControl.PageFacing();
        }

        protected virtual bool CanExecutePresentationModeFacingCommand()
        {
            return true;
        }

        /// <summary>
        /// The CommandRelay for the PresentationModeFacingContinuous command.
        /// </summary>
        protected RelayCommand PresentationModeFacingContinuousCommand { get; private set; }
        protected virtual void ExecutePresentationModeFacingContinuousCommand()
        {
            PdfControl.PageFacingContinuous();
        }

        protected virtual bool CanExecutePresentationModeFacingContinuousCommand()
        {
            return true;
        }

        /// <summary>
        /// The CommandRelay for the PresentationModeFacingCover command.
        /// </summary>
        protected RelayCommand PresentationModeFacingCoverCommand { get; private set; }
        protected virtual void ExecutePresentationModeFacingCoverCommand()
        {
            PdfControl.PageFacingCover();
        }

        protected virtual bool CanExecutePresentationModeFacingCoverCommand()
        {
            return true;
        }

        /// <summary>
        /// The CommandRelay for the PresentationModeFacingCoverContinuous command.
        /// </summary>
        protected RelayCommand PresentationModeFacingCoverContinuousCommand { get; private set; }
        protected virtual void ExecutePresentationModeFacingCoverContinuousCommand()
        {
            PdfControl.PageFacingCoverContinous();
        }

        protected virtual bool CanExecutePresentationModeFacingCoverContinuousCommand()
        {
            return true;
        }

        /// <summary>
        /// The CommandRelay for the RotateClockwise command.
        /// </summary>
        protected RelayCommand RotateClockwiseCommand { get; private set; }
        protected virtual void ExecuteRotateClockwiseCommand()
        {
            // View and document rotations use separate viewer methods, but all four rotate actions
            // share the same AllowRotation and document check.
            PdfControl.RotateClockwiseView();
        }

        protected virtual bool CanExecuteRotateClockwiseCommand()
        {
            return !IsInvalidOrEmptyDocument && AllowRotation;
        }

        public void RotateClockwise()
        {
            if(CanExecuteRotateClockwiseCommand())
            {
                ExecuteRotateClockwiseCommand();
            }
        }

        /// <summary>
        /// The CommandRelay for the RotateCounterClockwise command.
        /// </summary>
        protected RelayCommand RotateCounterClockwiseCommand { get; private set; }
        protected virtual void ExecuteRotateCounterClockwiseCommand()
        {
            PdfControl.RotateCounterClockwiseView();
        }

        protected virtual bool CanExecuteRotateCounterClockwiseCommand()
        {
            return !IsInvalidOrEmptyDocument && AllowRotation;
        }

        public void RotateCounterClockwise()
        {
            if(CanExecuteRotateCounterClockwiseCommand())
            {
                ExecuteRotateCounterClockwiseCommand();
            }
        }

        /// <summary>
        /// The CommandRelay for the RotateClockwiseDocument command.
        /// </summary>
        protected RelayCommand RotateClockwiseDocumentCommand { get; private set; }
        protected virtual void ExecuteRotateClockwiseDocumentCommand()
        {
            PdfControl.RotateClockwiseDocument();
        }

        // Document rotations have commands and public methods but no template part.
        // UpdateValidActions derives CanRotate from the clockwise view check, which is the same
        // expression as this one.
        protected virtual bool CanExecuteRotateClockwiseDocumentCommand()
        {
            return !IsInvalidOrEmptyDocument && AllowRotation;
        }

        public void RotateClockwiseDocument()
        {
            if(CanExecuteRotateClockwiseDocumentCommand())
            {
                ExecuteRotateClockwiseDocumentCommand();
            }
        }

        /// <summary>
        /// The CommandRelay for the RotateCounterClockwiseDocument command.
        /// </summary>
        protected RelayCommand RotateCounterClockwiseDocumentCommand { get; private set; }
        protected virtual void ExecuteRotateCounterClockwiseDocumentCommand()
        {
            PdfControl.RotateCounterClockwiseDocument();
        }

        protected virtual bool CanExecuteRotateCounterClockwiseDocumentCommand()
        {
            return !IsInvalidOrEmptyDocument && AllowRotation;
        }

        public void RotateCounterClockwiseDocument()
        {
            if(CanExecuteRotateCounterClockwiseDocumentCommand())
            {
                ExecuteRotateCounterClockwiseDocumentCommand();
            }
        }

        #endregion

        #endregion

        /// <summary>
        /// Setzt alle gemerkten Dokumente zurück
        /// </summary>
        private void ResetOldDocuments()
        {
            // Blanks all three slots in place, keeping the list at three entries so the indices
            // used by ShowDocument and GetDocumentIndex stay valid.
            for (var index = 0; index < Documents.Count; index++)
            {
                Documents[index] = string.Empty;
            }
        }

        #region Methods (private/static)

        private static void LicenseControls()
        {
            // Runs on every construction, before InitializePdfNet makes its other PDFNet calls.
            PDFNet.Initialize("YOUR_PDFNET_LICENSE_KEY");
        }

        private static void InitializePdfNet()
        {
            // Places PDFNet temporary files in a folder Benutzer\<lNummer>\Temp under the
            // directory of sExePath; disk caching then follows
            // PdfViewerCreationOptions.Instance.IsCachingEnabled.
            PDFNet.SetTempPath(Path.Combine(
                Path.GetDirectoryName(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sExePath), 
                $"Benutzer\\{galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer}\\Temp"));
            
            PDFNet.SetDefaultDiskCachingEnabled(PdfViewerCreationOptions.Instance.IsCachingEnabled);
        }

        private void InitializeData()
        {
            // Three slots, one per item the AnimationView shows from its ItemsSource. They start
            // empty, so no file opens until CurrentDocument or ShowDocument supplies a path.
            Documents = new List<string> { string.Empty, string.Empty, string.Empty };
            #region Buttons being disabled (testing)
            // Every Is*Visible flag is switched off here, overriding the true defaults; a template
            // bound to them hides those parts unless a caller sets the flags back after
            // construction.
            IsButtonCloseVisible = false;
            IsButtonGoToFirstPageVisible = false;
            IsButtonGoToLastPageVisible = false;
            IsButtonGoToNextPageVisible = false;
            IsButtonGoToPreviousPageVisible = false;
            IsButtonRotateClockwiseVisible = false;
            IsButtonRotateCounterClockwiseVisible = false;
            IsButtonViewModeFitPageVisible = false;
            IsButtonViewModeFitWidthVisible = false;
            IsButtonZoomInVisible = false;
            IsButtonZoomOutVisible = false;
            IsLabelPageCountVisible = false;
            IsSliderZoomVisible = false;
            IsTextBoxCurrentPageVisible = false;
            IsTextBoxZoomVisible = false;
            IsToggleButtonAnnotationEditToolVisible = false;
            IsToggleButtonPanToolVisible = false;
            IsToggleButtonPresentationModeFacingContinuousVisible = false;
            IsToggleButtonPresentationModeFacingCoverContinuousVisible = false;
            IsToggleButtonPresentationModeFacingCoverVisible = false;
            IsToggleButtonPresentationModeFacingVisible = false;
            IsToggleButtonPresentationModeSingleContinuousVisible = false;
            IsToggleButtonPresentationModeSinglePageVisible = false;
            IsToggleButtonStickyNoteVisible = false;
            IsToggleButtonTextSelectRectVisible = false;
            IsToggleButtonTextSelectStructVisible = false;
            #endregion
            // Explicitly false, the same as the property's default.
            SuppressContextMenu = false;
        }

        private void InitializeEvents()
        {
            // Loaded fills the page box and the toggle states; the viewer-level events are hooked
            // later, in parentControl_Loaded.
            Loaded += PDFViewerControl_Loaded;
        }

        private void InitializeCommands()
        {
            // Each RelayCommand wraps the same virtual Execute/CanExecute pair that the click
            // handlers and public methods use, so a subclass override changes all three routes at
            // once.
            GoToFirstPageCommand = new RelayCommand(ExecuteGoToFirstPageCommand, CanExecuteGoToFirstPageCommand);
            GoToLastPageCommand = new RelayCommand(ExecuteGoToLastPageCommand, CanExecuteGoToLastPageCommand);
            GoToNextPageCommand = new RelayCommand(ExecuteGoToNextPageCommand, CanExecuteGoToNextPageCommand);
            GoToPreviousPageCommand = new RelayCommand(ExecuteGoToPreviousPageCommand, CanExecuteGoToPreviousPageCommand);
            GoToPageCommand = new RelayCommand<string>(ExecuteGoToPageCommand, CanExecuteGoToPageCommand);
            ZoomInCommand = new RelayCommand(ExecuteZoomInCommand, CanExecuteZoomInCommand);
            ZoomOutCommand = new RelayCommand(ExecuteZoomOutCommand, CanExecuteZoomOutCommand);
            SetZoomCommand = new RelayCommand<string>(ExecuteSetZoomCommand, CanExecuteSetZoomCommand);
            ViewModeFitPageCommand = new RelayCommand(ExecuteViewModeFitPageCommand, CanExecuteViewModeFitPageCommand);
            ViewModeFitWidthCommand = new RelayCommand(ExecuteViewModeFitWidthCommand, CanExecuteViewModeFitWidthCommand);
            PresentationModeSinglePageCommand = new RelayCommand(ExecutePresentationModeSinglePageCommand, CanExecutePresentationModeSinglePageCommand);
            PresentationModeSingleContinuousCommand = new RelayCommand(ExecutePresentationModeSingleContinuousCommand, CanExecutePresentationModeSingleContinuousCommand);
            PresentationModeFacingCommand = new RelayCommand(ExecutePresentationModeFacingCommand, CanExecutePresentationModeFacingCommand);
            PresentationModeFacingContinuousCommand = new RelayCommand(ExecutePresentationModeFacingContinuousCommand, CanExecutePresentationModeFacingContinuousCommand);
            PresentationModeFacingCoverCommand = new RelayCommand(ExecutePresentationModeFacingCoverCommand, CanExecutePresentationModeFacingCoverCommand);
            PresentationModeFacingCoverContinuousCommand = new RelayCommand(ExecutePresentationModeFacingCoverContinuousCommand, CanExecutePresentationModeFacingCoverContinuousCommand);
            RotateClockwiseCommand = new RelayCommand(ExecuteRotateClockwiseCommand, CanExecuteRotateClockwiseCommand);
            RotateCounterClockwiseCommand = new RelayCommand(ExecuteRotateCounterClockwiseCommand, CanExecuteRotateCounterClockwiseCommand);
            RotateClockwiseDocumentCommand = new RelayCommand(ExecuteRotateClockwiseDocumentCommand, CanExecuteRotateClockwiseDocumentCommand);
            RotateCounterClockwiseDocumentCommand = new RelayCommand(ExecuteRotateCounterClockwiseDocumentCommand, CanExecuteRotateCounterClockwiseDocumentCommand);
        }

        private static bool OnDpSearchCallback(PdfViewUserControl dependencyObject)
        {
            // Accepts every PdfViewUserControl the descendant search offers.
            return true;
        }

        private PDFDoc GetActiveDocument()
        {
            // Null-conditional: returns null while no viewer has been found.
            return PdfControl?.GetPDFDoc();
        }

        private FrameworkElement GetHostContent()
        {
            // Created once per control with SelectedIndex 0 and the Documents list as ItemsSource,
            // so its items are the three path strings.
            parentControl = new AnimationView
            {
                SelectedIndex = 0,
                ItemsSource = Documents
            };
            // Binds the host's SwipeDirection to this control's property with this control as
            // source, so later changes here reach the host.
            parentControl.SetBinding(AnimationView.SwipeDirectionProperty,
                new Binding("SwipeDirection") { Source = this });
            parentControl.Loaded += parentControl_Loaded;
            // Each item is rendered as a new PdfViewUserControl from a template built in code; the
            // PdfControl getters find these inside the host's current, next and previous document
            // controls.
            parentControl.ItemTemplate = new DataTemplate(typeof(PdfViewUserControl))
            {
                VisualTree = new FrameworkElementFactory(typeof(PdfViewUserControl))
            };
            return parentControl;
        }

        private void parentControl_Loaded(object sender, RoutedEventArgs e)
        {
            // The first block hooks the viewer's mouse-wheel and save events; the second waits
            // until the viewer has a CurrentView before hooking zoom, set-document and page
            // events. Each block runs once, guarded by its own flag.
            if (!isParentControlLoadedAndEventsInitialized)
            {
                PdfControl.PreviewMouseWheel += PdfControl_PreviewMouseWheel;
                PdfControl.SaveModifiedDocument += PdfControl_SaveModifiedDocument;
                isParentControlLoadedAndEventsInitialized = true;
            }
            if (PdfControl?.CurrentView != null && !isParentControlLoadedAndEventsInitialized2)
            {
                PdfControl.CurrentView.CurrentZoomChanged += PdfControl_CurrentZoomChanged;
                PdfControl.CurrentView.OnSetDoc += PdfControl_OnSetDoc;
                PdfControl.CurrentView.CurrentPageNumberChanged += PdfControl_CurrentPageNumberChanged;
                isParentControlLoadedAndEventsInitialized2 = true;
            }
            // With no path set yet, shows the empty-document template once the host has loaded.
            if (string.IsNullOrEmpty(CurrentDocument))
            {
                ShowEmptyDocument();
            }
        }

        // Re-applies the current ZoomFactor to all viewers and the zoom controls.
        private void SetZoomValue()
        {
            SetZoomValue(ZoomFactor);
        }

        private void SetZoomValue(double zoom)
        {
            // Viewer first, then the UI. The slider write is bracketed by the flag so its
            // ValueChanged does not call back into this method.
            PdfControl.SetZoom(zoom);

            canSliderForwardValue = false;
            if(SliderZoom != null)
            {
                SliderZoom.Value = zoom;
            }

            canSliderForwardValue = true;
            if(TextBoxZoom != null)
            {
                // Shows the factor as a percent with at most one decimal: 1.25 gives "125", 0.3333
                // gives "33.3", 2.0 gives "200".
                TextBoxZoom.Text = $"{zoom * SwipeDeltaX:0.#}";
            }

            // The neighbouring viewers receive the same zoom; their getters search for them first
            // if they are not cached yet.
            if(PdfControlNextDocument != null)
            {
                PdfControlNextDocument.SetZoom(zoom);
            }

            if(PdfControlPreviousDocument != null)
            {
                PdfControlPreviousDocument.SetZoom(zoom);
            }
        }

        public void UpdateValidActions()
        {
            // Stores each CanExecute result in its dependency property so bindings can enable
            // toolbar items. It is called after a document is set, a page or zoom change, an
            // AllowRotation change, and when an empty or invalid visual is shown.
            CanGoToFirstPage = CanExecuteGoToFirstPageCommand();
            CanGoToLastPage = CanExecuteGoToLastPageCommand();
            CanGoToNextPage = CanExecuteGoToNextPageCommand();
            CanGoToPreviousPage = CanExecuteGoToPreviousPageCommand();
            // True when at least one of first or last is possible, which for a loaded document
            // means more than one page; on page 1 of 1 both are false.
            CanGoToPage = CanGoToFirstPage || CanGoToLastPage;
            // Only the clockwise view check is used; the other three rotate checks use the same
            // expression.
            CanRotate = CanExecuteRotateClockwiseCommand();
            CanZoomIn = CanExecuteZoomInCommand();
            CanZoomOut = CanExecuteZoomOutCommand();
            CanZoom = CanZoomIn || CanZoomOut;
        }

        public void UpdatePresentationModeButtonStates()
        {
            // Clears all six toggles first, so after the switch at most one is checked; with no
            // viewer or no view all stay cleared.
            if(ToggleButtonPresentationModeSinglePage != null)
            {
                ToggleButtonPresentationModeSinglePage.IsChecked = false;
            }

            if(ToggleButtonPresentationModeSingleContinuous != null)
            {
                ToggleButtonPresentationModeSingleContinuous.IsChecked = false;
            }

            if(ToggleButtonPresentationModeFacing != null)
            {
                ToggleButtonPresentationModeFacing.IsChecked = false;
            }

            if(ToggleButtonPresentationModeFacingContinuous != null)
            {
                ToggleButtonPresentationModeFacingContinuous.IsChecked = false;
            }

            if(ToggleButtonPresentationModeFacingCover != null)
            {
                ToggleButtonPresentationModeFacingCover.IsChecked = false;
            }

            if(ToggleButtonPresentationModeFacingCoverContinuous != null)
            {
                ToggleButtonPresentationModeFacingCoverContinuous.IsChecked = false;
            }

            if(PdfControl == null || PdfControl.CurrentView == null)
            {
                return;
            }

            // Checks the toggle that matches the viewer's actual mode, not the
            // PagePresentationMode property.
            switch(PdfControl.CurrentView.GetPagePresentationMode())
            {
                case PDFViewWPF.PagePresentationMode.e_single_page:
                    {
                        if(ToggleButtonPresentationModeSinglePage != null)
                        {
                            ToggleButtonPresentationModeSinglePage.IsChecked = true;
                        }

                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_single_continuous:
                    {
                        if(ToggleButtonPresentationModeSingleContinuous != null)
                        {
                            ToggleButtonPresentationModeSingleContinuous.IsChecked = true;
                        }

                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing:
                    {
                        if(ToggleButtonPresentationModeFacing != null)
                        {
                            ToggleButtonPresentationModeFacing.IsChecked = true;
                        }

                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing_continuous:
                    {
                        if(ToggleButtonPresentationModeFacingContinuous != null)
                        {
                            ToggleButtonPresentationModeFacingContinuous.IsChecked = true;
                        }

                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing_cover:
                    {
                        if(ToggleButtonPresentationModeFacingCover != null)
                        {
                            ToggleButtonPresentationModeFacingCover.IsChecked = true;
                        }

                        break;
                    }
                case PDFViewWPF.PagePresentationMode.e_facing_continuous_cover:
                    {
                        if(ToggleButtonPresentationModeFacingCoverContinuous != null)
                        {
                            ToggleButtonPresentationModeFacingCoverContinuous.IsChecked = true;
                        }

                        break;
                    }
                default:
                    {
                        break;
                    }
            }
        }

        #endregion

        #region Events (controls)

        // Refreshes the toggle states when the viewer reports a layout change.
        private void PDFViewerControl_LayoutChanged(PDFViewWPF viewer)
        {
            UpdatePresentationModeButtonStates();
        }

        // On load, shows the viewer's current page in the page box and syncs the presentation-mode
        // toggles.
        private void PDFViewerControl_Loaded(object sender, RoutedEventArgs e)
        {
            if(TextBoxCurrentPage != null)
            {
                TextBoxCurrentPage.Text = PdfControl.GetCurrentPageNumber().ToString();
            }

            UpdatePresentationModeButtonStates();
        }

        private void PdfControl_OnSetDoc(PDFViewWPF viewer)
        {
            // make sure zoom factor is valid
            SetZoomValue(ZoomFactor);

            // After re-applying ZoomFactor to the newly set document, stores its page count,
            // scrolls to the top and recomputes the Can* flags.
            PageCount = viewer.GetPageCount();
            viewer.SetVScrollPos(0.0);
            UpdateValidActions();
        }

        private void PdfControl_CurrentPageNumberChanged(PDFViewWPF viewer, Int32 currentPage, Int32 totalPages)
        {
            // BeginInvoke queues the update on the UI thread without blocking the viewer's
            // callback. Setting CurrentPage then runs its callback, which calls GotoPage for the
            // page the viewer already shows.
            Dispatcher.BeginInvoke(new System.Action(() =>
            {
                CurrentPage = currentPage;
                UpdateValidActions();
            }));
        }

        // Mirrors a viewer page change into the page text box when that part exists.
        private void PDFViewerControl_CurrentPageNumberChanged(PDFViewWPF viewer, int currentPage, int totalPages)
        {
            if (TextBoxCurrentPage != null)
            {
                TextBoxCurrentPage.Text = currentPage.ToString();
            }
        }

        private void PdfControl_CurrentZoomChanged(PDFViewWPF viewer)
        {
            // Pushes the viewer's zoom out to the slider, text box and neighbours, then stores it
            // in ZoomFactor; OnZoomFactorChanged finds it within 0.0001 of the viewer and returns,
            // ending the loop.
            SetZoomValue(viewer.GetZoom());
            ZoomFactor = viewer.Zoom;
            UpdateValidActions();
            CurrentZoomChanged?.Invoke(viewer);
        }

        private void PdfControl_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {

        }

        private void PdfControl_SaveModifiedDocument(object sender, Shared.View.Controls.EventArgs.SaveModifiedDocumentEventArgs e)
        {
            // Re-raises through the virtual OnSaveModifiedDocument, so a subclass can intercept
            // the save request.
            OnSaveModifiedDocument(sender, e);
        }

        #endregion

        #region Events (control)

        /// <summary>
        /// Diese Methode liest die Controls die im Template vorhanden sind, wird nach <see cref="FrameworkElement.ApplyTemplate" /> aufgerufen.
        /// </summary>
        public override void OnApplyTemplate()
        {
            // Each part assignment goes through its property setter, which moves handlers from the
            // old part to the new one; a part the template lacks becomes null.
            base.OnApplyTemplate();

            ButtonGoToFirstPage = GetTemplateChild("PART_ButtonGoToFirstPage") as Button;
            ButtonGoToLastPage = GetTemplateChild("PART_ButtonGoToLastPage") as Button;
            ButtonGoToNextPage = GetTemplateChild("PART_ButtonGoToNextPage") as Button;
            ButtonGoToPreviousPage = GetTemplateChild("PART_ButtonGoToPreviousPage") as Button;
            ButtonZoomIn = GetTemplateChild("PART_ButtonZoomIn") as Button;
            ButtonZoomOut = GetTemplateChild("PART_ButtonZoomOut") as Button;

            TextBoxCurrentPage = GetTemplateChild("PART_TextBoxCurrentPage") as TextBox;
            LabelPageCount = GetTemplateChild("PART_LabelPageCount") as Label;
            SliderZoom = GetTemplateChild("PART_SliderZoom") as Slider;
            TextBoxZoom = GetTemplateChild("PART_TextBoxZoom") as TextBox;
            ButtonViewModeFitPage = GetTemplateChild("PART_ButtonViewModeFitPage") as Button;
            ButtonViewModeFitWidth = GetTemplateChild("PART_ButtonViewModeFitWidth") as Button;
            ButtonClose = GetTemplateChild("PART_ButtonClose") as Button;
            ToggleButtonPresentationModeSinglePage = GetTemplateChild("PART_ToggleButtonPresentationModeSinglePage") as System.Windows.Controls.Primitives.ToggleButton;
            ToggleButtonPresentationModeSingleContinuous = GetTemplateChild("PART_ToggleButtonPresentationModeSingleContinuous") as System.Windows.Controls.Primitives.ToggleButton;
            ToggleButtonPresentationModeFacing = GetTemplateChild("PART_ToggleButtonPresentationModeFacing") as System.Windows.Controls.Primitives.ToggleButton;
            ToggleButtonPresentationModeFacingContinuous = GetTemplateChild("PART_ToggleButtonPresentationModeFacingContinuous") as System.Windows.Controls.Primitives.ToggleButton;
            ToggleButtonPresentationModeFacingCover = GetTemplateChild("PART_ToggleButtonPresentationModeFacingCover") as System.Windows.Controls.Primitives.ToggleButton;
            ToggleButtonPresentationModeFacingCoverContinuous = GetTemplateChild("PART_ToggleButtonPresentationModeFacingCoverContinuous") as System.Windows.Controls.Primitives.ToggleButton;
            ButtonRotateClockwise = GetTemplateChild("PART_ButtonRotateClockwise") as Button;
            ButtonRotateCounterClockwise = GetTemplateChild("PART_ButtonRotateCounterClockwise") as Button;

            // Assigned last: its setter builds or reuses the AnimationView. Without this part
            // there is no viewer host and no swipe handling.
            ContentHost = GetTemplateChild("PART_ContentHost") as ContentControl;
            if (ContentHost == null)
            {
                return;
            }
            // Swipe detection uses only press and release on the content host; no move events are
            // tracked, just the start and end points.
            ContentHost.TouchDown += ContentHost_TouchDown;
            ContentHost.TouchUp += ContentHost_TouchUp;
            ContentHost.MouseDown += ContentHost_MouseDown;
            ContentHost.MouseUp += ContentHost_MouseUp;
        }

        private void ContentHost_MouseUp(object sender, MouseButtonEventArgs e)
        {
            // A release without a recorded left press, such as one whose press happened outside
            // the host, is ignored.
            if(mouseStartPoint == DefaultMouseStartPoint)
            {
                Console.WriteLine(@"ContentHost_ContentHost_MouseUp: NO starting TOUCHPOINT!");
                return;
            }

            if(PdfControl == null || PdfControl.CurrentView == null)
            {
                return;
            }

            // Positions are relative to this control. Example: press at (400,300), release at
            // (250,320) gives dX = -150 and dY = 20, which passes |dX| > 100 and |dY| < 50.
            var mouseEndPoint = e.GetPosition(this);
            double deltaX = mouseEndPoint.X - mouseStartPoint.X;
            double deltaY = mouseEndPoint.Y - mouseStartPoint.Y;

            Console.WriteLine($@"ContentHost_ContentHost_MouseUp: dX={deltaX}, dY={deltaY}");

            if(Math.Abs(deltaX) > SwipeDeltaX && Math.Abs(deltaY) < SwipeDeltaY)
            {
                Console.WriteLine($@"ContentHost_ContentHost_MouseUp: canScrollRight={PdfControl.CurrentView.CanViewerScrollRight()}, canScrollLeft={PdfControl.CurrentView.CanViewerScrollLeft()}");

                // A leftward drag asks for the next document only when the viewer cannot scroll
                // further right, so a wide page pans first. Whenever this first test fails,
                // including a leftward drag while the viewer can still scroll right, the else
                // branch runs the previous-document command if the viewer cannot scroll left.
                if(deltaX < 0.0 && !PdfControl.CurrentView.CanViewerScrollRight())
                {
                    if(ShowNextDocumentCommand != null && ShowNextDocumentCommand.CanExecute(this))
                    {
                        ShowNextDocumentCommand.Execute(this);
                    }
                }
                else if(!PdfControl.CurrentView.CanViewerScrollLeft() &&
                        ShowPreviousDocumentCommand != null && ShowPreviousDocumentCommand.CanExecute(this))
                {
                    ShowPreviousDocumentCommand.Execute(this);
                }
            }

            Console.WriteLine(@"ContentHost_ContentHost_MouseUp: reset");
            // The start point is reset after every release, swipe or not, so each swipe needs a
            // fresh press.
            mouseStartPoint = DefaultMouseStartPoint;
        }

        private void ContentHost_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Only a left-button press starts a swipe; any other button clears a pending start.
            if(e.ButtonState == MouseButtonState.Pressed && e.ChangedButton == MouseButton.Left)
            {
                mouseStartPoint = e.GetPosition(this);
            }
            else
            {
                mouseStartPoint = DefaultMouseStartPoint;
            }
        }

        private void ContentHost_TouchUp(object sender, TouchEventArgs e)
        {
            Console.WriteLine($@"PreviewControlEx_ContentHost_TouchUp: #points={touchStartPoints.Count}");

            // More than one recorded finger means a multi-touch gesture: all start points are
            // dropped and no swipe is evaluated, so when the second finger lifts it finds none and
            // returns.
            if(touchStartPoints.Count > 1)
            {
                Console.WriteLine(@"PreviewControlEx_ContentHost_TouchUp: TWO (or more) FINGERS!");
                Console.WriteLine(@"PreviewControlEx_ContentHost_TouchUp: clear");
                touchStartPoints.Clear();

                return;
            }

            if(touchStartPoints.Count == 0)
            {
                Console.WriteLine(@"PreviewControlEx_ContentHost_TouchUp: NO starting TOUCHPOINT!");
                return;
            }

            // A lift from a device that never touched down on the host is ignored and leaves the
            // other entries in place.
            if(!touchStartPoints.ContainsKey(e.TouchDevice.Id))
            {
                Console.WriteLine(@"PreviewControlEx_ContentHost_TouchUp: NO MATCHING starting TOUCHPOINT!");
                return;
            }


            if(PdfControl == null || PdfControl.CurrentView == null)
            {
                return;
            }

            // Uses this finger's own start point; the thresholds and direction rules are the same
            // as on the mouse path.
            TouchPoint touchEndPoint = e.GetTouchPoint(this);
            TouchPoint touchStartPoint = touchStartPoints[e.TouchDevice.Id];
            double deltaX = touchEndPoint.Position.X - touchStartPoint.Position.X;
            double deltaY = touchEndPoint.Position.Y - touchStartPoint.Position.Y;

            Console.WriteLine($@"PreviewControlEx_ContentHost_TouchUp: dX={deltaX}, dY={deltaY}");

            if(Math.Abs(deltaX) > SwipeDeltaX && Math.Abs(deltaY) < SwipeDeltaY)
            {
                Console.WriteLine($@"PreviewControlEx_ContentHost_TouchUp: canScrollRight={PdfControl.CurrentView.CanViewerScrollRight()}, canScrollLeft={PdfControl.CurrentView.CanViewerScrollLeft()}");

                if(deltaX < 0.0 && !PdfControl.CurrentView.CanViewerScrollRight())
                {
                    if(ShowNextDocumentCommand != null && ShowNextDocumentCommand.CanExecute(this))
                    {
                        ShowNextDocumentCommand.Execute(this);
                    }
                }
                else if(!PdfControl.CurrentView.CanViewerScrollLeft() &&
                        ShowPreviousDocumentCommand != null && ShowPreviousDocumentCommand.CanExecute(this))
                {
                    ShowPreviousDocumentCommand.Execute(this);
                }
            }

            Console.WriteLine($@"PreviewControlEx_ContentHost_TouchUp: remove {e.TouchDevice.Id}");
            // If the viewer or its view is null, the early return above leaves this finger's entry
            // in place until its next TouchDown renews it.
            touchStartPoints.Remove(e.TouchDevice.Id);
        }

        private void ContentHost_TouchDown(object sender, TouchEventArgs e)
        {
            int touchDeviceId = e.TouchDevice.Id;
            // A repeated TouchDown from the same device replaces its start point, so an old entry
            // does not block a new gesture.
            if(!touchStartPoints.ContainsKey(touchDeviceId))
            {
                Console.WriteLine($@"PreviewControlEx_ContentHost_TouchDown: add {touchDeviceId}");
                touchStartPoints.Add(touchDeviceId, e.GetTouchPoint(this));
            }
            else
            {
                Console.WriteLine($@"PreviewControlEx_ContentHost_TouchDown: renew {touchDeviceId}");
                touchStartPoints[touchDeviceId] = e.GetTouchPoint(this);
            }

            Console.WriteLine($@"PreviewControlEx_ContentHost_TouchDown: #points={touchStartPoints.Count}");
        }

        #endregion

        #region Methods (private/static)


        // Returns 0 for null, blank or unparsable text; it trims first, so " 12 " gives 12.
        // Negative values such as "-3" parse and are then rejected by the callers'
        // greater-than-zero checks.
        private static int ExtractPageNumber(string pageNumber)
        {
            if(string.IsNullOrWhiteSpace(pageNumber))
            {
                return 0;
            }

            int num;
            return !int.TryParse(pageNumber.Trim(), out num) ? 0 : num;
        }

        // double.TryParse without a format provider uses the current culture, so the decimal
        // separator follows the user's settings; blank or invalid text gives 0, which callers
        // ignore.
        private static double ExtractZoomValue(string zoomValue)
        {
            if(string.IsNullOrWhiteSpace(zoomValue))
            {
                return 0.0;
            }

            double num;
            return !double.TryParse(zoomValue.Trim(), out num) ? 0.0 : num;
        }

        // Opens into the active viewer and returns whether the file loaded.
        protected bool OpenPdf(string fileName)
        {
            return OpenPdf(fileName, PdfControl);
        }

        private bool OpenPdf(string fileName, PdfViewUserControl control)
        {
            // The active viewer's file is closed before the target control's zoom is read and the
            // new file opened.
            PdfControl.CloseFile();
            // remember current zoom (OpenPdf will set it to 1.0)
            double currentZoom = control.GetZoom();

            // open file
            bool isValid = control.OpenPdf(fileName);
            // Records the load result; the page view mode, border visibility and remembered zoom
            // are then applied whether or not the load succeeded.
            IsInvalidDocument = !isValid;
            // An enum cast converts by numeric value, so PdfPageViewMode members must keep the
            // same underlying values as PDFViewWPF.PageViewMode.
            control.SetPageViewMode((PDFViewWPF.PageViewMode)PageViewMode);
            control.SetPageBorderVisibility(PageBorderVisibility);
            control.SetZoom(currentZoom);

            if(isValid)
            {
                // Restores the viewer host in case an empty or invalid visual was showing.
                ContentHost.Content = pdfViewer;
                return true;
            }

            if(InvalidDocumentTemplate != null)
            {
                // A fresh copy of the invalid template replaces the viewer, page data is set to 1
                // of 1 and the Can* flags are recomputed; IsInvalidDocument is now true, so they
                // come out false.
                DependencyObject visual = InvalidDocumentTemplate.LoadContent();
                ContentHost.Content = visual;

                PageCount = 1;
                CurrentPage = 1;
                UpdateValidActions();
                return false;
            }

            // Without an invalid template the viewer host stays visible, and false is still
            // returned.
            ContentHost.Content = pdfViewer;
            return false;
        }

        protected void ShowEmptyDocument()
        {
            // No template means nothing changes: the previous file stays open and visible.
            if(EmptyDocumentTemplate == null)
            {
                return;
            }

            DependencyObject visual = EmptyDocumentTemplate.LoadContent();
            if(visual is FrameworkElement frameworkElement)
            {
                // The binding searches upward for this control once the visual sits in
                // ContentHost, making EmptyDocumentDataContext the visual's DataContext.
                var binding = new Binding
                {
                    Path = new PropertyPath("EmptyDocumentDataContext"),
                    RelativeSource = new RelativeSource(RelativeSourceMode.FindAncestor)
                    {
                        AncestorLevel = 1, AncestorType = typeof(PreviewControlEx)
                    }
                };

                frameworkElement.SetBinding(DataContextProperty, binding);
            }

            // Closes the viewer's file before replacing the host content, then reports page 1 of
            // 1. The CurrentPage change triggers GotoPage, which CanExecuteGoToPageCommand refuses
            // while CurrentDocument is empty.
            PdfControl.CloseFile();
            ContentHost.Content = visual;

            PageCount = 1;
            CurrentPage = 1;
            UpdateValidActions();
        }

        #endregion

        // Raises SaveModifiedDocument with this control as sender instead of the viewer that
        // reported the change; the null check skips raising when no handler is attached.
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "WPF")]
        protected virtual void OnSaveModifiedDocument(object sender,
                                                      Shared.View.Controls.EventArgs.SaveModifiedDocumentEventArgs e)
        {
            if (SaveModifiedDocument != null)
            {
                SaveModifiedDocument(this, e);
            }
        }
    }
}
