/*
 * Connects a PDFViewWPF viewer to a set of interchangeable annotation tools and sends most of the
 * viewer's mouse, keyboard, stylus, zoom, layout, page and scroll events to the current Tool
 * through FindNextTool. FindNextTool keeps recreating tools through CreateTool for as long as a
 * handler leaves a NextToolMode that differs from the mode the event started with. CreateTool is
 * the single factory: it builds the tool, transfers state from the old tool, closes it and
 * publishes the new mode. Alongside this, the class finds, rotates, removes and exports stamp
 * annotations, which are FreeText annotations recognised by their title or their "SELVOLIO-ID"
 * custom data, into an .xfdf file beside the document. Tool exceptions are reported through
 * ToolError, while stamp-handling exceptions are appended to a daily log file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using pdftron.Filters;
using pdftron.PDF.Annots;
using pdftron.PDF.Tools;
using pdftron.SDF;
using Selvolio.Shared.Tools.EventArgs;
using galvolin.common.ramain;

namespace pdftron.PDF.Tools
{
    /// <summary>
    /// One instance serves one viewer. The constructor subscribes to the viewer's events and adds
    /// two canvases to the viewer's canvas, so the instance stays tied to that viewer for as long
    /// as those subscriptions exist.
    /// </summary>
    public class ToolManager
    {
        /// <summary>
        /// Backing field for IsStampMode. The setter raises StampModeChanged on every assignment,
        /// even when the value does not change. RaiseAnnotationEditedEvent sets it to false and
        /// RaiseAnnotationRemovedEvent sets it to true.
        /// </summary>
        bool isStampMode;

        /// <summary>
        /// Raw date strings as they were assigned. Null or empty means "use the default" in the
        /// matching getter. Any other value is parsed by Convert.ToDateTime on every read, so an
        /// unparseable string is accepted by the setter and only throws when the property is read.
        /// </summary>
        string receiptDate;
        string deadlineDate;
        string resubmissionDate;

        /// <summary>
        /// Only the constructor assigns this property in the shown code, where it is set to
        /// MenuType.Default.
        /// </summary>
        public MenuType ContextMenuType { get; set; }

        /// <summary>
        /// Full path of the .xfdf sidecar file. When it is null or empty, SaveCurrentDocument and
        /// RemoveSelvoLioStampAnnotation derive the path from the document's file name by swapping
        /// the extension for ".xfdf". The first save that writes stamps stores that derived path
        /// here.
        /// </summary>
        public string XFDF { get; set; }

        /// <summary>
        /// Publishes every assignment to StampModeChanged synchronously, before the setter returns.
        /// </summary>
        public bool IsStampMode
        {
            get { return isStampMode; }
            set
            {
                isStampMode = value;
                if (StampModeChanged != null)
                {
                    StampModeChanged(value);
                }
            }
        }

        /// <summary>
        /// The receipt date (Eingangsdatum).
        /// </summary>
        public string ReceiptDate
        {
            // Returns the stored date reformatted as two-digit day, month and year separated by
            // dots. When nothing is stored, it returns today's date in the same format, so the
            // value is never empty.
            get
            {
                if (string.IsNullOrEmpty(receiptDate))
                {
                    return DateTime.Now.ToString("dd.MM.yy");
                }
                else
                {
                    return Convert.ToDateTime(receiptDate).ToString("dd.MM.yy");
                }
            }
            set { receiptDate = value; }
        }

        /// <summary>
        /// The deadline date (Fristdatum).
        /// </summary>
        public string DeadlineDate
        {
            // With nothing stored, this reports a date 30 days from now. It is computed on each
            // read, so two reads on either side of midnight can differ.
            get
            {
                if (string.IsNullOrEmpty(deadlineDate))
                {
                    var defaultDate = DateTime.Now.AddDays(30);
                    return defaultDate.ToString("dd.MM.yy");
                }
                var date = Convert.ToDateTime(deadlineDate);
                return date.ToString("dd.MM.yy");
            }
            set { deadlineDate = value; }
        }

        /// <summary>
        /// The resubmission date (Wiedervorlage).
        /// </summary>
        public string ResubmissionDate
        {
            // Same scheme as DeadlineDate, but the default is 14 days from now instead of 30.
            get
            {
                if (string.IsNullOrEmpty(resubmissionDate))
                {
                    var defaultDate = DateTime.Now.AddDays(14);
                    return defaultDate.ToString("dd.MM.yy");
                }
                var date = Convert.ToDateTime(resubmissionDate);
                return date.ToString("dd.MM.yy");
            }
            set { resubmissionDate = value; }
        }

        /// <summary>
        /// The initializer sets this to true, and the constructor then clears it depending on the
        /// same runtime check that picks the receipt tool.
        /// </summary>
        public bool GroupSelvoLioStamps { get; set; } = true;

        public bool SuppressContextMenu { get; set; }

        public bool SuppressLinkExecutionUri { get; set; }

        public bool SuppressLinkExecutionGoto { get; set; }

        /// <summary>
        /// Raised from the IsStampMode setter with the newly assigned value.
        /// </summary>
        public event StampModeChangedHandler StampModeChanged;

        /// <summary>
        /// Event raised when the current tool mode changes
        /// </summary>
        public event ToolModeChangedHandler ToolModeChanged;

        /// <summary>
        /// Event raised when an annotation has been added
        /// </summary>
        public event AnnotationModificationHandler AnnotationAdded;

        /// <summary>
        /// Event raised when an annotation is being added
        /// </summary>
        public event AnnotationModificationHandler AnnotationAdding;

        /// <summary>
        /// Event raised when an annotation has been modified
        /// </summary>
        public event AnnotationModificationHandler AnnotationEdited;

        /// <summary>
        /// Event raised when an annotation has been removed
        /// </summary>
        public event AnnotationModificationHandler AnnotationRemoved;

        /// <summary>
        /// Raised only through OnToolError. When no handler is attached, the exception from a tool
        /// handler is swallowed without a trace.
        /// </summary>
        public event EventHandler<UnhandledExceptionEventArgs> ToolError;

        /// <summary>
        /// Raised through RaiseRequestAnnotationPopupEvent, with this manager as the sender.
        /// </summary>
        public event EventHandler<AnnotationPopupEventArgs> RequestAnnotationPopup;

        /// <summary>
        /// Created once in the constructor and handed out by reference through
        /// CurrentCopiedAnnotations, so callers change the same list. Nothing in this class adds to
        /// it.
        /// </summary>
        readonly List<Annot> mCurrentCopiedAnnotations;

        public List<Annot> CurrentCopiedAnnotations
        {
            get { return mCurrentCopiedAnnotations; }
        }

        readonly NoteManager mNoteManager;
        /// <summary>
        /// The viewer this manager is bound to. Every lookup reads pdfViewer.CurrentDocument at
        /// call time, so those methods always act on whatever document the viewer currently shows.
        /// </summary>
        private readonly PDFViewWPF pdfViewer;

        /// <summary>
        /// Manages all note behavior on this tool manager
        /// </summary>
        internal NoteManager NoteManager
        {
            get { return mNoteManager; }
        }

        /// <summary>
        /// When false, FindNextTool returns at once, so no tool sees any event. Stylus contact
        /// tracking still runs before that check in the stylus handlers.
        /// </summary>
        bool isEnabled = true;

        /// <summary>
        /// Flag that is used to enable/disable the handling of input events by the tools. 
        /// </summary>
        public bool IsEnabled
        {
            get { return isEnabled; }
            set { isEnabled = value; }
        }

        /// <summary>
        /// The currently used <see cref="Tool"/> for this <see cref="ToolManager"/>
        /// </summary>
        public Tool CurrentTool
        {
            get { return mCurrentTool; }
            // Private, so only CreateTool and FindNextTool can switch tools. Each assignment
            // raises ToolModeChanged with the new tool's ToolMode.
            private set
            {
                mCurrentTool = value;
                if (ToolModeChanged != null) ToolModeChanged(value.ToolMode);
            }
        }
        Tool mCurrentTool;

        /// <summary>
        /// Both canvases are added to the viewer's own canvas in the constructor. Only the
        /// annotation canvas is size-bound to it.
        /// </summary>
        readonly Canvas mAnnotationCanvas;
        readonly Canvas mTextSelectionCanvas;

        public Canvas AnnotationCanvas
        {
            get { return mAnnotationCanvas; }
        }

        public Canvas TextSelectionCanvas
        {
            get { return mTextSelectionCanvas; }
        }

        /// <summary>
        /// Arms a single click. A left press sets it, and it is cleared when the pointer moves past
        /// CLICK_THRESHOLD or on a double click. A left release reports a click only while it is
        /// still set.
        /// </summary>
        protected bool mShallClick = false;
        protected System.Windows.Point mClickPoint;
        /// <summary>
        /// Compared with the squared distance, so it allows movement of up to 2 units. For example,
        /// moving by (1,1) gives 2, which is not above 4, so the click stays. Moving by (2,1) gives
        /// 5, which is above 4, so the click is cancelled.
        /// </summary>
        protected const double CLICK_THRESHOLD = 4; //used in HandleMouseMove

        /// <summary>
        /// The shape of the callbacks that FindNextTool invokes. Each callback reads CurrentTool
        /// when it runs, not when it is created.
        /// </summary>
        delegate void ActionHandler();

        public enum MenuType
        {
            Default,
            All,
            ReceiptStamp,
            SingleViewMode,
        }

        /// <summary>
        /// CreateTool maps these values to tool classes. e_line_edit has no case of its own and
        /// falls into the default branch, which builds a Pan tool. e_none produces no tool.
        /// </summary>
        public enum ToolType
        {
            e_none,					//no tool
            e_pan,					//pan tool
            e_annot_edit,					//annotation edit tool
            e_line_create,					//line creation tool
            e_arrow_create,					//arrow creation tool
            e_rect_create,					//rectangle creation tool
            e_oval_create,					//ellipse creation tool
            e_ink_create,					//pencil/pen/ink creation tool
            e_text_annot_create,				//text annotation creation tool
            e_link_action,					//hyperlink following tool
            e_text_select,					//text selection tool line by line
            e_text_select_rectangular,					//text selection tool rectangular
            e_form_fill,					//text form field filling/interaction tool
            e_sticky_note_create,			//sticky note creation tool
            e_text_highlight,				//text highlight creation tool
            e_text_underline,				//text underline creation tool
            e_text_strikeout,				//text strikeout creation tool
            e_text_squiggly,				//text squiggly creation tool
            e_line_edit,					//line endpoint (container) editing tool
            e_receipt_stamp_create,			//receipt stamp creation tool
            e_deadline_stamp_create,        //deadline stamp creation tool
            e_resubmission_stamp_create,    //resubmission date stamp creation tool
        }

        /// <summary>
        /// Constructs a new instance of <see cref="ToolManager"/>.
        /// </summary>
        /// <param name="viewer">The <see cref="PDFViewWPF"/> control or panel that this ToolManager will be attached to</param>
        public ToolManager(PDFViewWPF viewer)
        {
            // GroupSelvoLioStamps starts true and is cleared unless the runtime string for 283
            // contains "#79173". The same test chooses between ReceiptCreate and ReceiptCreateOld
            // elsewhere in this class.
            if (!RARuntime.Instance.RADatDollar(283).Contains("#79173"))
            {
                GroupSelvoLioStamps = false;
            }

            // Resets the suppression flags and the menu type to their defaults for a new manager.
            SuppressContextMenu = false;
            ContextMenuType = MenuType.Default;
            SuppressLinkExecutionGoto = false;
            SuppressLinkExecutionUri = false;

            // Must be stored before SubscribeToolManager and GetCanvas run, because both read this
            // field.
            pdfViewer = viewer;

            mCurrentCopiedAnnotations = new List<Annot>();

            mAnnotationCanvas = new Canvas();

            // Event hooks are attached before the canvases and the first tool exist. An event
            // raised in between is dropped by FindNextTool, because CurrentTool is still null.
            SubscribeToolManager();

            var pdfViewerCanvas = pdfViewer.GetCanvas();
            // The annotation canvas is added before the text selection canvas. With equal z-order,
            // WPF draws later children on top, so selection drawing appears above annotation
            // drawing.
            pdfViewerCanvas.Children.Add(mAnnotationCanvas);
            // Binds Width and Height to the viewer canvas's ActualWidth and ActualHeight, so the
            // annotation canvas resizes along with the viewer without any code here.
            var boundTo = new System.Windows.Data.Binding("ActualWidth") { Source = pdfViewerCanvas };
            mAnnotationCanvas.SetBinding(FrameworkElement.WidthProperty, boundTo);
            boundTo = new System.Windows.Data.Binding("ActualHeight") { Source = pdfViewerCanvas };
            mAnnotationCanvas.SetBinding(FrameworkElement.HeightProperty, boundTo);

            mTextSelectionCanvas = new Canvas();
            pdfViewerCanvas.Children.Add(mTextSelectionCanvas);

            // The NoteManager is built after both canvases exist and receives this manager.
            mNoteManager = new NoteManager(pdfViewer, this);
            // Runs last, so the first Pan tool finds the viewer, the canvases and the NoteManager
            // already in place. mCurrentTool is still null here, so no earlier tool is closed.
            CreateTool(ToolType.e_pan);
        }


        /// <summary>
        /// Writes the document's stamps to the .xfdf sidecar, or deletes the sidecar when the
        /// document has none. Each Check and Get call takes and releases its own read lock and
        /// rescans every page, so no single lock covers the whole sequence.
        /// </summary>
        public void SaveCurrentDocument()
        {
            PDFDoc doc = pdfViewer.CurrentDocument;
            if (CheckForSelvoLioStampAnnotation())
            {
                // Holds at most four annotations, one per stamp kind. Each Get returns only the
                // first match in page order, so any extra stamps of the same kind are not
                // exported.
                ArrayList annotList = new ArrayList();

                if (CheckForOfficeStampAnnotation())
                {
                    Annot officeStamp = GetOfficeStampAnnotation();
                    annotList.Add(officeStamp);
                }

                if (CheckForReceiptStampAnnotation())
                {
                    Annot receiptStamp = GetReceiptStampAnnotation();
                    annotList.Add(receiptStamp);
                }

                if (CheckForDeadlineStampAnnotation())
                {
                    Annot deadlineStamp = GetDeadlineStampAnnotation();
                    annotList.Add(deadlineStamp);
                }

                if (CheckForResubmissionStampAnnotation())
                {
                    Annot resubmissionStamp = GetResubmissionStampAnnotation();
                    annotList.Add(resubmissionStamp);
                }

                // FDFExtract receives only the collected stamps, so the sidecar never holds the
                // document's other annotations.
                FDF.FDFDoc fdf = doc.FDFExtract(annotList);
                // The first save derives the path, for example "letter.pdf" to "letter.xfdf", and
                // then keeps it in XFDF. Later saves and deletes therefore use the same file even
                // if the derivation would now give a different path.
                if (string.IsNullOrEmpty(XFDF))
                {
                    var currentFilePath = doc.GetFileName();
                    fdf.SaveAsXFDF(doc.GetFileName().Replace(Path.GetExtension(currentFilePath), ".xfdf"));
                    XFDF = doc.GetFileName().Replace(Path.GetExtension(currentFilePath), ".xfdf");
                }
                else
                {
                    fdf.SaveAsXFDF(XFDF);
                }
            }
            else
            {
                // With no stamps left, the sidecar is deleted. File.Delete does not throw when the
                // file is already absent.
                if (string.IsNullOrEmpty(XFDF))
                {
                    var currentFilePath = doc.GetFileName();
                    File.Delete(doc.GetFileName().Replace(Path.GetExtension(currentFilePath), ".xfdf"));
                }
                else
                {
                    File.Delete(XFDF);
                }
            }
        }

        /// <summary>
        /// Check if document has annotations.
        /// </summary>
        /// <returns>True if there are annotations, otherwise false.</returns>
        public bool HasAnnotations()
        {
            // Pages are numbered from 1. The method returns true for the first page with any
            // annotation of any type. Any exception is logged and reported as false. The finally
            // block releases the read lock on every path, including the early return.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    if (doc.GetPage(i).GetNumAnnots() > 0)
                    {
                        return true;
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-HasAnnotations: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return false;
        }

        /// <summary>
        /// Check if document has a stamp annotation.
        /// </summary>
        /// <returns>True if there are annotations, otherwise false.</returns>
        public bool CheckForSelvoLioStampAnnotation()
        {
            // Inspects only FreeText annotations. A match on any of the four stamp names, either
            // in the title or in the "SELVOLIO-ID" custom data, returns true at once. Annotation
            // indices on a page start at 0.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                var numOfPages = doc.GetPageCount();
                for (int i = 1; i <= numOfPages; ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            // Wraps the same page annotation as a FreeText so that its title and
                            // custom data can be read.
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_OFFICESTEMPEL" ||
                                freetextAnnotation.GetTitle() == "SELVOLIO_EINGANGSSTEMPEL" ||
                                freetextAnnotation.GetTitle() == "SELVOLIO_FRISTSTEMPEL" ||
                                freetextAnnotation.GetTitle() == "SELVOLIO_WIEDERVORLAGENSTEMPEL" ||
                                freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_OFFICESTEMPEL" ||
                                freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_EINGANGSSTEMPEL" ||
                                freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_FRISTSTEMPEL" ||
                                freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_WIEDERVORLAGENSTEMPEL")
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CheckForSelvoLioStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return false;
        }

        /// <summary>
        /// Check if document has a receipt annotation.
        /// </summary>
        /// <returns>True if there are annotations, otherwise false.</returns>
        public bool CheckForReceiptStampAnnotation()
        {
            // Same scan as CheckForSelvoLioStampAnnotation, but restricted to the receipt stamp
            // name. It returns false on error as well as on no match.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                var numOfPages = doc.GetPageCount();
                for (int i = 1; i <= numOfPages; ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_EINGANGSSTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_EINGANGSSTEMPEL")
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CheckForReceiptStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return false;
        }

        /// <summary>
        /// Get the receipt stamp annotation.
        /// </summary>
        /// <returns>The annotation to find.</returns>
        public Annot GetReceiptStampAnnotation()
        {
            // Returns the first receipt stamp in page order, typed as the base Annot. It returns
            // null when none is found or when the scan throws.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_EINGANGSSTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_EINGANGSSTEMPEL")
                            {
                                // The match is returned while the read lock is still held. The
                                // finally block releases the lock before the caller receives the
                                // annotation.
                                return annotation;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-GetReceiptStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return null;
        }

        /// <summary>
        /// Check if document has an office stamp annotation.
        /// </summary>
        /// <returns>True if there are annotations, otherwise false.</returns>
        public bool CheckForOfficeStampAnnotation()
        {
            // Checks for the office stamp name in the title or the "SELVOLIO-ID" custom data.
            // Exceptions are logged and give false.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_OFFICESTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_OFFICESTEMPEL")
                            {
                                return true;
                            }
                        }
                    }

                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CheckForOfficeStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return false;
        }

        /// <summary>
        /// Get the office stamp annotation.
        /// </summary>
        /// <returns>The annotation to find.</returns>
        public Annot GetOfficeStampAnnotation()
        {
            // Returns the first office stamp in page order, or null when none is found or on
            // error.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_OFFICESTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_OFFICESTEMPEL")
                            {
                                return annotation;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-GetOfficeStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return null;
        }

        /// <summary>
        /// Check if document has a resubmission annotation.
        /// </summary>
        /// <returns>True if there are annotations, otherwise false.</returns>
        public bool CheckForResubmissionStampAnnotation()
        {
            // Same pattern for the resubmission stamp name.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                var numOfPages = doc.GetPageCount();
                for (int i = 1; i <= numOfPages; ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_WIEDERVORLAGENSTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_WIEDERVORLAGENSTEMPEL")
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CheckForResubmissionStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return false;
        }

        /// <summary>
        /// Get the resubmission stamp annotation.
        /// </summary>
        /// <returns>The annotation to find.</returns>
        public Annot GetResubmissionStampAnnotation()
        {
            // Returns the first resubmission stamp, or null when none is found or on error.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_WIEDERVORLAGENSTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_WIEDERVORLAGENSTEMPEL")
                            {
                                return annotation;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-GetResubmissionStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return null;
        }

        /// <summary>
        /// Check if document has a deadline annotation.
        /// </summary>
        /// <returns>True if there are annotations, otherwise false.</returns>
        public bool CheckForDeadlineStampAnnotation()
        {
            // Same pattern for the deadline stamp name.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_FRISTSTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_FRISTSTEMPEL")
                            {
                                return true;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CheckForDeadlineStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return false;
        }


        /// <summary>
        /// Get the deadline stamp annotation.
        /// </summary>
        /// <returns>The annotation to find.</returns>
        public Annot GetDeadlineStampAnnotation()
        {
            // Returns the first deadline stamp, or null when none is found or on error.
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                pdfViewer.DocLockRead();
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    Page page = doc.GetPage(i);
                    var numOfAnnotations = page.GetNumAnnots();
                    for (int j = 0; j < numOfAnnotations; j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                            if (freetextAnnotation.GetTitle() == "SELVOLIO_FRISTSTEMPEL"
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_FRISTSTEMPEL")
                            {
                                return annotation;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-GetDeadlineStampAnnotation: " + e);
            }
            finally
            {
                pdfViewer.DocUnlockRead();
            }
            return null;
        }

        /// <summary>
        /// Rotate an annotation within a document.
        /// </summary>
        /// <param name="doc">The document which to search for the annotation to be rotated.</param>
        public void RotateAnnotation(PDFDoc doc)
        {
            // Unlike the lookups above, this method takes no viewer lock and catches no
            // exceptions, so any failure reaches the caller. It works on the document that is
            // passed in, not on the viewer's current document.
            for (int i = 1; i <= doc.GetPageCount(); ++i)
            {
                Page page = doc.GetPage(i);
                var numOfAnnotations = page.GetNumAnnots();
                for (int j = 0; j < numOfAnnotations; j++)
                {
                    var annotation = page.GetAnnot(j);
                    if (annotation.GetType() == Annot.Type.e_FreeText)
                    {
                        FreeText freetextAnnotation = new FreeText(page.GetAnnot(j));
                        if (freetextAnnotation.GetTitle() == "SELVOLIO_EINGANGSSTEMPEL"
                            || freetextAnnotation.GetCustomData("SELVOLIO-ID") == "SELVOLIO_EINGANGSSTEMPEL")
                        {
                            var rotationAngle = freetextAnnotation.GetCustomData("Rotation");
                            if (!string.IsNullOrEmpty(rotationAngle))
                            {
                                freetextAnnotation.RotateAppearance(Convert.ToDouble(rotationAngle));
                                // Ends only the inner loop. At most one receipt stamp per page is
                                // rotated, and scanning resumes on the next page.
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Removes every FreeText annotation whose title or "SELVOLIO-ID" custom data equals
        /// stampName. Each removal deletes the whole sidecar file, including entries for stamps
        /// that are still in the document. Those stamps are written back only when
        /// SaveCurrentDocument runs. The viewer is then given the document again.
        /// </summary>
        public void RemoveSelvoLioStampAnnotation(string stampName)
        {
            PDFDoc doc = pdfViewer.CurrentDocument;
            try
            {
                for (int i = 1; i <= doc.GetPageCount(); ++i)
                {
                    Page page = doc.GetPage(i);
                    // GetNumAnnots is called again on every iteration because AnnotRemove shrinks
                    // the page's annotation count during the loop.
                    for (int j = 0; j < page.GetNumAnnots(); j++)
                    {
                        var annotation = page.GetAnnot(j);
                        if (annotation.GetType() == Annot.Type.e_FreeText)
                        {
                            FreeText freetextAnnotation = new FreeText(annotation);
                            if (freetextAnnotation.GetTitle() == stampName
                                || freetextAnnotation.GetCustomData("SELVOLIO-ID") == stampName)
                            {
                                page.AnnotRemove(freetextAnnotation);
                                // Redraws the area of the removed annotation on page i and then
                                // clears the viewer's selection.
                                pdfViewer.Update(freetextAnnotation, i);
                                pdfViewer.ClearSelection();
                                // Deletes the stored sidecar when it exists. Otherwise it deletes
                                // the path derived from the document name, which does nothing when
                                // that file does not exist.
                                if (!string.IsNullOrEmpty(XFDF) && File.Exists(XFDF))
                                {
                                    File.Delete(XFDF);
                                }
                                else
                                {
                                    var currentFilePath = doc.GetFileName();
                                    File.Delete(doc.GetFileName().Replace(Path.GetExtension(currentFilePath), ".xfdf"));
                                }

                                // StampModeChanged is raised here and again by
                                // RaiseAnnotationRemovedEvent, both times with true.
                                IsStampMode = true;

                                RaiseAnnotationRemovedEvent(freetextAnnotation);

                                // Hands the same document to the viewer again after each removal.
                                pdfViewer.SetDoc(doc);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // The log label says "RemoveReceiptStampAnnotation" whatever stampName is. Search
                // for that text when tracing a failure of any stamp kind.
                WriteLogFile("Error-RemoveReceiptStampAnnotation: " + e);
            }
        }

        /// <summary>
        /// Remove an annotation from a page, and update the viewer
        /// </summary>
        /// <param name="page">Page the annotation is on</param>
        /// <param name="annot">Annotation to be removed</param>
        /// <param name="pageNumber">Number of the page in the document</param>
        public void RemoveAnnot(Page page, Annot annot, int pageNumber)
        {
            // Takes no document lock itself. The removal, the redraw of pageNumber and the removed
            // event all run in the caller's context. The event also sets IsStampMode to true.
            page.AnnotRemove(annot);
            pdfViewer.Update(annot, pageNumber);

            // Clearing prevents the released annotation from getting bogged down 
            // at the cursor's working position
            pdfViewer.ClearSelection();

            RaiseAnnotationRemovedEvent(annot);
        }

        /// <summary>
        /// Closes all open notes.
        /// </summary>
        public void CloseAllNotes()
        {
            // Delegates to the NoteManager created in the constructor.
            this.NoteManager.CloseAllNotes();
        }

        /// <summary>
        /// Most mouse, keyboard, stylus and view events go to wrappers that call FindNextTool. The
        /// three tunnelling mouse events go to Evaluate instead. This method also sets the viewer's
        /// cursor to the hand cursor.
        /// </summary>
        void SubscribeToolManager()
        {
            this.pdfViewer.MouseLeftButtonDown += PdfViewerMouseLeftButtonDown;
            this.pdfViewer.MouseRightButtonDown += PdfViewerMouseRightButtonDown;

            this.pdfViewer.MouseLeftButtonUp += PdfViewerMouseLeftButtonUp;
            this.pdfViewer.MouseRightButtonUp += PdfViewerMouseRightButtonUp;

            this.pdfViewer.MouseMove += PdfViewerMouseMove;

            this.pdfViewer.Cursor = Cursors.Hand;
            this.pdfViewer.PreviewMouseWheel += PdfViewerPreviewMouseWheel;
            this.pdfViewer.MouseWheel += PdfViewerMouseWheel;

            this.pdfViewer.MouseEnter += PdfViewerMouseEnter;
            this.pdfViewer.MouseLeave += PdfViewerMouseLeave;

            this.pdfViewer.KeyDown += PdfViewerKeyDown;
            this.pdfViewer.KeyUp += PdfViewerKeyUp;
            this.pdfViewer.PreviewMouseDoubleClick += PdfViewerPreviewMouseDoubleClick;
            this.pdfViewer.MouseDoubleClick += PdfViewerMouseDoubleClick;

            this.pdfViewer.CurrentZoomChanged += PdfViewerCurrentZoomChanged;
            this.pdfViewer.LayoutChanged += PdfViewerLayoutChanged;
            this.pdfViewer.CurrentPageNumberChanged += PdfViewerCurrentPageNumberChanged;
            this.pdfViewer.CurrentScrollChanged += PdfViewerCurrentScrollChanged;
            this.pdfViewer.PreviewMouseRightButtonUp += PdfViewerPreviewMouseRightButtonUp;

            this.pdfViewer.StylusDown += PdfViewerStylusDown;
            this.pdfViewer.StylusMove += PdfViewerStylusMove;
            this.pdfViewer.StylusUp += PdfViewerStylusUp;
            this.pdfViewer.LostStylusCapture += PdfViewerLostStylusCapture;

            this.pdfViewer.PreviewMouseDown += PdfViewerPreviewMouseDown;
            this.pdfViewer.PreviewMouseMove += PdfViewerPreviewMouseMove;
            this.pdfViewer.PreviewMouseUp += PdfViewerPreviewMouseUp;

        }

        /// <summary>
        /// Preview handlers only filter stylus-generated mouse input. They never reach a tool.
        /// </summary>
        static void PdfViewerPreviewMouseUp(object sender, MouseButtonEventArgs e)
        {
            Evaluate(e);
        }

        static void PdfViewerPreviewMouseMove(object sender, MouseEventArgs e)
        {
            Evaluate(e);
        }

        static void PdfViewerPreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            Evaluate(e);
        }

        /// <summary>
        /// Mouse events that WPF promotes from stylus input carry a StylusDevice. Marking the
        /// preview event handled stops the matching bubbling mouse event, so a touch reaches tools
        /// only through the stylus handlers and not a second time as a mouse event.
        /// </summary>
        static void Evaluate(MouseEventArgs e)
        {
            if (e.StylusDevice != null)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Creates a new tool of the specified mode, and sets it as the current tool.
        /// </summary>
        /// <param name="mode">The mode of the tool to create</param>
        /// <returns>Returns the newly created tool.</returns>
        public Tool CreateTool(ToolType mode)
        {
            // Equivalent to CreateTool(mode, null, false): nothing is transferred, and the tool is
            // not persistent.
            return CreateTool(mode, null);
        }

        /// <summary>
        /// Creates a new tool of the specified mode, and sets it as the current tool.
        /// </summary>
        /// <param name="mode">The mode of the tool to create</param>
        /// <param name="currentTool">If a tool transfer is needed, sets this as the current tool</param>
        /// <returns>Returns the newly created tool.</returns>
        public Tool CreateTool(ToolType mode, Tool currentTool)
        {
            // Passes toolIsPersistent as false, so the tool keeps its default of returning to an
            // earlier tool when it is done.
            return CreateTool(mode, currentTool, false);
        }

        /// <summary>
        /// Creates a new tool of the specified mode, and sets it as the current tool.
        /// </summary>
        /// <param name="mode">The mode of the tool to create</param>
        /// <param name="currentTool">If a tool transfer is needed, sets this as the current tool</param>
        /// <param name="toolIsPersistent">If set to true, the tool will never return to the previous tool after completing an event</param>
        /// <returns>Returns the newly created tool.</returns>
        public Tool CreateTool(ToolType mode, Tool currentTool, bool toolIsPersistent)
        {
            // Each case builds a fresh tool bound to the same viewer and manager. Nothing is
            // cached between calls.
            Tool newTool = null;
            switch (mode)
            {
                case ToolType.e_pan:
                    {
                        newTool = new Pan(pdfViewer, this);
                        break;
                    }
                case ToolType.e_annot_edit:
                    {
                        newTool = new AnnotEdit(pdfViewer, this);
                        break;
                    }
                case ToolType.e_line_create:
                    {
                        newTool = new LineCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_arrow_create:
                    {
                        newTool = new ArrowCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_rect_create:
                    {
                        newTool = new RectCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_oval_create:
                    {
                        newTool = new OvalCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_ink_create:
                    {
                        newTool = new FreehandCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_text_annot_create:
                    {
                        newTool = new FreeTextCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_receipt_stamp_create:
                    {
                        // Uses the same runtime string test as the constructor and the receipt
                        // stamp helpers below, so all of them choose the same receipt tool class.
                        if (RARuntime.Instance.RADatDollar(283).Contains("#79173"))
                        {
                            newTool = new ReceiptCreate(pdfViewer, this);
                        }
                        else
                        {
                            newTool = new ReceiptCreateOld(pdfViewer, this);
                        }
                        break;
                    }
                case ToolType.e_deadline_stamp_create:
                    {
                        newTool = new DeadlineCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_resubmission_stamp_create:
                    {
                        newTool = new ResubmissionCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_link_action:
                    {
                        newTool = new LinkAction(pdfViewer, this);
                        break;
                    }
                case ToolType.e_text_select:
                    {
                        newTool = new TextSelectStructural(pdfViewer, this);
                        break;
                    }
                case ToolType.e_text_select_rectangular:
                    {
                        newTool = new TextSelectRectangular(pdfViewer, this);
                        break;
                    }
                case ToolType.e_form_fill:
                    {
                        newTool = new FormFill(pdfViewer, this);
                        break;
                    }
                case ToolType.e_sticky_note_create:
                    {
                        newTool = new StickyNoteCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_text_highlight:
                    {
                        newTool = new TextHighlightCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_text_underline:
                    {
                        newTool = new TextUnderlineCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_text_strikeout:
                    {
                        newTool = new TextStrikeoutCreate(pdfViewer, this);
                        break;
                    }
                case ToolType.e_text_squiggly:
                    {
                        newTool = new TextSquigglyCreate(pdfViewer, this);
                        break;
                    }
                // e_none leaves no current tool. The earlier tools are still closed below, and
                // CurrentTool is then set to null.
                case ToolType.e_none:
                    {
                        newTool = null;
                        break;
                    }
                // Any value without its own case, such as e_line_edit, gives a Pan tool.
                default:
                    {
                        newTool = new Pan(pdfViewer, this);
                        break;
                    }
            }

            // The new tool takes over state from currentTool before that tool's OnClose runs, so
            // Transfer can still read it. With e_none there is nothing to transfer into, but
            // currentTool is still closed.
            if (currentTool != null)
            {
                if (newTool != null)
                {
                    newTool.Transfer(currentTool);
                }
                currentTool.OnClose();
            }

            // Closes the stored current tool when it is not the one just closed. A plain
            // CreateTool(mode) therefore closes the active tool, while FindNextTool, which passes
            // the active tool, closes it only once.
            if (mCurrentTool != null && mCurrentTool != currentTool)
            {
                mCurrentTool.OnClose();
            }

            if (newTool != null)
            {
                // OnCreate runs before UseSameToolWhenDone is set, so OnCreate still sees the
                // flag's previous value.
                newTool.OnCreate();
                newTool.UseSameToolWhenDone = toolIsPersistent;
            }

            // The setter raises ToolModeChanged, and the check below raises it again. Listeners
            // receive the new mode twice for each call with a tool.
            CurrentTool = newTool;

            if (ToolModeChanged != null && CurrentTool != null)
            {
                ToolModeChanged(CurrentTool.ToolMode);
            }

            return newTool;
        }

        /// <summary>
        /// Sets the receipt date and creates the receipt, deadline and resubmission stamps in that
        /// order. An empty deadline or resubmission string skips that stamp, while an empty receipt
        /// date falls back to today. Each helper catches its own exceptions, so one failing stamp
        /// does not stop the next.
        /// </summary>
        public void CreateStandardReceiptStamp(string receiptDate, string deadlineDate, string submissionDate)
        {
            try
            {
                ReceiptDate = receiptDate;
                CreateStandardReceiptStamp();
                CreateStandardDeadlineStamp(deadlineDate);
                CreateStandardResubmissionStamp(submissionDate);
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CreateStandardReceiptStamp: " + e);
            }
        }

        /// <summary>
        /// Creates a new receipt tool just for this call. It is not made the CurrentTool and
        /// OnCreate is not called on it. The runtime string test picks which receipt tool class
        /// runs.
        /// </summary>
        public void CreateStandardReceiptStamp()
        {
            try
            {
                if (RARuntime.Instance.RADatDollar(283).Contains("#79173"))
                {
                    var receiptCreate = new ReceiptCreate(pdfViewer, this);
                    receiptCreate.CreateStandardReceiptStamp();
                }
                else
                {
                    var receiptCreate = new ReceiptCreateOld(pdfViewer, this);
                    receiptCreate.CreateStandardReceiptStamp();
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CreateStandardReceiptStamp: " + e);
            }
        }

        /// <summary>
        /// Same throwaway-tool pattern, used to save the receipt stamp. Exceptions are logged and
        /// not rethrown.
        /// </summary>
        public void SaveStandardReceiptStamp()
        {
            try
            {
                if (RARuntime.Instance.RADatDollar(283).Contains("#79173"))
                {
                    var receiptCreate = new ReceiptCreate(pdfViewer, this);
                    receiptCreate.SaveStandardReceiptStamp();
                }
                else
                {
                    var receiptCreate = new ReceiptCreateOld(pdfViewer, this);
                    receiptCreate.SaveStandardReceiptStamp();
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-SaveStandardReceiptStamp: " + e);
            }
        }

        /// <summary>
        /// Passes the coordinates unchanged to the chosen receipt tool. This method does no
        /// conversion of its own.
        /// </summary>
        public void MoveReceiptStampToCursorPosition(double x, double y)
        {
            try
            {
                if (RARuntime.Instance.RADatDollar(283).Contains("#79173"))
                {
                    var receiptCreate = new ReceiptCreate(pdfViewer, this);
                    receiptCreate.MoveReceiptStampToCursorPosition(x, y);
                }
                else
                {
                    var receiptCreate = new ReceiptCreateOld(pdfViewer, this);
                    receiptCreate.MoveReceiptStampToCursorPosition(x, y);
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-MoveReceiptStampToCursorPosition: " + e);
            }
        }

        /// <summary>
        /// Unlike the other receipt helpers, this one always uses ReceiptCreate and does not apply
        /// the runtime string test.
        /// </summary>
        public void MoveAllStampsToCursorPosition(double x, double y)
        {
            try
            {
                var receiptCreate = new ReceiptCreate(pdfViewer, this);
                receiptCreate.MoveAllStampsToCursorPosition(x, y);
            }
            catch (Exception e)
            {
                WriteLogFile("Error-MoveAllStampsToCursorPosition: " + e);
            }
        }

        /// <summary>
        /// With a non-empty argument, stores it directly in the field that DeadlineDate reads and
        /// then creates the stamp. An empty argument does nothing and keeps the previously stored
        /// date.
        /// </summary>
        public void CreateStandardDeadlineStamp(string deadline)
        {
            try
            {
                if (!string.IsNullOrEmpty(deadline))
                {
                    deadlineDate = deadline;
                    var deadlineCreate = new DeadlineCreate(pdfViewer, this);
                    deadlineCreate.CreateStandardDeadlineStamp();
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CreateStandardDeadlineStamp: " + e);
            }
        }

        /// <summary>
        /// Builds a new DeadlineCreate just for this call. Exceptions are logged and not rethrown.
        /// </summary>
        public void SaveStandardDeadlineStamp()
        {
            try
            {
                var deadlineCreate = new DeadlineCreate(pdfViewer, this);
                deadlineCreate.SaveStandardDeadlineStamp();
            }
            catch (Exception e)
            {
                WriteLogFile("Error-SaveStandardDeadlineStamp: " + e);
            }
        }

        /// <summary>
        /// Passes the coordinates unchanged to a new DeadlineCreate.
        /// </summary>
        public void MoveDeadlineStampToCursorPosition(double x, double y)
        {
            try
            {
                var deadlineCreate = new DeadlineCreate(pdfViewer, this);
                deadlineCreate.MoveDeadlineStampToCursorPosition(x, y);
            }
            catch (Exception e)
            {
                WriteLogFile("Error-MoveDeadlineStampToCursorPosition: " + e);
            }
        }

        /// <summary>
        /// Works like CreateStandardDeadlineStamp but stores into the field that ResubmissionDate
        /// reads.
        /// </summary>
        public void CreateStandardResubmissionStamp(string resubmission)
        {
            try
            {
                if (!string.IsNullOrEmpty(resubmission))
                {
                    resubmissionDate = resubmission;
                    var resubmissionCreate = new ResubmissionCreate(pdfViewer, this);
                    resubmissionCreate.CreateStandardResubmissionStamp();
                }
            }
            catch (Exception e)
            {
                WriteLogFile("Error-CreateStandardResubmissionStamp: " + e);
            }
        }

        /// <summary>
        /// Builds a new ResubmissionCreate to save the resubmission stamp.
        /// </summary>
        public void SaveStandardResubmissionStamp()
        {
            try
            {
                var resubmissionCreate = new ResubmissionCreate(pdfViewer, this);
                resubmissionCreate.SaveStandardResubmissionStamp();
            }
            catch (Exception e)
            {
                WriteLogFile("Error-SaveStandardResubmissionStamp: " + e);
            }
        }

        /// <summary>
        /// Passes the coordinates unchanged to a new ResubmissionCreate.
        /// </summary>
        public void MoveResubmissionStampToCursorPosition(double x, double y)
        {
            try
            {
                var resubmissionCreate = new ResubmissionCreate(pdfViewer, this);
                resubmissionCreate.MoveResubmissionStampToCursorPosition(x, y);
            }
            catch (Exception e)
            {
                WriteLogFile("Error-MoveResubmissionStampToCursorPosition: " + e);
            }
        }

        /// <summary>
        /// Tools call these internal raisers. Each one invokes its event synchronously, and only
        /// when it has subscribers.
        /// </summary>
        internal void RaiseAnnotationAddedEvent(Annot annot)
        {
            if (AnnotationAdded != null)
            {
                this.AnnotationAdded(annot);
            }
        }

        internal void RaiseAnnotationAddingEvent(Annot annot)
        {
            if (AnnotationAdding != null)
            {
                this.AnnotationAdding(annot);
            }
        }

        /// <summary>
        /// Clears stamp mode before listeners run, so an AnnotationEdited handler already sees
        /// IsStampMode as false.
        /// </summary>
        internal void RaiseAnnotationEditedEvent(Annot annot)
        {
            IsStampMode = false;
            if (AnnotationEdited != null)
            {
                this.AnnotationEdited(annot);
            }
        }

        /// <summary>
        /// Sets stamp mode before listeners run, so an AnnotationRemoved handler already sees
        /// IsStampMode as true.
        /// </summary>
        internal void RaiseAnnotationRemovedEvent(Annot annot)
        {
            IsStampMode = true;
            if (AnnotationRemoved != null)
            {
                this.AnnotationRemoved(annot);
            }
        }

        internal void RaiseRequestAnnotationPopupEvent(AnnotationPopupEventArgs args)
        {
            if (RequestAnnotationPopup != null)
            {
                this.RequestAnnotationPopup(this, args);
            }
        }

        /// <summary>
        /// The sender is the failing tool, or this manager when the tool is null. Exceptions are
        /// always reported as non-terminating.
        /// </summary>
        protected virtual void OnToolError(Tool tool, Exception ex)
        {
            if (ToolError != null)
            {
                this.ToolError(tool ?? (object)this, new UnhandledExceptionEventArgs(ex, false));
            }
        }

        /// <summary>
        /// Appends one line to a log file in the central log folder. The file is named
        /// "PDTronView_" plus the current date as yyyyMMdd, so each day gets its own file. Each
        /// line is the current time, a dash and the message. The file is opened and closed for
        /// every message. Any IO exception here is not caught, so it leaves the catch block that
        /// called this method.
        /// </summary>
        internal void WriteLogFile(string errorMessage)
        {
            var logFilePath = RARuntime.Instance.RAPlatz.LogfilePathCentral;
            var logFileName = "PDTronView_";
            using (StreamWriter outputFile = new StreamWriter(Path.Combine(logFilePath, logFileName + DateTime.Now.ToString("yyyyMMdd") + ".log"), true))
            {
                outputFile.WriteLine(DateTime.Now.ToString() + "-" + errorMessage);
            }
        }

        /// <summary>
        /// Records the press position relative to the viewer and arms a click before the tool sees
        /// the press, so the movement check in PdfViewerMouseMove has a starting point.
        /// </summary>
        void PdfViewerMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                mShallClick = true;
                mClickPoint = e.GetPosition(this.pdfViewer);

                // Every wrapper sends its event through FindNextTool. An exception from any tool
                // in the chain is reported with mCurrentTool as it is at the time of the catch,
                // which may be a tool created during the chain.
                this.FindNextTool(() => CurrentTool.MouseLeftButtonDownHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerMouseRightButtonDown(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // Right presses do not arm mShallClick. Only the left button takes part in click
                // detection.
                this.FindNextTool(() => CurrentTool.MouseRightButtonDownHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerMouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                // Once the squared distance from the press point exceeds CLICK_THRESHOLD, the
                // click is cancelled for the rest of the press, even if the pointer returns to
                // where it started.
                if (mShallClick)
                {
                    System.Windows.Point clickPoint2 = e.GetPosition(pdfViewer);
                    if ((clickPoint2.X - mClickPoint.X) * (clickPoint2.X - mClickPoint.X) +
                        (clickPoint2.Y - mClickPoint.Y) * (clickPoint2.Y - mClickPoint.Y)
                        > CLICK_THRESHOLD)
                    {
                        mShallClick = false;
                    }
                }
                this.FindNextTool(() => CurrentTool.MouseMovedHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // The click is reported before the tool's LeftButtonUp handler runs. The click
                // receives a plain MouseEventArgs built from the device and timestamp, so it
                // carries no button information.
                if (mShallClick)
                {
                    HandleMouseClick(sender, new MouseEventArgs(e.MouseDevice, e.Timestamp));
                }
                // mShallClick is not cleared here. It keeps its value until the next left press or
                // a movement past the threshold.
                this.FindNextTool(() => CurrentTool.MouseLeftButtonUpHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerMouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                this.FindNextTool(() => CurrentTool.MouseRightButtonUpHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerMouseEnter(object sender, MouseEventArgs e)
        {
            try
            {
                // Entering and leaving the viewer are passed to the tool without any bookkeeping
                // of their own.
                this.FindNextTool(() => CurrentTool.MouseEnterHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerMouseLeave(object sender, MouseEventArgs e)
        {
            try
            {
                this.FindNextTool(() => CurrentTool.MouseLeaveHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerPreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            try
            {
                // The tunnelling wheel event is passed to the tool separately from the bubbling
                // one below, so a tool can act before the viewer scrolls.
                this.FindNextTool(() => CurrentTool.PreviewMouseWheelHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerMouseWheel(object sender, MouseWheelEventArgs e)
        {
            try
            {
                this.FindNextTool(() => CurrentTool.MouseWheelHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerKeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Key events reach tools only when the viewer itself raises them, which requires
                // the viewer to have keyboard focus.
                this.FindNextTool(() => CurrentTool.KeyDownHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerKeyUp(object sender, KeyEventArgs e)
        {
            try
            {
                this.FindNextTool(() => CurrentTool.KeyUpHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        /// <summary>
        /// Has its own try block, so an exception in the click handler is reported here. The
        /// enclosing left-up handler then still passes the release to the tool.
        /// </summary>
        void HandleMouseClick(object sender, MouseEventArgs e)
        {
            try
            {
                this.FindNextTool(() => CurrentTool.MouseClickHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerPreviewMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
        }

        void PdfViewerMouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // Clears any pending click before passing the double click to the tool.
                mShallClick = false;
                FindNextTool(() => CurrentTool.MouseDoubleClickHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerCurrentZoomChanged(PDFViewWPF viewer)
        {
            try
            {
                // Zoom and layout changes arrive with only the viewer as an argument, so a new,
                // empty RoutedEventArgs is built for the tool handler.
                this.FindNextTool(() => CurrentTool.ZoomChangedHandler(viewer, new RoutedEventArgs()));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerLayoutChanged(PDFViewWPF viewer)
        {
            try
            {
                this.FindNextTool(() => CurrentTool.LayoutChangedHandler(viewer, new RoutedEventArgs()));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerCurrentPageNumberChanged(PDFViewWPF viewer, int currentPage, int totalPages)
        {
            try
            {
                // Passes the new page number and the total page count through unchanged.
                this.FindNextTool(() => CurrentTool.CurrentPageNumberChangedHandler(viewer, currentPage, totalPages));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerCurrentScrollChanged(PDFViewWPF viewer, ScrollChangedEventArgs e)
        {
            try
            {
                // Passes the scroll details through unchanged.
                this.FindNextTool(() => CurrentTool.CurrentScrollChangedHandler(viewer, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerPreviewMouseRightButtonUp(object sender, MouseButtonEventArgs e)
        {
            try
            {
                // Distinct from the bubbling right-up event, which also reaches the tool through
                // PdfViewerMouseRightButtonUp.
                this.FindNextTool(() => CurrentTool.PreviewMouseRightButtonUpHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        /// <summary>
        /// Used to initialize threshold values that may be specific to the current platform
        /// </summary>

        public double TOUCH_PRESS_DIST_THRESHOLD = 25;
        /// <summary>
        /// Both distance and time are checked in PdfViewerStylusMove and PdfViewerStylusUp. Because
        /// the distance threshold is compared with a squared distance, 25 allows movement of up to
        /// 5 units. For example, a release after 1.0 s counts as a long press and one after 0.2 s
        /// counts as a tap, while 0.5 s counts as neither.
        /// </summary>
        public double LONG_PRESS_TIME_THRESHOLD = 0.8;
        public double TAP_TIME_THRESHOLD = 0.3;

        /// <summary>
        /// Ids of the stylus or touch contacts currently down. It is created lazily by TouchIDs,
        /// and its count tells a single touch from several.
        /// </summary>
        IList<int> touchIds;

        /// <summary>
        /// Set only when the first contact goes down. They provide the start point and start time
        /// for the long-press and tap checks.
        /// </summary>
        DateTime longPressStartTime = new DateTime();
        System.Windows.Point longPressDownPoint = new System.Windows.Point();
        /// <summary>
        /// True once the current touch can no longer be a tap or long press: after a second
        /// contact, after movement past the distance threshold, or after PdfViewerStylusUp has
        /// evaluated it.
        /// </summary>
        bool touchPressAborted = false;

        public IList<int> TouchIDs
        {
            // Created on first use, so callers never receive null.
            get { return touchIds ?? (touchIds = new List<int>()); }
        }

        void PdfViewerStylusMove(object sender, StylusEventArgs e)
        {
            try
            {
                // Uses GetPosition(null), the same reference as the stored down point, so the two
                // positions can be compared directly.
                System.Windows.Point eventLocation = e.GetPosition(null);
                double dx = eventLocation.X - longPressDownPoint.X;
                double dy = eventLocation.Y - longPressDownPoint.Y;
                // Recomputed on every move from the latest position alone, so the flag reflects
                // only where the contact is now.
                touchPressAborted = ((dx * dx + dy * dy) > TOUCH_PRESS_DIST_THRESHOLD);

                this.FindNextTool(() => CurrentTool.StylusMoveHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerLostStylusCapture(object sender, StylusEventArgs e)
        {
            try
            {
                // Losing capture ends a contact just as a release does, so its id is dropped and
                // the contact count stays accurate.
                if (TouchIDs.Contains(e.StylusDevice.Id))
                {
                    TouchIDs.Remove(e.StylusDevice.Id);
                }

                this.FindNextTool(() => CurrentTool.StylusCaptureLostHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerStylusDown(object sender, StylusDownEventArgs e)
        {
            try
            {
                this.TouchIDs.Add(e.StylusDevice.Id);
                // A count of one marks the start of a new single-contact sequence. Any further
                // contact aborts tap and long-press detection for the current sequence.
                if (this.TouchIDs.Count == 1)
                {
                    longPressDownPoint = e.GetPosition(null);
                    longPressStartTime = DateTime.Now;
                    touchPressAborted = false;
                }
                else
                {
                    // More than one touch contact detected - we've abort this touch sequence
                    touchPressAborted = true;
                }

                // Contact tracking above runs even when no tool is set or input is disabled, so
                // the counts stay correct when input is enabled again.
                if (mCurrentTool == null || !isEnabled) return;
                this.FindNextTool(() => CurrentTool.StylusDownHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerStylusUp(object sender, StylusEventArgs e)
        {
            try
            {
                if (!touchPressAborted)
                {
                    //the long press check is here because:
                    //a) it is the terminating condition for the long press
                    //b) the StylusCaptureLost event was not being called

                    touchPressAborted = true; //we've done this, no sense in doing it again.
                    // The duration is measured from the first contact's press. Example: 1.0 s
                    // exceeds 0.8 and fires a long press. 0.2 s is under 0.3 and fires a tap. 0.5
                    // s fires neither.
                    TimeSpan ts = DateTime.Now.Subtract(longPressStartTime);

                    if (ts.TotalSeconds > LONG_PRESS_TIME_THRESHOLD)
                    {
                        PdfView_LongPress(sender, e);
                    }

                    if (ts.TotalSeconds < TAP_TIME_THRESHOLD)
                    {
                        mPDFView_Tap(sender, e);
                    }
                }

                // The id is removed after the timing checks, so this contact is still counted
                // while the long press or tap runs.
                if (TouchIDs.Contains(e.StylusDevice.Id))
                {
                    TouchIDs.Remove(e.StylusDevice.Id);
                }

                // If a long-press or tap handler marked the event handled, the tool's
                // StylusUpHandler is skipped.
                if (mCurrentTool == null || e.Handled || !isEnabled) return;
                this.FindNextTool(() => CurrentTool.StylusUpHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void PdfViewerStylusButtonDown(object sender, StylusButtonEventArgs e)
        {
        }

        void PdfViewerStylusButtonUp(object sender, StylusButtonEventArgs e)
        {
        }

        void PdfView_LongPress(object sender, StylusEventArgs e)
        {
            try
            {
                // Runs from PdfViewerStylusUp, so a long press is recognised only on release and
                // not while the contact is still held.
                this.FindNextTool(() => CurrentTool.LongPressHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        void mPDFView_Tap(object sender, StylusEventArgs e)
        {
            try
            {
                // Also runs from PdfViewerStylusUp, and only when the contact lasted less than
                // TAP_TIME_THRESHOLD.
                this.FindNextTool(() => CurrentTool.TapHandler(sender, e));
            }
            catch (Exception ex)
            {
                OnToolError(mCurrentTool, ex);
            }
        }

        /// <summary>
        /// Passes one event to the current tool. If the tool leaves a NextToolMode different from
        /// the mode the event started with, CreateTool builds that tool, transferring from the
        /// current one. The loop then calls the callback again, and because the callback reads
        /// CurrentTool, the same event is replayed to the new tool. For example, a Pan tool that
        /// requests e_annot_edit has its press handed on to a fresh AnnotEdit. The loop ends once a
        /// tool's NextToolMode equals the last mode.
        /// </summary>
        void FindNextTool(ActionHandler currentToolHandlerCallback)
        {
            if (CurrentTool == null || !isEnabled) return;
            ToolType prevTool = this.CurrentTool.ToolMode;
            while (true)
            {
                // The callback is null-checked on every pass, but every caller in this class
                // passes a lambda.
                if (currentToolHandlerCallback != null)
                    currentToolHandlerCallback();
                ToolType newTool = this.CurrentTool.NextToolMode;
                if (prevTool == newTool)
                {
                    // no tool change
                    break;
                }
                CurrentTool = this.CreateTool(newTool, this.CurrentTool);
                // Moving prevTool to the new mode means the next pass only continues when the new
                // tool asks for yet another mode.
                prevTool = newTool;
            }
        }
    }
}
