/*
 * Wraps the PDFNet WPF viewer as a bindable control: dependency properties for the document path,
 * XFDF, receipt date, context menu and page view mode forward their values to the viewer or its
 * ToolManager. The static constructor registers the properties and initializes PDFNet before any
 * instance exists. Setting Document runs OpenPdf, which skips reloading when the same file is
 * unchanged, and otherwise falls back to wrapping an image file in a one-page PDF. Wheel, arrow
 * key, touch and stylus overrides add Ctrl+wheel zoom, page flipping in non-continuous
 * presentation modes and suppression of horizontal touch gestures.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.IO;
using System.Runtime.ExceptionServices;
using pdftron;
using pdftron.PDF;
using pdftron.PDF.Tools;
using pdftron.Common;
using System.ComponentModel;
using pdftron.PDF.WindowsMedia;
using System.Windows.Media;
using pdftron.SDF;

namespace Selvolio.Shared.View.Controls
{
	//This is the PdfTron PDFViewer as Usercontrol including WPF dependency properties
	internal class PdfViewControl : PDFViewWPF, INotifyPropertyChanged
	{
		#region fields
		private bool _isControlDown = false;
		private bool _isShiftDown = false;
		private bool _isAltDown = false;
		/// <summary>
		/// Set by GetModifierKeyStates at the start of each wheel and key event, so these flags
		/// reflect the keyboard only as of the last such event.
		/// </summary>
		private bool _isModifierKeyDown = false;
		private bool _isContinuousMode = false;
		/// <summary>
		/// Incremented by each constructor call and never decremented here.
		/// </summary>
		private static int _instanceCounter = 0;

		public static readonly DependencyProperty DocumentProperty;
		public static readonly DependencyProperty SuppressContextMenuProperty;
		public static readonly DependencyProperty ContextMenuTypeProperty;
		public static readonly DependencyProperty XFDFProperty;
		public static readonly DependencyProperty ReceiptDateProperty;
		public static readonly DependencyProperty PageViewModeProperty;

		public event PropertyChangedEventHandler PropertyChanged;

		static PdfViewControl()
		{
			DocumentProperty = DependencyProperty.Register("Document", typeof(string), typeof(PdfViewControl), new PropertyMetadata(string.Empty, OnDocumentChanged));
			SuppressContextMenuProperty = DependencyProperty.Register("SuppressContextMenu", typeof(bool), typeof(PdfViewControl), new PropertyMetadata(false, OnSuppressContextMenuChanged));
			ContextMenuTypeProperty = DependencyProperty.Register("ContextMenuType", typeof(ToolManager.MenuType), typeof(PdfViewControl), new PropertyMetadata(ToolManager.MenuType.Default, OnContextMenuTypePropertyChanged));
			XFDFProperty = DependencyProperty.Register("XFDF", typeof(string), typeof(PdfViewControl), new PropertyMetadata(string.Empty, OnXFDFPropertyChanged));
			ReceiptDateProperty = DependencyProperty.Register("ReceiptDate", typeof(string), typeof(PdfViewControl), new PropertyMetadata(string.Empty, OnReceiptDatePropertyChanged));
			PageViewModeProperty = DependencyProperty.Register("PageViewMode", typeof(PageViewMode), typeof(PdfViewControl), new PropertyMetadata(PageViewMode.FitPage, OnPageViewModeChanged));

			// PDFNet is initialized here, once per type, before the first instance creates its
			// ToolManager.
			LicenseControls();
		}

		public PdfViewControl()
		{
			_instanceCounter++;
			// Manager must exist before the property callbacks and events below can forward to it.
			InitializeData();
			InitializeControls();
			InitializeEvents();
		}
		#endregion

		#region Properties
		private string _currentDocumentPath = string.Empty;
		private DateTime _currentDocumentModificationDate = DateTime.MinValue;

		public string Document
		{
			get { return GetValue(DocumentProperty) as string; }
			set { SetValue(DocumentProperty, value); }
		}

		private static void OnDocumentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			PdfViewControl control = d as PdfViewControl;
			if (control == null)
				return;

			string path = e.NewValue as string;
			if (string.IsNullOrEmpty(path))
				return;

			// Computed before OpenPdf, because OpenPdf overwrites _currentDocumentPath; afterwards
			// the comparison would always match.
			bool pathChanged = !path.Equals(control._currentDocumentPath, StringComparison.OrdinalIgnoreCase);
			// Setting the same path again still calls OpenPdf, which reloads only if the file's
			// write time has changed.
			control.OpenPdf(path);

			if (pathChanged)
				control.OnPropertyChanged("Document");
		}

		public bool SuppressContextMenu
		{
			get { return (bool)GetValue(SuppressContextMenuProperty); }
			set { SetValue(SuppressContextMenuProperty, value); }
		}

		private static void OnSuppressContextMenuChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			PdfViewControl control = d as PdfViewControl;
			// Manager is created in the constructor, so this guard only matters if a callback runs
			// before construction finishes.
			if (control == null || control.Manager == null)
				return;

			control.Manager.SuppressContextMenu = (bool)e.NewValue;
		}

		public ToolManager.MenuType ContextMenuType
		{
			get { return (ToolManager.MenuType)GetValue(ContextMenuTypeProperty); }
			set { SetValue(ContextMenuTypeProperty, value); }
		}

		private static void OnContextMenuTypePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			PdfViewControl control = d as PdfViewControl;
			if (control == null || control.Manager == null)
				return;

			control.Manager.ContextMenuType = (ToolManager.MenuType)e.NewValue;
		}

		public string XFDF
		{
			get { return GetValue(XFDFProperty) as string; }
			set { SetValue(XFDFProperty, value); }
		}

		private static void OnXFDFPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			PdfViewControl control = d as PdfViewControl;
			if (control == null || control.Manager == null)
				return;

			control.Manager.XFDF = (string)e.NewValue;
			control.OnPropertyChanged("XFDF");
		}

		public string ReceiptDate
		{
			get { return GetValue(ReceiptDateProperty) as string; }
			set { SetValue(ReceiptDateProperty, value); }
		}

		private static void OnReceiptDatePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			PdfViewControl control = d as PdfViewControl;
			if (control == null || control.Manager == null)
				return;

			control.Manager.ReceiptDate = (string)e.NewValue;
			control.OnPropertyChanged("ReceiptDate");
		}

		public PageViewMode PageViewMode
		{
			get { return (PageViewMode)GetValue(PageViewModeProperty); }
			set { SetValue(PageViewModeProperty, value); }
		}

		private static void OnPageViewModeChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
		{
			PdfViewControl control = d as PdfViewControl;
			PageViewMode pageViewMode = (PageViewMode)e.NewValue;
			if (control == null)
				return;

			control.SetPageViewMode(pageViewMode);
		}

		public ToolManager Manager { get; private set; }
		public double ZoomFactorMin { get; set; }
		public double ZoomFactorMax { get; set; }
		#endregion

		#region Methoden

		private static void LicenseControls()
		{
			PDFNet.Initialize("YOUR_PDFNET_LICENSE_KEY");
		}

		private void InitializeData()
		{
			Manager = new ToolManager(this);
			// Zoom limits used by ZoomIn and ZoomOut for Ctrl+wheel zooming.
			ZoomFactorMin = 0.01d;
			ZoomFactorMax = 64.0d;
		}

		private void InitializeControls()
		{
			IsManipulationEnabled = true;
			UseLayoutRounding = true;

			SetAntiAliasing(true);
			SetBackgroundColor(Colors.White);
			SetImageSmoothing(true);
			SetPathHinting(true);
			SetThinLineAdjustment(true, true);
			SetPageBorderVisibility(true);
			SetPagePresentationMode(PagePresentationMode.SinglePageContinuous);
			SetPageViewMode(PageViewMode.FitPage);
			SetProgressiveRendering(true);
			SetProgressiveRenderingInterval(1000);
			SetUrlExtraction(false);
		}

		private void InitializeEvents()
		{
			// After a document is set and whenever the zoom changes, the current zoom is reapplied
			// and a "Zoom" change is raised for bindings.
			OnSetDoc += (viewer) =>
			{
				SetZoomValue(viewer.GetZoom());
			};

			CurrentZoomChanged += (viewer) =>
			{
				SetZoomValue(viewer.GetZoom());
			};
		}

		protected override void OnPreviewMouseWheel(MouseWheelEventArgs e)
		{
			base.OnPreviewMouseWheel(e);

			// Refreshes the Ctrl flag and the continuous-mode flag tested just below.
			GetModifierKeyStates();

			if (_isControlDown)
			{
				if (e.Delta > 0)
				{
					// Zooms around the mouse position; the event is marked handled so the wheel
					// does not also scroll.
					ZoomIn(e.GetPosition(this));
					e.Handled = true;
				}
				else if (e.Delta < 0)
				{
					ZoomOut(e.GetPosition(this));
					e.Handled = true;
				};
			}
			else if (!_isContinuousMode)
			{
				// In single-page modes the wheel flips pages only once the viewer cannot scroll
				// further in that direction.
				if (e.Delta > 0 && !CanViewerScrollUp())
				{
					if (GetCurrentPage() > 1)
					{
						GotoPreviousPage();
						// Scrolling to the canvas height shows the previous page from its bottom,
						// so upward scrolling continues smoothly.
						SetVScrollPos(GetCanvasHeight());
						e.Handled = true;
					};
				}
				else if (e.Delta < 0 && !CanViewerScrollDown())
				{
					if (GetCurrentPage() < GetPageCount())
					{
						GotoNextPage();
						e.Handled = true;
					};
				};
			};
		}

		protected override void OnPreviewKeyDown(KeyEventArgs e)
		{
			base.OnPreviewKeyDown(e);

			GetModifierKeyStates();

			// Continuous modes already scroll across pages, so arrow keys are left to the base
			// viewer there.
			if (!_isContinuousMode)
			{
				switch (e.Key)
				{
					case Key.Up:
						if (!CanViewerScrollUp())
						{
							if (GetCurrentPage() > 1)
							{
								GotoPreviousPage();
								SetVScrollPos(GetCanvasHeight());
								e.Handled = true;
							};
						};
						break;
					case Key.Down:
						if (!CanViewerScrollDown())
						{
							if (GetCurrentPage() < GetPageCount())
							{
								GotoNextPage();
								e.Handled = true;
							};
						};
						break;
				};
			};
		}

		private void ZoomIn(System.Windows.Point point)
		{
			double oldZoom = GetZoom();
			// Each step multiplies by 1.25, capped at ZoomFactorMax: 1.0 becomes 1.25 and 60
			// becomes 64; at 64 the change is 0, so SetZoom is skipped.
			double zoom = Math.Min(ZoomFactorMax, oldZoom * 1.25d);
			if (Math.Abs(zoom - oldZoom) > 0.01d)
				SetZoom((int)point.X - 5, (int)point.Y - 5, zoom, true);
		}

		private void ZoomOut(System.Windows.Point point)
		{
			double oldZoom = GetZoom();
			// Each step divides by 1.25, floored at ZoomFactorMin: 1.0 becomes 0.8, while 0.01
			// stays 0.01 and the call is skipped.
			double zoom = Math.Max(ZoomFactorMin, oldZoom / 1.25d);
			if (Math.Abs(zoom - oldZoom) > 0.01d)
				SetZoom((int)point.X, (int)point.Y, zoom, true);
		}

		protected override void OnManipulationDelta(ManipulationDeltaEventArgs e)
		{
			// Gestures moving more horizontally than vertically are swallowed, so only vertical
			// pans and zero-translation pinches reach the viewer.
			if (Math.Abs(e.DeltaManipulation.Translation.X) > Math.Abs(e.DeltaManipulation.Translation.Y))
				e.Handled = true;
			else
				base.OnManipulationDelta(e);
		}

		protected override void OnManipulationCompleted(ManipulationCompletedEventArgs e)
		{
			if (Math.Abs(e.TotalManipulation.Translation.X) > Math.Abs(e.TotalManipulation.Translation.Y))
				e.Handled = true;
			else
				base.OnManipulationCompleted(e);
		}

		protected override void OnStylusDown(StylusDownEventArgs e)
		{
			base.OnStylusDown(e);
			// Capturing the stylus makes OnStylusUp arrive here even if the pen is lifted outside
			// the control.
			e.StylusDevice.Capture(this);
		}

		protected override void OnStylusUp(StylusEventArgs e)
		{
			// Stylus-up events without this control's capture are ignored, so capture is released
			// only after a matching OnStylusDown.
			if (!Equals(e.StylusDevice.Captured, this))
				return;
			base.OnStylusUp(e);
			this.ReleaseStylusCapture();
		}

		protected void OnPropertyChanged(string propertyName)
		{
			if (PropertyChanged != null)
				PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
		}

		private void SetZoomValue(double zoom)
		{
			SetZoom(zoom);
			OnPropertyChanged("Zoom");
		}

		protected void GetModifierKeyStates()
		{
			_isControlDown = (Keyboard.Modifiers & ModifierKeys.Control) == ModifierKeys.Control;
			_isShiftDown = (Keyboard.Modifiers & ModifierKeys.Shift) == ModifierKeys.Shift;
			_isAltDown = (Keyboard.Modifiers & ModifierKeys.Alt) == ModifierKeys.Alt;
			_isModifierKeyDown = _isControlDown || _isShiftDown || _isAltDown;

			PagePresentationMode viewMode = GetPagePresentationMode();
			_isContinuousMode = viewMode == PagePresentationMode.SinglePageContinuous || viewMode == PagePresentationMode.FacingContinuous || viewMode == PagePresentationMode.FacingContinuousCover;
		}

		private void TryCloseAllNotes()
		{
			try
			{
				if (Manager == null)
					return;

				Manager.CloseAllNotes();
			}
			catch
			{
				//Das sollte nie ein fehler wergen, aber wir müssen verhindern das die Schließenabfrage immer kommt
			}
		}

		public bool OpenPdf(string filePath)
		{
			TryCloseAllNotes();

			// Same path (case-insensitive), a loaded document and an unchanged last write time
			// mean the current document is kept and reported as opened.
			if (filePath.Equals(_currentDocumentPath, StringComparison.OrdinalIgnoreCase))
			{
				if (GetDoc() != null && System.IO.File.Exists(filePath))
				{
					FileInfo fileInfo = new FileInfo(filePath);
					if (fileInfo.LastWriteTimeUtc.Equals(_currentDocumentModificationDate))
						return true;
				};
			};

			//Um Dateien mit gleichem Pfad zu erkennen, müssen wir die Datei neu laden, wenn der Dateiname gleich aber die Datei verändert wurde
			_currentDocumentModificationDate = DateTime.MinValue;
			// Cleared before loading, so after a failed open the next call with any path reloads
			// instead of matching stale state.
			_currentDocumentPath = string.Empty;

			PDFDoc currentDoc = GetDoc();
			if (currentDoc != null)
			{
				Console.WriteLine(string.Format("PDFViewControl.OpenPdf: CloseDoc ({0})", currentDoc.GetFileName()));
				CloseDoc();
			}

			PDFDoc doc = TryGetPdfDocument(filePath);
			if (doc == null)
				return false;

			// The SinglePage switch stays in effect for documents opened later;
			// GetModifierKeyStates then sees a non-continuous mode.
			if (doc.GetPageCount() > 2000)//Ab etwa 2000 seiten wird bei Vollbildmodus die Darstellung teilweise unterdrückt, daher nutzen wir hier einen dedizierteren Modus
				SetPagePresentationMode(PagePresentationMode.SinglePage);

			SetDoc(doc);
			// Reapplies the bound PageViewMode to the new document.
			SetPageViewMode(PageViewMode);
			Update();

			// The write time is read after loading, so a later change to the file forces OpenPdf
			// to reload it.
			_currentDocumentModificationDate = new FileInfo(filePath).LastWriteTimeUtc;
			_currentDocumentPath = filePath;

			return true;
		}

		/// <summary>
		/// On .NET Framework this attribute lets the catch blocks below also catch corrupted-state
		/// exceptions such as access violations raised while parsing a file.
		/// </summary>
		[HandleProcessCorruptedStateExceptions]
		private PDFDoc TryGetPdfDocument(string filePath)
		{
			try
			{
				PDFDoc doc;
				try
				{
					doc = new PDFDoc(filePath);
				}
				catch (Exception)
				{
					// Files that PDFNet cannot open as PDF are tried as images; if that fails too,
					// the original PDF exception is rethrown and turned into null below.
					doc = OpenImage(filePath);
					if (doc == null)
						throw;
				}
				// Documents whose security handler cannot be initialized, for example encrypted
				// ones, yield null just like unreadable files.
				if (doc.InitSecurityHandler())
					return doc;

				return null;
			}
			catch (PDFNetException)
			{
				//Nichts tun? Datei konnte nicht gelesen oder verarbeitet werden.
				return null;
			}
			catch (Exception)
			{
				//Nichts tun? Datei konnte nicht gelesen oder verarbeitet werden.
				return null;
			}

		}

		public PDFDoc OpenImage(string filePath)
		{
			try
			{
				// Builds a one-page PDF whose page is the image scaled so its longer side fits 792
				// or its width fits 612 points.
				PDFDoc doc = new PDFDoc();
				ElementBuilder p = new ElementBuilder();
				ElementWriter w = new ElementWriter();

				Page page = doc.PageCreate();
				w.Begin(page);
				Image img = Image.Create((SDFDoc)doc, filePath);
				pdftron.PDF.Rect srcRect = new pdftron.PDF.Rect(0.0, 0.0, (double)img.GetImageWidth(), (double)img.GetImageHeight());
				pdftron.PDF.Rect dstRect = new pdftron.PDF.Rect();
				double multiplier;
				// A portrait 1200x1600 image gives multiplier 1600/792 ≈ 2.02 and a 594x792 page;
				// a landscape 1600x1200 image gives 1600/612 ≈ 2.61 and a 612x459 page; a square
				// image takes the width branch and gives 612x612.
				if (((srcRect.Height()) / (srcRect.Width())) > 1)
				{
					multiplier = srcRect.Height() / 792.0;
				}
				else
				{
					multiplier = srcRect.Width() / 612.0;
				}
				dstRect.x2 = (srcRect.x2 / multiplier);
				dstRect.y2 = (srcRect.y2 / multiplier);

				page.SetCropBox(dstRect);
				page.SetMediaBox(dstRect);

				int width = (int)(dstRect.Width());   //page width
				int height = (int)(dstRect.Height());  //page height

				// The matrix scales the image's unit square to the page's width and height, placed
				// at the origin.
				Element e = p.CreateImage(img, new Matrix2D(width, 0, 0, height, 0, 0));
				w.WritePlacedElement(e);
				w.End();
				doc.PagePushBack(page);

				return doc;
			}
			catch (Exception)
			{
				return null;
			}
		}
		#endregion
	}
}
