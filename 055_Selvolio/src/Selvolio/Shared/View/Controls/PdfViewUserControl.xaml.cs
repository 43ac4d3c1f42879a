/*
 * Hosts a PDFTron WPF viewer inside a user control and manages one open document at a time, either
 * a PDF or a raster image converted into an in-memory PDF. The constructor builds and configures
 * the view and its ToolManager and wires their events. OpenPdf closes the previous document, opens
 * the new one through OpenFile and resolves passwords through the RequestPassword event; ShowPdf
 * then attaches the document, merges any XFDF annotations and raises DocumentLoaded. For
 * multi-frame TIFFs a background task fills _imageFrames, the GDI+ copies used for rotation and
 * image saving, and signals completion through the dispatcher. Save picks its path by the current
 * ViewMode, and CloseFile offers a save before Dispose resets all per-document state.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Shapes;
using System.Windows.Interop;
using System.Diagnostics;
using System.Windows.Controls.Primitives;
using Selvolio.Shared.View.Controls.EventArgs;
using GridLength = System.Windows.GridLength;
using Colors = System.Windows.Media.Colors;
using Point = System.Windows.Point;

using pdftron;
using pdftron.Common;
using pdftron.FDF;
using pdftron.SDF;
using pdftron.PDF;
using pdftron.PDF.Annots;
using pdftron.PDF.Tools;
using Path = System.IO.Path;
using Rectangle = System.Windows.Shapes.Rectangle;
using Image = pdftron.PDF.Image;
using Rect = pdftron.PDF.Rect;
using Page = pdftron.PDF.Page;
using System.ComponentModel.Design;
using Microsoft.Win32;
using System.IO.Packaging;
using Selvolio.Shared.View.Controller;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// Interaction logic for PdfViewUserControl.xaml
    /// </summary>
    internal partial class PdfViewUserControl : UserControl
    {
        #region Constructor

        /// <summary>
        /// Starts false and is set false again at the start of every OpenPdf. Only two places set
        /// it true: ShowPdf, when no background frame loading is pending, and the TIFF frame task
        /// when it finishes without cancellation. Bound UI can therefore wait for a fully loaded
        /// document.
        /// </summary>
        public static readonly DependencyProperty IsDocumentManipulationAllowedProperty =
            DependencyProperty.Register("IsDocumentManipulationAllowed", typeof(bool), typeof(PdfViewUserControl),
                new PropertyMetadata(false));

        /// <summary>
        /// The document being shown, or null when nothing is open. During URL downloads OnDownload
        /// replaces it with the document the view holds, and Dispose disposes it and clears it.
        /// </summary>
        private PDFDoc _pdfDoc;
        /// <summary>
        /// GDI+ copies of the source image frames, one per page, kept for rotation and SaveImage.
        /// For TIFFs the entries are filled by a background task, so they can be null until that
        /// task ends.
        /// </summary>
        private System.Drawing.Image[] _imageFrames;
        /// <summary>
        /// Set by the document-rotation methods; CloseFile uses it to decide whether to raise
        /// SaveModifiedDocument before disposing.
        /// </summary>
        private bool _isModified;
        private PDFViewWPF.Selection _currentSearchSelection;
        /// <summary>
        /// Chooses the save path in Save, and also reports DecryptionFailed or RequestPassword to
        /// callers through CurrentViewMode.
        /// </summary>
        private ViewMode _currentViewMode = ViewMode.None;
        /// <summary>
        /// Background TIFF frame loader started by OpenImageTif. It is not reset to null when it
        /// finishes, so ShowPdf checks IsCompleted as well as null.
        /// </summary>
        private Task _loadingTask;
        /// <summary>
        /// Recreated on every OpenPdf, after the previous one has been cancelled.
        /// </summary>
        private CancellationTokenSource _loadingCancellationTokenSource;
        /// <summary>
        /// The frame task reads this field at each check rather than a captured copy. OpenPdf must
        /// therefore cancel and wait for the old task before it stores a new token here.
        /// </summary>
        private System.Threading.CancellationToken _loadingCancellationToken;
        /// <summary>
        /// Holds the navigation column width captured by CloseNavibar.
        /// </summary>
        private System.Windows.GridLength _oldwidth = new System.Windows.GridLength(200);

        /// <summary>
        /// Highlight rectangles that HighlightSelection added to the view canvas, tracked so
        /// ClearSearchSelection can remove them from their parent canvas.
        /// </summary>
        private readonly List<Rectangle> _onScreenSelection = new List<Rectangle>();

        /// <summary>
        /// Empty when no file is open; CloseFile offers to save only when this is non-empty.
        /// </summary>
        private string _currentFileName = string.Empty;

        // min and max zoom range, this zoom factor defines how much the view will zoom in before stopping
        private double _zoomFactorMax;
        private double _zoomFactorMin;

        /// <summary>
        /// Parameterless form for XAML use, which passes no owning window.
        /// </summary>
        public PdfViewUserControl()

            : this(null)
        {
        }

        public PdfViewUserControl(Window mainWindow)
        {
            InitializeComponent();
            // Device pixels per WPF unit. It stays 1.0 in the designer or when the main window has
            // no composition target yet. At 150% display scaling TransformFromDevice.M11 is 1/1.5,
            // so ppu becomes 1.5.
            var ppu = 1.0;
            if (!DesignerProperties.GetIsInDesignMode(this))
            {
                var window = Application.Current?.MainWindow;
                if (window is not null)
                {
                    var source = PresentationSource.FromVisual(window);
                    if (source?.CompositionTarget is not null)
                    {
                        ppu = 1 / source.CompositionTarget.TransformFromDevice.M11;
                    }
                }
            }
            CurrentWindow = mainWindow;

            // RenderOptions.ProcessRenderMode applies to every WPF window in the process, not just
            // this control.
            if (PdfViewerCreationOptions.Instance.UseSoftwareRendering)
                RenderOptions.ProcessRenderMode = RenderMode.SoftwareOnly; // Disables hardware rendering (GDI only)

            CurrentView = new PdfViewControl();

            // Switches to the GDI+ rasterizer unless the options ask for the built-in one.
            if (!PdfViewerCreationOptions.Instance.UseBuildInRasterizer)
               CurrentView.SetRasterizerType(PDFRasterizer.Type.e_GDIPlus);

            CurrentView.PixelsPerUnitWidth = ppu;

            CurrentView.SetRenderedContentCacheSize(96u);
            CurrentView.SetCaching(PdfViewerCreationOptions.Instance.IsCachingEnabled);

            CurrentView.UseLayoutRounding = true;

            CurrentView.SetAntiAliasing(PdfViewerCreationOptions.Instance.IsAntiAliasingEnabled);
            CurrentView.SetPathHinting(true);
            CurrentView.SetThinLineAdjustment(true, true);

            if (PdfViewerCreationOptions.Instance.IsCachingEnabled)
            {
                // Thumbnail cache limit of 200 * 1024 * 1024 = 209,715,200 bytes. Thumbnails are
                // set up only when caching is enabled.
                CurrentView.SetupThumbnails(false, true, true , 500, 200 * 1024 * 1024, 0.2);  // 200MB
            }

            CurrentView.SetProgressiveRendering(PdfViewerCreationOptions.Instance.IsProgressiveRenderingEnabled);
            CurrentView.SetProgressiveRenderingInterval(750);
            CurrentView.SetPageBorderVisibility(true);

            // The view follows this control's FocusVisualStyle through a binding, so setting it on
            // this control also restyles the hosted view.
            CurrentView.SetBinding(FrameworkElement.FocusVisualStyleProperty, new Binding("FocusVisualStyle") { Source = this });
            PdfGrid.Children.Add(CurrentView);

            PdfGrid.SetBinding(FrameworkElement.FocusVisualStyleProperty,
                new Binding("FocusVisualStyle") { Source = this });

            // The cast succeeds because CurrentView was just created as a PdfViewControl. Its
            // Manager drives the annotation tools for the whole control.
            ToolManager = (CurrentView as PdfViewControl).Manager;

            ToolManager.ToolError += ToolManager_ToolError;
            ToolManager.ToolModeChanged += ToolManager_ToolModeChanged;
            ToolManager.SuppressContextMenu = true;
            ToolManager.StampModeChanged += ToolManager_StampModeChanged;

            // Page-number changes are relayed to subscribers. Zoom and layout changes redraw the
            // search highlight, and SetDoc rebuilds the bookmark tree.
            CurrentView.CurrentPageNumberChanged += CurrentView_CurrentPageNumberChanged; ;
            CurrentView.CurrentZoomChanged += CurrentView_CurrentZoomChanged;
            CurrentView.FindTextFinished += CurrentView_FindTextFinished;
            CurrentView.LayoutChanged += CurrentView_LayoutChanged;
            CurrentView.Loaded += CurrentView_Loaded;
            CurrentView.OnSetDoc += CurrentView_OnSetDoc;

            PdfGrid.Margin = new Thickness(0);
            SideWindowSplitter.DragCompleted += SideWindowSplitter_DragCompleted;

            // Download progress from OpenURL arrives in OnDownload.
            CurrentView.SetDownloadReportHandler(OnDownload, null); // register the Download event handler

            // set the default PagePresentationMode.
            CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_single_continuous);

            // Zoom page-view mode keeps an explicit zoom instead of refitting; FitPage and
            // FitWidth switch to the fitting modes.
            CurrentView.SetPageViewMode(PDFViewWPF.PageViewMode.e_zoom);

            CurrentView.SetBackgroundColor(Colors.White);
            CurrentView.SetUrlExtraction(false);

            CurrentView.IsManipulationEnabled = true;

            // Set after CurrentView exists so the setters can forward the limits to the
            // PdfViewControl.
            ZoomFactorMin = 0.01;
            ZoomFactorMax = 64.0;
        }

        /// <summary>
        /// The tool manager's stamp-mode flag is the inverse of stamp presence. ShowPdf likewise
        /// turns stamp mode on only when no stamp annotation is found, so ReceiptStampChanged
        /// receives !state.
        /// </summary>
        private void ToolManager_StampModeChanged(bool state)
        {
            var control = CurrentView as PdfViewControl;
            OnReceiptStampChanged(!state);
        }
        #endregion

        private void CurrentView_Loaded(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Relays SetDoc to subscribers first, then rebuilds the bookmark tree for the newly
        /// attached document.
        /// </summary>
        private void CurrentView_OnSetDoc(PDFViewWPF viewer)
        {
            SetDoc?.Invoke(viewer);
            CreateSideWindow(viewer);

        }

        private void ToolManager_ToolError(object sender, UnhandledExceptionEventArgs e)
        {
        }

        private void ToolManager_ToolModeChanged(ToolManager.ToolType toolType)
        {
            UpdateToolButtonStates();
        }


        public void UpdateToolButtonStates()
        {
        }

        /// <summary>
        /// A layout change moves pages on screen, so the search highlight rectangles are redrawn at
        /// their new positions.
        /// </summary>
        private void CurrentView_LayoutChanged(PDFViewWPF viewer)
        {
            UpdatePresentationModeButtonStates();
            HighlightSelection();
        }

        public void UpdatePresentationModeButtonStates()
        {
        }

        private void SideWindowSplitter_DragCompleted(object sender, DragCompletedEventArgs e)
        {
        }

        #region Page Navigation

        /// <summary>
        /// Passes the number to the view unchanged; no range check is made here.
        /// </summary>
        public void SetCurrentPage(int page)
        {
            CurrentView.CurrentPageNumber = page;
        }

        /// <summary>
        /// Zoom changes rescale page-to-screen coordinates, so the highlight rectangles are
        /// rebuilt.
        /// </summary>
        private void CurrentView_CurrentZoomChanged(PDFViewWPF viewer)
        {
            HighlightSelection();
        }

        private void CurrentView_CurrentPageNumberChanged(PDFViewWPF viewer, int currentPage, int totalPages)
        {
            CurrentPageNumberChanged?.Invoke(viewer, currentPage, totalPages);
        }

        #endregion

        #region Open naviwindow
        /// <summary>
        /// Opens the navigation column at a fixed 300 units wide and shows the bookmark panel;
        /// IsNaviOpen records the state for callers.
        /// </summary>
        public void OpenNavibar()
        {
            this.DocViewerGrid.ColumnDefinitions[0].Width = new GridLength(300);
            this.NaviBarGrid.Visibility = Visibility.Visible;
            this.IsNaviOpen = true;

        }

        /// <summary>
        /// Records the current width in _oldwidth, then collapses column 0 to zero and hides the
        /// panel.
        /// </summary>
        public void CloseNavibar()
        {
            this._oldwidth = this.DocViewerGrid.ColumnDefinitions[0].Width;
            this.DocViewerGrid.ColumnDefinitions[0].Width = new GridLength(0);
            this.NaviBarGrid.Visibility = Visibility.Collapsed;
            this.IsNaviOpen = false;
        }




        #endregion


        #region File and View Operations
        /// <summary>
        /// Closes any open annotation notes before a new document is opened. Exceptions are
        /// swallowed so the open can continue even if the tool manager fails here.
        /// </summary>
        private void TryCloseAllNotes()
        {
            try
            {
                if (ToolManager == null)
                {
                    return;
                }

                ToolManager.CloseAllNotes();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Picks a loader by the lower-cased extension, so .PDF and .pdf behave alike. Missing
        /// files, names without an extension and unrecognized extensions return null and leave
        /// viewMode at None. The image loaders also return null on any failure.
        /// </summary>
        private PDFDoc OpenFile(string fileName, out ViewMode viewMode)
        {
            viewMode = ViewMode.None;

            if (!File.Exists(fileName) || !Path.HasExtension(fileName))
            {
                return null;
            }

            PDFDoc doc = null;
            switch (Path.GetExtension(fileName).ToLower())
            {
                case ".pdf":
                    doc = new PDFDoc(fileName);
                    // Image loaders also produce a PDFDoc, so the view always shows a PDF; the
                    // mode only records the source kind so Save can write it back correctly.
                    viewMode = ViewMode.Pdf;
                    break;
                case ".tif":
                case ".tiff":
                    doc = OpenImageTif(fileName);
                    viewMode = ViewMode.Image;
                    break;
                case ".bmp":
                case ".gif":
                case ".jpg":
                case ".jpeg":
                case ".png":
                    doc = OpenImage(fileName);
                    viewMode = ViewMode.Image;
                    break;
            }

            return doc;
        }

        /// <summary>
        /// Returns true only when ShowPdf succeeds. A false result with CurrentViewMode set to
        /// RequestPassword means the document is still open and waiting for ShowPdf to be called
        /// with a password. Exceptions close the document.
        /// </summary>
        public bool OpenPdf(string fileName)
        {
            var openSucceeded = false;
            try
            {
                // A TIFF from the previous open may still be filling frames in the background. It
                // is cancelled and awaited before its token and frame array are replaced.
                if (_loadingTask != null)
                {
                    _loadingCancellationTokenSource.Cancel();
                    _loadingTask.Wait();
                }

                _loadingCancellationTokenSource = new CancellationTokenSource();
                _loadingCancellationToken = _loadingCancellationTokenSource.Token;

                // Closes the previous document first, which may raise SaveModifiedDocument and
                // save it.
                CloseFile();
                TryCloseAllNotes();
                IsDocumentManipulationAllowed = false;
                _pdfDoc = OpenFile(fileName, out _currentViewMode);
                if (_pdfDoc != null)
                {
                    _currentFileName = fileName;
                    // InitSecurityHandler returns false when the document needs a password. The
                    // RequestPassword event then lets the host supply one synchronously.
                    if (_pdfDoc.InitSecurityHandler())
                    {
                        openSucceeded = ShowPdf(string.Empty);
                    }
                    else
                    {
                        var eventArgs = OnRequestPassword(fileName);
                        if (eventArgs.Handled)
                        {
                            // A handled request that is cancelled or carries an empty password
                            // closes the file, and the method returns false.
                            if (eventArgs.Cancel || string.IsNullOrEmpty(eventArgs.Password))
                            {
                                CloseFile();
                            }
                            else
                            {
                                openSucceeded = ShowPdf(eventArgs.Password);
                            }
                        }
                        else
                        {
                            // No handler answered, so the document is kept open. The mode tells
                            // the caller to prompt for a password and then call ShowPdf with it.
                            _currentViewMode = ViewMode.RequestPassword;
                        }
                    }
                }
            }
            catch (PDFNetException)
            {
                CloseFile();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                CloseFile();
            }

            return openSucceeded;
        }

        /// <summary>
        /// Attaches the already opened _pdfDoc to the view. An empty password skips the standard
        /// security handler; OpenPdf takes that path after InitSecurityHandler has succeeded.
        /// </summary>
        internal bool ShowPdf(string password)
        {
            if (_pdfDoc == null)
            {
                return false;
            }

            if (!string.IsNullOrEmpty(password) && !_pdfDoc.InitStdSecurityHandler(password))
            {
                // CloseFile ends in Dispose, which resets the mode to None, so DecryptionFailed
                // has to be set after it.
                CloseFile();
                _currentViewMode = ViewMode.DecryptionFailed;
                return false;
            }

            try
            {
                // Documents with more than 2000 pages are shown one page at a time instead of
                // continuously: 2001 pages switches the mode, 2000 does not.
                if (_pdfDoc.GetPageCount() > 2000)
                {
                    CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_single_page);
                }

                CurrentView.SetDoc(_pdfDoc);
                var filepath = _pdfDoc.GetFileName();
                // When the ToolManager has no XFDF path, annotations are looked for in a file
                // beside the document with the same name and an .xfdf extension; for example,
                // report.pdf gives report.xfdf.
                if (string.IsNullOrEmpty(ToolManager.XFDF))
                {
                    var xfdfPath = filepath.Replace(Path.GetExtension(filepath), ".xfdf");
                    if (File.Exists(xfdfPath) && _pdfDoc != null)
                    {
                        var fdfdoc = new FDFDoc(FDFDoc.CreateFromXFDF(xfdfPath));
                        _pdfDoc.FDFMerge(fdfdoc);
                        // Stamp mode is on only when the merged annotations contain no stamp from
                        // CheckForSelvoLioStampAnnotation.
                        ToolManager.IsStampMode = !ToolManager.CheckForSelvoLioStampAnnotation();
                    }
                }
                else if (File.Exists(ToolManager.XFDF) && _pdfDoc != null)
                {
                    // An explicit XFDF path on the ToolManager takes precedence over the sidecar
                    // file and is merged the same way.
                    var fdfdoc = new FDFDoc(FDFDoc.CreateFromXFDF(ToolManager.XFDF));
                    _pdfDoc.FDFMerge(fdfdoc);
                    ToolManager.IsStampMode = !ToolManager.CheckForSelvoLioStampAnnotation();
                }

                if (PdfViewerCreationOptions.Instance.IsUpdatePageLayoutAfterDocumentLoadEnabled)
                    CurrentView.UpdatePageLayout();

                // For a TIFF whose frames are still loading, DocumentLoaded is left to the
                // background task, which raises it on the UI thread when it is done.
                if (_loadingTask is null || _loadingTask.IsCompleted)
                {
                    IsDocumentManipulationAllowed = true;
                    OnDocumentLoaded();
                }
            }
            catch (PDFNetException)
            {
                CloseFile();
                return false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                CloseFile();
                return false;
            }

            return true;
        }

        /// <summary>
        /// Another open path. It tries the PDF parser first and, if that throws, falls back to the
        /// TIFF or generic image loader by extension. The original error is rethrown when neither
        /// gives a document. Passwords are resolved inline, and every unresolved case returns
        /// false.
        /// </summary>
        public bool OpenPdf_OLD(string fileName)
        {
            try
            {
                TryCloseAllNotes();

                try
                {
                    _pdfDoc = new PDFDoc(fileName);
                    _isModified = false;
                    _currentFileName = fileName;
                    _currentViewMode = ViewMode.Pdf;
                }
                catch (Exception)
                {
                    // attempt to open a tiff file
                    string fileExt = Path.GetExtension(fileName);
                    if (fileExt.Equals(".tif", StringComparison.OrdinalIgnoreCase) || fileExt.Equals(".tiff", StringComparison.OrdinalIgnoreCase))
                    {
                        _pdfDoc = OpenImageTif(fileName);
                    }
                    else //attempt to open an image
                    {
                        _pdfDoc = OpenImage(fileName);
                    }

                    // throw rethrows the PDF parsing exception; the outer handlers turn it into a
                    // false result with mode None.
                    if (_pdfDoc == null)
                        throw;
                    _isModified = false;
                    _currentFileName = fileName;
                    _currentViewMode = ViewMode.Image;
                }

                if (!_pdfDoc.InitSecurityHandler())
                {
                    var eventArgs = OnRequestPassword(fileName);
                    if (eventArgs.Handled)
                    {
                        if (eventArgs.Cancel || string.IsNullOrEmpty(eventArgs.Password))
                        {
                            _currentViewMode = ViewMode.None;
                            return false;
                        }

                        if (!_pdfDoc.InitStdSecurityHandler(eventArgs.Password))
                        {
                            _currentViewMode = ViewMode.DecryptionFailed;
                            return false;
                        }
                    }
                    else
                    {
                        _currentViewMode = ViewMode.RequestPassword;
                        return false;
                    }
                }

                if (_pdfDoc.GetPageCount() > 2000)
                {
                    CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_single_page);
                }

                CurrentView.SetDoc(_pdfDoc);

                if (PdfViewerCreationOptions.Instance.IsUpdatePageLayoutAfterDocumentLoadEnabled)
                    CurrentView.UpdatePageLayout();
            }
            catch (PDFNetException)
            {
                _currentViewMode = ViewMode.None;
                return false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString());
                _currentViewMode = ViewMode.None;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Wraps a single image in a new one-page PDF. The Bitmap is kept in _imageFrames for
        /// rotation and saving, while the page image is created separately from the file. Any
        /// failure returns null.
        /// </summary>
        public PDFDoc OpenImage(String filename)
        {
            try
            {
                PDFDoc mydoc = new PDFDoc();
                ElementBuilder eb = new ElementBuilder(); // Used to build new Element objects
                ElementWriter writer = new ElementWriter(); // Used to write Elements to the page
                System.Drawing.Bitmap img = new System.Drawing.Bitmap(filename);
                _imageFrames = new System.Drawing.Image[1];
                _imageFrames[0] = img;

                Page page = mydoc.PageCreate();

                writer.Begin(page); //begin writing to this page

                Image image = Image.Create((pdftron.SDF.SDFDoc) mydoc, filename);

                Rect pageRect = new Rect(0, 0, image.GetImageWidth(), image.GetImageHeight());
                Rect targetRect = new Rect();
                double ratio;
                // Scales the long side to a fixed page extent: portrait images fit their height to
                // 792, landscape or square ones fit their width to 612. A 1700 x 2200 image gives
                // ratio 2200/792 ≈ 2.78 and a 612 x 792 page. A 3000 x 2000 image gives ratio
                // 3000/612 ≈ 4.90 and a 612 x 408 page.
                if (pageRect.Height()/ pageRect.Width() > 1)
                    ratio = pageRect.Height() / 792.0;
                else
                    ratio = pageRect.Width() / 612.0;

                // targetRect starts at the origin, so only its far corner needs setting; the crop
                // and media boxes then match the scaled image exactly.
                targetRect.x2 = pageRect.x2 / ratio;
                targetRect.y2 = pageRect.y2 / ratio;

                page.SetCropBox(targetRect);
                page.SetMediaBox(targetRect);

                int w = (int)targetRect.Width();
                int h = (int)targetRect.Height();
                int x = 0;
                int y = 0;
                // PDF images are painted into a unit square, so this matrix stretches them to w by
                // h with the corner at the page origin. The int casts truncate, so 408.16 becomes
                // 408.
                Element element = eb.CreateImage(image, new Matrix2D(w, 0, 0, h, x, y));
                writer.WritePlacedElement(element);
                writer.End(); //call when finished writing to the page
                mydoc.PagePushBack(page);
                return mydoc;
            }
            catch (System.Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Builds one PDF page per TIFF frame on the calling thread, then starts a background task
        /// that fills _imageFrames with a separate copy of each frame. The returned document can be
        /// shown before that task ends.
        /// </summary>
        public PDFDoc OpenImageTif(String filename)
        {
            try
            {
                PDFDoc mydoc = new PDFDoc();
                ElementBuilder eb = new ElementBuilder();    // Used to build new Element objects
                ElementWriter writer = new ElementWriter();  // Used to write Elements to the page
                System.Drawing.Bitmap img = new System.Drawing.Bitmap(filename);
                // Number of frames along the page dimension, that is, the number of pages in the
                // TIFF.
                int frameCount = img.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page);
                _imageFrames = new System.Drawing.Bitmap[frameCount];

                // Name object passed to Image.Create as the encoding filter for every frame's
                // image.
                Obj jbig2Filter = new ObjSet().CreateName("JBIG2");

                // First generate a page to load the all the frames in the document.
                for (int i = 0; i < frameCount; i++)
                {
                    // Selecting a frame changes which page the shared Bitmap exposes, so each
                    // page's image must be created before moving to the next frame.
                    img.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i);

                    Page page = mydoc.PageCreate();

                    writer.Begin(page); // begin writing to this page
                    Image image = Image.Create((pdftron.SDF.SDFDoc) mydoc, img, jbig2Filter);

                    Rect pageRect = new Rect(0, 0, image.GetImageWidth(), image.GetImageHeight());
                    Rect targetRect = new Rect();
                    double ratio;
                    if (pageRect.Height()/ pageRect.Width() > 1)
                        ratio = pageRect.Height() / 792.0;
                    else
                        ratio = pageRect.Width() / 612.0;

                    targetRect.x2 = pageRect.x2 / ratio;
                    targetRect.y2 = pageRect.y2 / ratio;

                    page.SetCropBox(targetRect);
                    page.SetMediaBox(targetRect);

                    int w = (int)targetRect.Width();
                    int h = (int)targetRect.Height();
                    int x = 0;
                    int y = 0;
                    Element element = eb.CreateImage(image, new Matrix2D(w, 0, 0, h, x, y));
                    writer.WritePlacedElement(element);
                    writer.End(); //call when finished writing to the page

                    mydoc.PagePushBack(page);

                }

                //second part of the loop
                _loadingTask = Task.Run(() =>
                {

                    // Runs after the page loop has finished, so from here on this task is the only
                    // user of img. Cancellation is checked between the costly steps, and a
                    // cancelled run leaves the later entries null.
                    for (int i = 0; i < frameCount; i++)
                    {
                        if (_loadingCancellationToken.IsCancellationRequested)
                        {
                            break;
                        }

                        img.SelectActiveFrame(System.Drawing.Imaging.FrameDimension.Page, i);

                        if (_loadingCancellationToken.IsCancellationRequested)
                        {
                            break;
                        }

                        using (MemoryStream memoryStream = new MemoryStream())
                        {
                            // Saving the active frame re-encodes just that page into memory. Each
                            // entry is then its own single-frame image rather than the multi-frame
                            // Bitmap.
                            img.Save(memoryStream, System.Drawing.Imaging.ImageFormat.Tiff);
                            if (_loadingCancellationToken.IsCancellationRequested)
                            {
                                break;
                            }

                            _imageFrames[i] = System.Drawing.Image.FromStream(memoryStream);
                        }
                    }
                    // img is disposed here even when the loop ended early on cancellation.
                    img.Dispose();

                    // Only a run that was not cancelled reports completion. It goes through the
                    // Dispatcher because the dependency property and the event handlers belong to
                    // the UI thread.
                    if (_loadingCancellationToken.IsCancellationRequested == false)
                    {
                        this.Dispatcher.BeginInvoke(new System.Action(() =>
                    {
                        IsDocumentManipulationAllowed = true;
                        OnDocumentLoaded();
                    }), null);
                    }

                }, _loadingCancellationToken);

                return mydoc;
            }
            catch (System.Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Starts an asynchronous download, so true only means the download started. Tools stay
        /// disabled until OnDownload reports completion or an error, and are re-enabled at once if
        /// starting throws.
        /// </summary>
        public bool OpenURL(String url, String password)
        {
            try
            {
                ToolManager.IsEnabled = false;
                //Load doc from URL [Asynchronous call]
                CurrentView.OpenURLAsync(url, string.Empty, password);
            }
            catch (PDFNetException e)
            {
                ToolManager.IsEnabled = true;
                
                MessageBox.Show(e.Message);
                return false;
            }
            catch (Exception e)
            {
                ToolManager.IsEnabled = true;
                MessageBox.Show(e.ToString());
                return false;
            }

            return true;
        }

        /// <summary>
        /// Returns the view's document rather than _pdfDoc, but only while this control has a
        /// document open.
        /// </summary>
        public PDFDoc GetPDFDoc()
        {
            if (_pdfDoc == null)
            {
                return null;
            }

            return CurrentView.GetDoc();
        }

        public void SetPageViewMode(PDFViewWPF.PageViewMode mode)
        {
            CurrentView.SetPageViewMode(mode);
        }

        public PDFViewWPF.PageViewMode GetPageViewMode()
        {
            return CurrentView.GetPageViewMode();
        }

        public void SetPageBorderVisibility(bool visible)
        {
            CurrentView.SetPageBorderVisibility(visible);
        }


        public void FitPage()
        {
            CurrentView.SetPageViewMode(PDFViewWPF.PageViewMode.e_fit_page);
        }

        public void FitWidth()
        {
            CurrentView.SetPageViewMode(PDFViewWPF.PageViewMode.e_fit_width);
        }

        public double GetZoom()
        {
            return CurrentView.GetZoom();
        }

        public void SetZoom(double zoom)
        {
            CurrentView.SetZoom(zoom);
        }

        /// <summary>
        /// Each step multiplies by 1.25, so 1.0 becomes 1.25 and then 1.5625. ZoomOut divides by
        /// the same factor, so one step in and one step out return to the start.
        /// </summary>
        public void ZoomIn()
        {
            CurrentView.SetZoom(CurrentView.GetZoom() * 1.25);
        }

        public void ZoomOut()
        {
            CurrentView.SetZoom(CurrentView.GetZoom() / 1.25);
        }

        public int GetCurrentPageNumber()
        {
            return CurrentView.GetCurrentPage();
        }

        public void FirstPage()
        {
            CurrentView.GotoFirstPage();
        }

        public void PrevPage()
        {
            CurrentView.GotoPreviousPage();
        }

        public void NextPage()
        {
            CurrentView.GotoNextPage();
        }

        public void LastPage()
        {
            CurrentView.GotoLastPage();
        }

        public void PageSingle()
        {
            CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_single_page);
        }

        public void PageSingleContinuous()
        {
            CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_single_continuous);
        }

        public void PageFacingContinuous()
        {
            CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_facing_continuous);
        }

        public void PageFacing()
        {
            CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_facing);
        }

        public void PageFacingCover()
        {
            CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_facing_cover);
        }

        public void PageFacingCoverContinous()
        {
            CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_facing_continuous_cover);
        }

        /// <summary>
        /// Rotates every page a quarter turn clockwise, cycling 0, 90, 180, 270 and back to 0, then
        /// refreshes the view's layout. Image frames are rotated too so SaveImage writes what is
        /// shown, and _isModified makes CloseFile offer a save.
        /// </summary>
        public void RotateClockwiseDocument()
        {
            if (GetPDFDoc() == null)
            {
                return;
            }

            PageIterator itr = GetPDFDoc().GetPageIterator();
            // The loop handles the current page before checking HasNext, so the last page is
            // included.
            for (; ; itr.Next())
            {
                Page page = itr.Current();
                switch (page.GetRotation())
                {
                    case Page.Rotate.e_0: page.SetRotation(Page.Rotate.e_90); break;
                    case Page.Rotate.e_90: page.SetRotation(Page.Rotate.e_180); break;
                    case Page.Rotate.e_180: page.SetRotation(Page.Rotate.e_270); break;
                    case Page.Rotate.e_270: page.SetRotation(Page.Rotate.e_0); break;
                }
                if (!itr.HasNext())
                {
                    break;
                }
            }

            CurrentView.UpdatePageLayout();
            CurrentView.Update();
            if (_imageFrames != null)
            {
                for (int i = 0; i < _imageFrames.Length; i++)
                {
                    _imageFrames[i].RotateFlip(RotateFlipType.Rotate90FlipNone);
                }
            }

            _isModified = true;
        }

        /// <summary>
        /// Same walk as the clockwise version with the cycle reversed: 0 goes to 270 and 90 back to
        /// 0. Frames turn by 270 degrees, which equals one quarter turn counter-clockwise.
        /// </summary>
        public void RotateCounterClockwiseDocument()
        {
            if (GetPDFDoc() == null)
            {
                return;
            }

            PageIterator itr = GetPDFDoc().GetPageIterator();
            for (; ; itr.Next())
            {
                Page page = itr.Current();
                switch (page.GetRotation())
                {
                    case Page.Rotate.e_0: page.SetRotation(Page.Rotate.e_270); break;
                    case Page.Rotate.e_90: page.SetRotation(Page.Rotate.e_0); break;
                    case Page.Rotate.e_180: page.SetRotation(Page.Rotate.e_90); break;
                    case Page.Rotate.e_270: page.SetRotation(Page.Rotate.e_180); break;
                }
                if (!itr.HasNext())
                {
                    break;
                }
            }

            CurrentView.UpdatePageLayout();
            CurrentView.Update();
            if (_imageFrames != null)
            {
                for (int i = 0; i < _imageFrames.Length; i++)
                {
                    _imageFrames[i].RotateFlip(RotateFlipType.Rotate270FlipNone);
                }
            }
            _isModified = true;
        }

        /// <summary>
        /// Rotates only the view; the pages, the frames and _isModified are left unchanged.
        /// </summary>
        public void RotateClockwiseView()
        {
            CurrentView.RotateClockwise();
        }

        public void RotateCounterClockwiseView()
        {
            CurrentView.RotateCounterClockwise();
        }

        public Page.Rotate GetRotation()
        {
            return CurrentView.GetRotation();
        }

        /// <summary>
        /// Each rendering setter calls Update so the change is redrawn at once.
        /// </summary>
        public void SetAntiAliasing(bool antiAlias)
        {
            CurrentView.SetAntiAliasing(antiAlias);
            CurrentView.Update();
        }

        public void SetRasterizer(bool builtIn)
        {
            CurrentView.SetRasterizerType(builtIn ? PDFRasterizer.Type.e_BuiltIn : PDFRasterizer.Type.e_GDIPlus);
            CurrentView.Update();
        }

        public void SetSmoothImages(bool smoothImages)
        {
            CurrentView.SetImageSmoothing(smoothImages);
            CurrentView.Update();
        }

        /// <summary>
        /// Chooses the writer by the mode set at open time, not by the target's extension. In None,
        /// DecryptionFailed or RequestPassword mode nothing is saved.
        /// </summary>
        public void Save(string filename)
        {
            if (_currentViewMode == ViewMode.Pdf)
            {
                SavePdf(filename);
            }
            else if (_currentViewMode == ViewMode.Image)
            {
                SaveImage(filename);
            }
        }

        /// <summary>
        /// Refuses read-only targets with a message. Nothing is written unless the document reports
        /// changes, and the save is incremental.
        /// </summary>
        private void SavePdf(string filename)
        {
            if (_pdfDoc == null)
            {
                return;
            }

            FileInfo info = new FileInfo(filename);
            if (info.Exists && info.IsReadOnly)
            {
                MessageBox.Show("This is a read only file. Please choose Save As and enter a new file name to save.", "Error during the Save");
                return;
            }

            var docWasLocked = false;
            try
            {
                // lock the document to ensure that no other operations are being performed while saving
                CurrentView.DocLock(true);
                docWasLocked = true;

                // check to see if any changes were made before saving the document.
                if (_pdfDoc.IsModified())
                {
                    // unlock the document since the Save method apply our own lock internally.
                    CurrentView.DocUnlock();
                    _pdfDoc.Save(filename, SDFDoc.SaveOptions.e_incremental);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "Error during the Save");
            }
            finally
            {
                // docWasLocked stays false if DocLock throws, so the finally block unlocks only
                // after a lock was taken.
                if (docWasLocked)
                {
                    CurrentView.DocUnlock();
                }
            }
        }

        /// <summary>
        /// Writes _imageFrames. A .tif or .tiff target becomes a multi-page TIFF with CCITT Group 4
        /// compression; any other extension gets only the first frame through Image.Save.
        /// </summary>
        private void SaveImage(string filename)
        {
            if (_imageFrames == null)
            {
                return;
            }

            FileInfo info = new FileInfo(filename);
            if (info.Exists && info.IsReadOnly)
            {
                MessageBox.Show("This is a read only file. Please choose Save As and enter a new file name to save.", "Error during the Save");
                return;
            }

            try
            {
                string fileExt = Path.GetExtension(filename);
                if (fileExt.Equals(".tif", StringComparison.OrdinalIgnoreCase) || fileExt.Equals(".tiff", StringComparison.OrdinalIgnoreCase))
                {
                    // If no TIFF encoder is found, nothing is written and no message is shown.
                    ImageCodecInfo tiffCodecInfo = ImageCodecInfo.GetImageEncoders().FirstOrDefault(c => c.MimeType.Equals("image/tiff", StringComparison.Ordinal));
                    EncoderParameters parms = new EncoderParameters(2);
                    EncoderParameter p = new EncoderParameter(System.Drawing.Imaging.Encoder.Compression, (long)EncoderValue.CompressionCCITT4);
                    parms.Param[0] = p;

                    // save the first frame
                    p = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.MultiFrame);
                    // The first Save with the MultiFrame flag starts the file, each SaveAdd with
                    // FrameDimensionPage appends a page, and the final Flush ends it. A
                    // three-frame TIFF takes one Save, two page adds and one flush.
                    parms.Param[1] = p;
                    if (tiffCodecInfo != null)
                    {
                        _imageFrames[0].Save(filename, tiffCodecInfo, parms);

                        // save additional frames as pages in the same tiff document
                        if (_imageFrames != null && _imageFrames.Length > 1)
                        {
                            p = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.FrameDimensionPage);
                            parms.Param[1] = p;
                            for (int i = 1; i < _imageFrames.Length; i++)
                            {
                                _imageFrames[0].SaveAdd(_imageFrames[i], parms);
                            }
                        }

                        p = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.Flush);
                        parms = new EncoderParameters(1);
                        parms.Param[0] = p;
                        _imageFrames[0].SaveAdd(parms);
                    }
                }
                else
                {
                    _imageFrames[0].Save(filename);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "Error during the Save");
            }
        }

        /// <summary>
        /// Shows a save dialog prefilled with the document's file name. Returns null when no
        /// document is open or the dialog is cancelled, otherwise the chosen name without its
        /// directory. The output format still follows the current view mode.
        /// </summary>
        public string SaveAs()
        {
            if (_pdfDoc == null || CurrentView == null)
            {
                return null;
            }

            SaveFileDialog fileDialog = new SaveFileDialog();
            fileDialog.Filter = "PDF Files (*.pdf)|*.pdf|All Files (*.*)|*.*";
            fileDialog.DefaultExt = ".pdf";
            fileDialog.FileName = _pdfDoc.GetFileName();
            if (fileDialog.ShowDialog() != true)
            {
                return null;
            }

            Save(fileDialog.FileName);

            return fileDialog.SafeFileName;
        }

        /// <summary>
        /// Closes a doc
        /// </summary>
        public bool CloseFile()
        {
            // A save is offered only when a named document was changed by this control; if the
            // SaveModifiedDocument handlers leave Cancel false, it is saved to its own file. Every
            // path ends in Dispose and returns true.
            if (_pdfDoc != null && CurrentView != null && !string.IsNullOrEmpty(_currentFileName) && _isModified)
            {
                var eventArgs = OnSaveModifiedDocument();
                if (!eventArgs.Cancel)
                {
                    Save(_currentFileName);
                    Dispose();
                    return true;
                }

                Dispose();
                return true;
            }
            // Closing an unchanged document resets the active tool to pan before disposing.
            ToolManager.CreateTool(ToolManager.ToolType.e_pan);
            Dispose();
            return true;
        }

        /// <summary>
        /// Releases the view's document, the PDFDoc and every image frame. It then resets the file
        /// name, the modified flag and the mode, returning the control to its empty state.
        /// </summary>
        public void Dispose()
        {
            CurrentView.CloseDoc();

            if (_pdfDoc != null)
            {
                // The document is closed in the view first, then the PDFDoc is disposed.
                _pdfDoc.Dispose();
                _pdfDoc = null;
            }

            if (_imageFrames != null)
            {
                for (int i = 0; i < _imageFrames.Length; i++)
                {
                    if (_imageFrames[i] != null)
                    {
                        // Frames are nulled as they are released; for a TIFF whose loading was
                        // cancelled some may already be null.
                        _imageFrames[i].Dispose();
                        _imageFrames[i] = null;
                    }
                }

                _imageFrames = null;
            }

            _isModified = false;
            _currentFileName = string.Empty;
            _currentViewMode = ViewMode.None;
        }

        /// <summary>
        /// Copy the selected text to the clipboard as plaintext.
        /// </summary>
        public void CopySelectedText()
        {
            CurrentView.CopySelectedTextToClipboardAsUnicode();
        }

        /// <summary>
        /// Select all annotations on the current page.
        /// </summary>
        public void SelectAll()
        {
            ToolManager.CurrentTool.SelectAll();
        }

        /// <summary>
        /// Remove annotations selection on the current page.
        /// </summary>
        public void DeselectAll()
        {
            ToolManager.CurrentTool.DeselectAll();
        }

        #endregion

        #region Find Text

        /// <summary>
        /// Results arrive through CurrentView_FindTextFinished.
        /// </summary>
        public void FindText(string str, bool match_case, bool match_whole_word, bool search_up, bool reg_exp)
        {
            CurrentView.FindText(str, match_case, match_whole_word, search_up, reg_exp);
        }

        private void CurrentView_FindTextFinished(PDFViewWPF viewer, bool found, PDFViewWPF.Selection selection)
        {
        }

        /// <summary>
        /// Draw rectangles around all the matched words on the page 
        /// indicated by mSearch
        /// </summary>
        private bool HighlightSelection()
        {
            // Remove any old highlighted selection
            ClearSearchSelection(false);

            // With no current selection the call ends right after clearing and returns false.
            if (_currentSearchSelection == null)
            {
                return false;
            }


            double[] quads = _currentSearchSelection.GetQuads();

            // Each quad holds four x,y corner pairs in page space, eight doubles in all, so 16
            // values give two quads.
            int quadCount = quads.Length / 8;

            var pageNumber = _currentSearchSelection.GetPageNum();

            // Calculate bounding boxes in screen space
            var screenSpaceQuad = new List<System.Windows.Rect>();
            for (int i = 0; i < quadCount; i++)
            {
                int j = 8 * i;

                double x1 = quads[j];
                double y1 = quads[j + 1];
                double x2 = quads[j + 2];
                double y2 = quads[j + 3];
                double x3 = quads[j + 4];
                double y3 = quads[j + 5];
                double x4 = quads[j + 6];
                double y4 = quads[j + 7];

                // Corners are converted to screen space one by one because a rotated page can make
                // the quad non-rectangular. The axis-aligned bounding box of the four points is
                // drawn instead.
                CurrentView.ConvPagePtToScreenPt(ref x1, ref y1, pageNumber);
                CurrentView.ConvPagePtToScreenPt(ref x2, ref y2, pageNumber);
                CurrentView.ConvPagePtToScreenPt(ref x3, ref y3, pageNumber);
                CurrentView.ConvPagePtToScreenPt(ref x4, ref y4, pageNumber);

                double boundingX = Math.Min(x1, Math.Min(x2, Math.Min(x3, x4)));
                double boundingXMax = Math.Max(x1, Math.Max(x2, Math.Max(x3, x4)));
                double boundingY = Math.Min(y1, Math.Min(y2, Math.Min(y3, y4)));
                double boundingYMax = Math.Max(y1, Math.Max(y2, Math.Max(y3, y4)));

                screenSpaceQuad.Add(new System.Windows.Rect(boundingX, boundingY, boundingXMax - boundingX, boundingYMax - boundingY));
            }

            // Draw onto canvas
            var canvas = CurrentView.GetCanvas();

            foreach (var quad in screenSpaceQuad)
            {
                var rect = new Rectangle
                {
                    Fill = new SolidColorBrush()
                    {
                        Color = Colors.Blue,
                        Opacity = 0.3
                    },
                    Width = quad.Width,
                    Height = quad.Height
                };
                // The scroll offsets are added to the screen positions before the rectangles are
                // placed on the view canvas.
                Canvas.SetLeft(rect, quad.Left + CurrentView.GetHScrollPos());
                Canvas.SetTop(rect, quad.Top + CurrentView.GetVScrollPos());
                canvas.Children.Add(rect);
                _onScreenSelection.Add(rect);
            }

            // True when at least one quad was drawn.
            return quadCount > 0;
        }

        /// <summary>
        /// Removes the on screen highlight rectangles.
        /// </summary>
        /// <param name="deleteSelection">if true, the internal Selection object will be destroyed as well, if false, the screen highlight will be redisplayed when the view is redrawn.</param>
        public void ClearSearchSelection(bool deleteSelection = false)
        {
            // remove all highlight rectangles
            foreach (Rectangle rect in _onScreenSelection)
            {
                // Rectangles no longer attached to a canvas are skipped.
                if (rect.Parent is Canvas)
                {
                    ((Canvas)rect.Parent).Children.Remove(rect);
                }
            }
            if (deleteSelection)
            {
                _currentSearchSelection = null;
            }
        }

        #endregion

        public int GetPageCount()
        {
            return CurrentView.GetPageCount();
        }

        #region Event Handlers

        /// <summary>
        /// Handles progress from OpenURL. Each page event refreshes _pdfDoc from the view and
        /// applies the 2000-page rule again. Completion or an error re-enables the tools that
        /// OpenURL disabled.
        /// </summary>
        private void OnDownload(DownloadedType type, int page_num, int obj_num, string msg, object obj)
        {
            switch (type)
            {
                case DownloadedType.e_page:
                    // A document opened from a URL is held by the view, so the field is refreshed
                    // here to keep GetPDFDoc and the other operations working on it.
                    _pdfDoc = CurrentView.GetDoc();
                    if (_pdfDoc.GetPageCount() > 2000)
                    {
                        CurrentView.SetPagePresentationMode(PDFViewWPF.PagePresentationMode.e_single_page);
                    }
                    break;
                case DownloadedType.e_finished:
                    ToolManager.IsEnabled = true;
                    // Answering Yes opens the SaveAs dialog.
                    if (MessageBox.Show("Download complete, would you like to save the PDF locally?", "PDF downloaded", System.Windows.MessageBoxButton.YesNo) == System.Windows.MessageBoxResult.Yes)
                    {
                        SaveAs();
                    }
                    break;

                case DownloadedType.e_error:
                    ToolManager.IsEnabled = true;
                    MessageBox.Show(msg);
                    break;
            }
        }
        #endregion

        /// <summary>
        /// Rebuilds the bookmark tree for the attached document. The tree is cleared at once and
        /// rebuilt on a later dispatcher turn, with the document locked while bookmarks are read.
        /// BookmarksChanged is raised after each rebuild, even when the document has no bookmarks.
        /// </summary>
        public void CreateSideWindow(PDFViewWPF viewer)
        {

            if (viewer == null)
            {
                return;
            }

            
            BookMarkTree.Items.Clear();
            if (!BookMarkTree.HasItems)
            {
                BookMarkTree.Dispatcher.BeginInvoke(new System.Action(() =>
                {
                    // Uses _pdfDoc rather than the viewer argument, so the queued work reads
                    // whichever document is current when it runs.
                    _pdfDoc.Lock();
                    var bookmark = _pdfDoc.GetFirstBookmark();
                    if (bookmark.IsValid())
                    {
                        BookMarkTree.BeginInit();
                        BuildBookmarkTree(bookmark, BookMarkTree.Items);
                        BookMarkTree.EndInit();
                    }
                    _pdfDoc.Unlock();
                    OnBookmarksChanged();
                }));

            }

        }

        /// <summary>
        /// Walks siblings through GetNext and recurses into children, so the tree mirrors the
        /// outline to any depth. Each node keeps its Bookmark in Tag for
        /// BookmarkSelectedItemChanged. Parents are bold, and outline entries marked open start
        /// expanded.
        /// </summary>
        private static void BuildBookmarkTree(Bookmark item, ItemCollection nodes)
        {
            for (int i = 0; item.IsValid(); item = item.GetNext(), i++)
            {
                TreeViewItem newNode = new TreeViewItem();
                newNode.Header = item.GetTitle();

                ToolTipService.SetToolTip(newNode, newNode.Header);
                nodes.Add(newNode);
                newNode.Tag = item;

                if (item.IsOpen())
                {
                    newNode.IsExpanded = true;
                }

                if (item.HasChildren())
                {
                    newNode.FontWeight = FontWeights.Bold;

                    BuildBookmarkTree(item.GetFirstChild(), newNode.Items);
                }
                else
                {
                    newNode.FontWeight = FontWeights.Normal;
                }
            }
        }

        /// <summary>
        /// Runs a bookmark action. URI actions are handled here: a bare email address gets a
        /// mailto: prefix, and only absolute http, https or mailto URIs are opened with
        /// Process.Start; anything else is ignored. All other action types are passed to the
        /// viewer.
        /// </summary>
        private void ExecuteAction(ActionParameter actionParam, PDFViewWPF pdfView)
        {
            pdftron.PDF.Action action = actionParam.GetAction();
            if (action != null)
            {
                if (action.GetType() == pdftron.PDF.Action.Type.e_URI)
                {
                    Obj o = action.GetSDFObj();
                    o = o.FindObj("URI");
                    if (o != null)
                    {
                        string uri = o.GetAsPDFText();
                        if (uri != null)
                        {
                            // Matches strings shaped like a bare email address: a local part, @,
                            // then a dotted domain ending in two to four letters or a bracketed
                            // numeric address.
                            Regex Rex = new Regex(@"^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$");
                            if (Rex.IsMatch(uri))
                            {
                                if (!uri.StartsWith("mailto:"))
                                {
                                    uri = uri.Insert(0, "mailto:");
                                }
                            }

                            // The scheme check runs after the prefix is added, so an email address
                            // passes as mailto while other schemes, such as file, are dropped.
                            if (Uri.TryCreate(uri, UriKind.Absolute, out var target) &&
                                (target.Scheme == Uri.UriSchemeHttp || target.Scheme == Uri.UriSchemeHttps || target.Scheme == Uri.UriSchemeMailto))
                            {
                                Process.Start(uri);
                            }
                            return;
                        }
                    }
                }
                else
                {
                    pdfView.ExecuteAction(actionParam);
                }
            }
        }

        /// <summary>
        /// The list of modes the document can be viewed as 
        /// </summary>
        internal enum ViewMode
        {
            /// <summary>
            /// No document is open, or the last open failed.
            /// </summary>
            None,
            Pdf,
            Image,
            /// <summary>
            /// Set when the password given to ShowPdf is rejected; the document has already been
            /// closed.
            /// </summary>
            DecryptionFailed,
            /// <summary>
            /// Set when no RequestPassword handler answered; the document stays open awaiting
            /// ShowPdf.
            /// </summary>
            RequestPassword,
        }

        #region Public Properties
        private Window CurrentWindow { get; set; }
        /// <summary>
        /// Created in the constructor as a PdfViewControl and used for all view operations.
        /// </summary>
        public PDFViewWPF CurrentView { get; set; }

        /// <summary>
        /// Read-only view of the mode, for callers deciding how to react after OpenPdf returns
        /// false.
        /// </summary>
        internal ViewMode CurrentViewMode { get { return _currentViewMode; } }
        public bool IsNaviOpen { get; set; }
        /// <summary>
        /// Reads and writes the width of grid column 0, the navigation column. The getter returns
        /// the raw GridLength.Value, which is not a pixel width when the column uses star or auto
        /// sizing.
        /// </summary>
        public double NaviWidth
        {
            get { return DocViewerGrid.ColumnDefinitions[0].Width.Value; }
            set { DocViewerGrid.ColumnDefinitions[0].Width = new GridLength(value); }

        }

        public double ZoomLevel
        {
            get => CurrentView.GetZoom();
            set => CurrentView.SetZoom(value);
        }

        public string SafeDocName { get; set; }
        public ToolManager ToolManager { get; private set; }

        /// <summary>
        /// Stored locally and forwarded to the PdfViewControl when CurrentView is one; otherwise
        /// only the stored value changes.
        /// </summary>
        public double ZoomFactorMin
        {
            get => _zoomFactorMin;
            set
            {
                _zoomFactorMin = value;
                var control = CurrentView as PdfViewControl;
                if (control == null)
                {
                    return;
                }

                control.ZoomFactorMin = value;
            }
        }
        public double ZoomFactorMax
        {
            get => _zoomFactorMax;
            set
            {
                _zoomFactorMax = value;
                var control = CurrentView as PdfViewControl;
                if (control == null)
                {
                    return;
                }

                control.ZoomFactorMax = value;
            }
        }

        /// <summary>
        /// Backed by the dependency property so it can be bound. It must be set on the UI thread,
        /// which is why the TIFF task goes through the Dispatcher.
        /// </summary>
        public bool IsDocumentManipulationAllowed
        {
            get { return (bool)GetValue(IsDocumentManipulationAllowedProperty); }
            set { SetValue(IsDocumentManipulationAllowedProperty, value); }
        }
        #endregion


        /// <summary>
        /// Raised synchronously by CloseFile. Setting Cancel in a handler skips the save, but the
        /// document is still closed.
        /// </summary>
        public event EventHandler<SaveModifiedDocumentEventArgs> SaveModifiedDocument;
        public event PDFViewWPF.CurrentPageNumberChangedHandler CurrentPageNumberChanged;

        public event PDFViewWPF.OnSetdocHandler SetDoc;

        /// <summary>
        /// Handlers set Handled and either a Password or Cancel; OpenPdf reads these values after
        /// the event returns.
        /// </summary>
        public event EventHandler<PasswordEventArgs> RequestPassword;

        public event EventHandler DocumentLoaded;

        public event PropertyChangedEventHandler BookmarksChanged;

        public event EventHandler<ReceiptStampEventArgs> ReceiptStampChanged;

        #region Event Raisors

        /// <summary>
        /// Raised after each bookmark rebuild so bound views can refresh.
        /// </summary>
        protected virtual void OnBookmarksChanged()
        {
            BookmarksChanged?.Invoke(this, new PropertyChangedEventArgs("BookMarkTree.Items"));
        }

        /// <summary>
        /// These raisers return their args so callers can read values that synchronous handlers
        /// set.
        /// </summary>
        protected virtual ReceiptStampEventArgs OnReceiptStampChanged(bool stampExists)
        {
            var eventArgs = new ReceiptStampEventArgs(stampExists, _currentFileName);
            ReceiptStampChanged?.Invoke(this, eventArgs);
            return eventArgs;
        }

        protected virtual SaveModifiedDocumentEventArgs OnSaveModifiedDocument()
        {
            var eventArgs = new SaveModifiedDocumentEventArgs(_currentFileName);
            SaveModifiedDocument?.Invoke(this, eventArgs);
            return eventArgs;
        }

        protected virtual PasswordEventArgs OnRequestPassword(string fileName)
        {
            var eventArgs = new PasswordEventArgs(fileName);
            RequestPassword?.Invoke(this, eventArgs);
            return eventArgs;
        }

        /// <summary>
        /// Raised directly by ShowPdf, or from the TIFF frame task through the Dispatcher.
        /// </summary>
        protected virtual void OnDocumentLoaded()
        {
            DocumentLoaded?.Invoke(this, new System.EventArgs());
        }
        #endregion

        #region BookMarkTree

        /// <summary>
        /// Runs the selected bookmark's action with the document locked. NewValue is null when the
        /// tree is cleared, and that case is ignored. The Tag cast relies on BuildBookmarkTree
        /// having stored a Bookmark there.
        /// </summary>
        private void BookmarkSelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            if (e.NewValue is null)
            {
                return;
            }
            _pdfDoc.Lock();
            var selectedItem = (TreeViewItem)e.NewValue;
            var action = ((Bookmark)selectedItem.Tag).GetAction();
            // An invalid action runs nothing, and the item is not scrolled into view.
            if (action.IsValid())
            {
                var actionParam = new ActionParameter(action);
                ExecuteAction(actionParam, CurrentView);
                selectedItem.BringIntoView();
            }
            _pdfDoc.Unlock();
        }

        #endregion

        
    }
}
