/*
 * Uses the PDFNet SDK to turn HTML, given as a file or URL or as a markup string, into PDF/A level
 * 1B output, to load PDFs and images into PDFDoc objects, and to test a document for encryption or
 * a declared PDF/A level. PDFTronHelperInternal's static constructor initializes PDFNet once,
 * before any of its methods runs. The public PDFTronHelper forwards to it after its own static
 * constructor has called AssemblyResolver.Init. Documents cross the public surface as plain object
 * references: CreatePDFDocObject hands one out, the Is* and Init* methods accept it, and
 * ClosePDFDoc disposes it. Every conversion goes through CreateEmptyDocument, CreateConverter and
 * one of the ConvertAndSave overloads.
 */
using System;
using pdftron;
using pdftron.Common;
using pdftron.PDF;
using pdftron.PDF.PDFA;
using System.IO;
using pdftron.SDF;
using Selvolio.Common.AssemblyResolveHelper;
using SELVOLIO.SA.Core;

namespace SELVOLIO.SA.Central.Data.PDF {
	internal class PDFTronHelperInternal {

		// the use of producation license key is required for the product suite
		const string LICKEY = "YOUR_PDFNET_LICENSE_KEY";

		/// <summary>
		/// Runs once, on first use of the class. It licenses PDFNet with LICKEY, selects the
		/// LittleCMS colour engine and sends PDFNet's temporary files to the system temp folder,
		/// all before any method below can run.
		/// </summary>
		static PDFTronHelperInternal ()
		{
			PDFNet.Initialize ( LICKEY );
			PDFNet.SetColorManagement ( PDFNet.CMSType.e_lcms );
			PDFNet.SetTempPath ( Path.GetTempPath () );
		}

		/// <summary>
		/// Returns true once the file is written. A failed conversion throws from ConvertAndSave
		/// rather than returning false, and the using blocks dispose the document and the converter
		/// either way.
		/// </summary>
		public static bool HtmlFileToPDFFile ( string htmlFile, string outputFile )
		{
			bool res = false;

			using ( PDFDoc doc = CreateEmptyDocument () ) {
				using ( HTML2PDF converter = CreateConverter () ) {
					converter.InsertFromURL ( htmlFile );
					ConvertAndSave ( converter, doc, true, outputFile ); // save as PDF/A file
					res = true;
				}
			}
			return res;
		}

		/// <summary>
		/// Follows the same flow as HtmlFileToPDFFile, but the bytes overload of ConvertAndSave
		/// returns the PDF/A data instead of writing a file.
		/// </summary>
		public static byte [] HtmlFileToPDFBytes ( string htmlFile )
		{
			byte [] res = null;

			using ( PDFDoc doc = CreateEmptyDocument () ) {
				using ( HTML2PDF converter = CreateConverter () ) {
					converter.InsertFromURL ( htmlFile );
					res = ConvertAndSave ( converter, doc, true ); // save as PDF/A file
				}
			}

			return res;
		}

		/// <summary>
		/// The markup string is converted with the CreateSettings options, unlike the URL paths,
		/// which use the converter defaults. The settings object is disposed together with the
		/// converter and the document.
		/// </summary>
		public static bool HtmlTextToPDFFile ( string htmlText, string outputFile )
		{
			bool res = false;

			using ( PDFDoc doc = CreateEmptyDocument () ) {
				using ( HTML2PDF converter = CreateConverter () ) {
					using ( HTML2PDF.WebPageSettings settings = CreateSettings () ) {
						converter.InsertFromHtmlString ( htmlText, settings );
						ConvertAndSave ( converter, doc, true, outputFile ); // save as PDF/A file
						res = true;
					}
				}
			}
			return res;
		}

		/// <summary>
		/// CreatePDFDocObject yields null for anything it cannot load, so an unreadable file
		/// reports false instead of throwing. The finally block releases whatever was opened.
		/// </summary>
		public static bool IsEncrypted ( string pdfFile )
		{
			bool res = false;
			object pdfDocObj = null;

			try {
				pdfDocObj = CreatePDFDocObject ( pdfFile );
				res = IsEncrypted ( pdfDocObj );
			}
			finally {
				ClosePDFDoc ( pdfDocObj );
			}
			return res;
		}

		/// <summary>
		/// Any object is accepted; null or a value that is not a PDFDoc gives false.
		/// </summary>
		public static bool IsEncrypted ( object pdfDocObject )
		{
			PDFDoc pdfDoc = pdfDocObject as PDFDoc;
			return pdfDoc?.IsEncrypted () ?? false;
		}

		/// <summary>
		/// Every exception raised while opening or checking is swallowed, so false covers both an
		/// undeclared level and an unreadable file.
		/// </summary>
		public static bool IsPDF_A ( string pdfFile, string password )
		{
			bool res = false;
			object pdfDocObj = null;

			try {
				pdfDocObj = CreatePDFDocObject ( pdfFile );
				res = IsPDF_A ( pdfDocObj );
			}
			catch ( PDFNetException ) {
			}
			catch ( Exception ) {
			}
			finally {
				ClosePDFDoc ( pdfDocObj );
			}

			return res;
		}

		public static bool IsPDF_A ( object pdfDocObject )
		{
			PDFDoc pdfDoc = pdfDocObject as PDFDoc;
			PDFACompliance.Conformance conformance = PDFACompliance.Conformance.e_NoConformance;

			try {
				if ( pdfDoc != null ) {
					conformance = PDFACompliance.GetDeclaredConformance ( pdfDoc );
				}
			}
			catch ( PDFNetException ) {
			}
			catch ( Exception ) {
			}

			// Only declared levels ordered from e_Level1A through e_Level2U count as PDF/A. The
			// initial e_NoConformance remains when the document is null or the query throws.
			return ( conformance >= PDFACompliance.Conformance.e_Level1A && conformance <= PDFACompliance.Conformance.e_Level2U );
		}
		#region PDFDoc

		/// <summary>
		/// Null or a value that is not a PDFDoc is ignored, so finally blocks may call this before
		/// any document was created.
		/// </summary>
		public static void ClosePDFDoc ( object pdfDocObject )
		{
			PDFDoc pdfDoc = pdfDocObject as PDFDoc;
			if ( pdfDoc != null )
				pdfDoc.Dispose ();
		}

		/// <summary>
		/// Picks a loader by extension, compared case-insensitively, so "Scan.TIFF" takes the TIFF
		/// path. Common raster formats take the single-image path, and everything else, .pdf
		/// included, is opened directly as a PDF. Exceptions are swallowed and null is returned, so
		/// callers must check the result; they own a non-null result and release it with
		/// ClosePDFDoc.
		/// </summary>
		public static object CreatePDFDocObject ( string file )
		{
			object res = null;
			string ext_file = SELVOLIO.SA.Core.Util.ExtractExtension ( file );
			try {
				switch ( ext_file.ToLower () ) {
					case ".tif":
					case ".tiff":
						res = CreatePDFDocObject_ImageTIFF ( file );
						break;
					case ".jpg":
					case ".jpeg":
					case ".png":
					case ".bmp":
					case ".gif":
					case ".exif":
						res = CreatePDFDocObject_Image ( file );
						break;
					case ".pdf":
					default:
						res = new PDFDoc ( file );
						break;
				}
			}
			catch { }
			return res;
		}

		/// <summary>
		/// Converts the file with default web page settings and saves a copy to
		/// Util.RemoveExtension(file) plus ".pdf". It then returns the in-memory document; a false
		/// conversion result or any exception gives null.
		/// </summary>
		private static object CreatePDFDocObject_Html ( string file )
		{
			PDFDoc doc = null;

			// Create PDFDoc object. This is the central class that all other classes in the
			// PDFTron SDK depend on.
			PDFDoc htmlDoc = new PDFDoc ();
			// The settings parameter is optional and can be used to specify conversion parameters.
			HTML2PDF.WebPageSettings settings = new HTML2PDF.WebPageSettings ();

			try {
				if ( HTML2PDF.Convert ( htmlDoc, file, settings ) ) {
					htmlDoc.Save ( SELVOLIO.SA.Core.Util.RemoveExtension ( file ) + ".pdf", SDFDoc.SaveOptions.e_remove_unused );
					doc = htmlDoc;
				}
				return doc;
			}
			catch {
				return null;
			}
		}

		/// <summary>
		/// Places the image on a single page sized to fit it
		/// </summary>
		/// <param name="file"></param>
		/// <returns></returns>
		private static object CreatePDFDocObject_Image ( string file )
		{
			try {
				// Create PDFDoc object. This is the central class that all other classes in the
				// PDFTron SDK depend on.
				PDFDoc imgDoc = new PDFDoc ();

				ElementBuilder builder = new ElementBuilder ();
				ElementWriter writer = new ElementWriter ();

				/* Add a bitmap image to a PDF.*/
				# region IMAGES
				ObjSet objs1 = new ObjSet ();
				// A name object passed to Image.Create as its encoder argument.
				Obj filter1 = objs1.CreateName ( "JBIG2" );
				System.Drawing.Image image1 = new System.Drawing.Bitmap ( file );

				System.Drawing.Image [] theImage = new System.Drawing.Image [] { image1 };
				Page page5 = imgDoc.PageCreate ();

				writer.Begin ( page5 );

				// If the image is too big, there can be rendering issues with PDF viewers
				pdftron.PDF.Image img = pdftron.PDF.Image.Create ( imgDoc, theImage[0] as System.Drawing.Bitmap, filter1 );

				pdftron.PDF.Rect pdf_image_dimensions = new pdftron.PDF.Rect ( 0.0, 0.0, img.GetImageWidth (), img.GetImageHeight () );
				pdftron.PDF.Rect page_dimensions = new pdftron.PDF.Rect ();
				// The scaling maps a portrait image's height to 792 and any other image's width to
				// 612. For example, 1224x1584 has a ratio of about 1.29, so the factor is 1584/792
				// = 2 and the page is 612x792. For 2000x1000 the factor is 2000/612 ≈ 3.27 and the
				// page is 612x306. A square image has a ratio of exactly 1 and takes the width
				// branch. A 1000x1100 image gets a factor of about 1.39 and a page about 720 wide.
				double sliceFactor = ( pdf_image_dimensions.Height () / pdf_image_dimensions.Width () ) > 1 ? pdf_image_dimensions.Height () / 792.0 : pdf_image_dimensions.Width () / 612.0;
				page_dimensions.x2 = ( pdf_image_dimensions.x2 / sliceFactor );
				page_dimensions.y2 = ( pdf_image_dimensions.y2 / sliceFactor );

				// Crop and media boxes share the scaled rectangle, so the visible page is exactly
				// the image area.
				page5.SetCropBox ( page_dimensions );
				page5.SetMediaBox ( page_dimensions );

				// These are truncated to whole units for the placement matrix, so the image can
				// fall up to one unit short of the page edge.
				Int32 width = ( int ) page_dimensions.Width ();
				Int32 height = (int ) page_dimensions.Height ();

				int x = 0;
				int y = 0;

				// PDF draws an image into a unit square. This matrix stretches it to width by
				// height, with its lower-left corner at the page origin.
				pdftron.PDF.Element element = builder.CreateImage ( img, new pdftron.Common.Matrix2D ( width, 0, 0, height, x, y ) );
				writer.WritePlacedElement ( element );

				writer.End ();

				imgDoc.PagePushBack ( page5 );
				#endregion
				return imgDoc;
			}
			catch {
				return null;
			}
		}

		/// <summary>
		/// Places each TIFF page on its own page sized to fit it
		/// </summary>
		/// <param name="file"></param>
		/// <returns></returns>
		private static object CreatePDFDocObject_ImageTIFF ( string file )
		{
			try {
				// Create PDFDoc object. This is the central class that all other classes in the
				// PDFTron SDK depend on.
				PDFDoc imgDoc = new PDFDoc ();

				ElementBuilder builder = new ElementBuilder ();
				ElementWriter writer = new ElementWriter ();

				/* Add a bitmap image to a PDF. Multi-page TIFF is also supported.*/
				#region IMAGES
				ObjSet objs1 = new ObjSet ();
				Obj filter1 = objs1.CreateName ( "JBIG2" );
				// save down the tiff and use system drawing to pass in the stream.
				using ( System.Drawing.Bitmap an_image = new System.Drawing.Bitmap ( file ) ) {
					// parse out the pages
					int CountOfTiffPages = an_image.GetFrameCount ( System.Drawing.Imaging.FrameDimension.Page );
					System.Drawing.Image [] theImage = new System.Drawing.Bitmap [CountOfTiffPages];

					// Adds one PDF page per TIFF frame.
					for ( int i = 0; i < CountOfTiffPages; i++ ) {
						// Makes frame i the active frame of an_image before the copy below is
						// taken from it.
						an_image.SelectActiveFrame ( System.Drawing.Imaging.FrameDimension.Page , i );
						// save the tiff out as a stream
						using ( MemoryStream tempStream = new MemoryStream () ) {
							// A copy holds the active frame only: Mono's libgdiplus saves every frame of a
							// multi-page bitmap and cannot read that stream back.
							new System.Drawing.Bitmap ( an_image ).Save ( tempStream , System.Drawing.Imaging.ImageFormat.Tiff );
							theImage [i] = System.Drawing.Image.FromStream ( tempStream );
						}

						Page page5 = imgDoc.PageCreate ();

						writer.Begin ( page5 );

						// If the image is too big, there can be rendering issues with PDF viewers
						pdftron.PDF.Image img = pdftron.PDF.Image.Create ( imgDoc, an_image , filter1 );

						pdftron.PDF.Rect pdf_image_dimensions = new pdftron.PDF.Rect ( 0.0, 0.0, img.GetImageWidth (), img.GetImageHeight () );
						pdftron.PDF.Rect page_dimensions = new pdftron.PDF.Rect ();
						// Uses the same sizing rule as the single-image loader, but computed per
						// frame, so frames of different sizes get pages of different sizes.
						double sliceFactor = ( pdf_image_dimensions.Height () / pdf_image_dimensions.Width () ) > 1 ? pdf_image_dimensions.Height () / 792.0 : pdf_image_dimensions.Width () / 612.0;
						page_dimensions.x2 = ( pdf_image_dimensions.x2 / sliceFactor );
						page_dimensions.y2 = ( pdf_image_dimensions.y2 / sliceFactor );

						page5.SetCropBox ( page_dimensions );
						page5.SetMediaBox ( page_dimensions );

						Int32 width = ( int ) page_dimensions.Width ();
						Int32 height = ( int ) page_dimensions.Height ();

						int x = 0;
						int y = 0;

						pdftron.PDF.Element element = builder.CreateImage ( img, new pdftron.Common.Matrix2D ( width, 0, 0, height, x, y ) );
						writer.WritePlacedElement ( element );

						writer.End ();

						imgDoc.PagePushBack ( page5 );
					}
				}
				#endregion
				// This is reached only after every frame has been placed; an exception on any
				// frame turns the whole result into null.
				return imgDoc;
			}
			catch {
				return null;
			}
		}

		/// <summary>
		/// Returns false for null or a value that is not a PDFDoc, otherwise PDFNet's own result.
		/// </summary>
		public static bool InitSecurityHandler ( object pdfDocObject )
		{
			PDFDoc pdfDoc = pdfDocObject as PDFDoc;
			return pdfDoc?.InitSecurityHandler () ?? false;
		}

		/// <summary>
		/// Same as InitSecurityHandler, but supplies a password to the standard security handler.
		/// </summary>
		public static bool InitStdSecurityHandler ( object pdfDocObject, string password )
		{
			PDFDoc pdfDoc = pdfDocObject as PDFDoc;
			return pdfDoc?.InitStdSecurityHandler ( password ) ?? false;
		}
		#endregion
		#region Common

		/// <summary>
		/// Every HTML conversion uses 300 DPI images, A4 paper and quiet output.
		/// </summary>
		private static HTML2PDF CreateConverter ()
		{
			HTML2PDF converter = new HTML2PDF ();
			converter.SetImageDPI ( 300 );
			converter.SetPaperSize ( PrinterMode.PaperSize.e_a4 );
			converter.SetQuiet ( true ); //suppress messages
			return converter;
		}

		private static PDFDoc CreateEmptyDocument ()
		{
			return new PDFDoc ();
		}

		/// <summary>
		/// Used only for HTML strings. Plugins are off and local file access is blocked. UTF-8 is
		/// the default encoding and links are kept. JavaScript gets 2500 ms to run, and a failed
		/// resource load is skipped instead of failing the page.
		/// </summary>
		private static HTML2PDF.WebPageSettings CreateSettings ()
		{
			HTML2PDF.WebPageSettings settings = new HTML2PDF.WebPageSettings ();
			settings.SetAllowPlugins ( false );
			settings.SetBlockLocalFileAccess ( true );
			settings.SetDefaultEncoding ( "UTF-8" );
			settings.SetExternalLinks ( true );
			settings.SetInternalLinks ( true );
			settings.SetJavaScriptDelay ( 2500 );
			settings.SetLoadErrorHandling ( HTML2PDF.WebPageSettings.ErrorHandling.e_skip );
			return settings;
		}

		/// <summary>
		/// Renders the converter's queued content into doc. For pdfA, it saves doc to a buffer and
		/// runs that buffer through PDFACompliance with conversion on at level 1B before writing
		/// the file; otherwise it saves doc linearized. A failed conversion throws with the HTTP
		/// error code and the converter log, and no file is written.
		/// </summary>
		private static void ConvertAndSave ( HTML2PDF converter, PDFDoc doc, bool pdfA, string outputFile )
		{
			if ( converter.Convert ( doc ) ) {
				if ( pdfA ) {
					byte [] buf = doc.Save ( SDFDoc.SaveOptions.e_incremental | SDFDoc.SaveOptions.e_remove_unused | SDFDoc.SaveOptions.e_linearized );

					using ( PDFACompliance compliance = new PDFACompliance ( true, buf, null, PDFACompliance.Conformance.e_Level1B, null, 10, false ) ) {
						compliance.SaveAs ( outputFile, true );
					}
				}
				else {
					doc.Save ( outputFile, SDFDoc.SaveOptions.e_linearized );
				}
			}
			else {
				// An error occured
				throw new Exception ( string.Format ( "HTTP error code: {0}\r\nLOG: {1}", converter.GetHTTPErrorCode (), converter.GetLog () ) );
			}
		}

		/// <summary>
		/// Takes the same steps as the file overload, but the result comes back as an array and no
		/// file is touched.
		/// </summary>
		private static byte [] ConvertAndSave ( HTML2PDF converter, PDFDoc doc, bool pdfA )
		{
			byte [] filedata = null;

			if ( converter.Convert ( doc ) ) {
				if ( pdfA ) {
					byte [] buf = doc.Save ( SDFDoc.SaveOptions.e_incremental | SDFDoc.SaveOptions.e_remove_unused | SDFDoc.SaveOptions.e_linearized );

					using ( PDFACompliance compliance = new PDFACompliance ( true, buf, null, PDFACompliance.Conformance.e_Level1B, null, 10, false ) ) {
						filedata = compliance.SaveAs ( true );
					}
				}
				else {
					filedata = doc.Save ( SDFDoc.SaveOptions.e_linearized );
				}
			}
			else {
				// An error occured
				throw new Exception ( string.Format ( "HTTP error code: {0}\r\nLOG: {1}", converter.GetHTTPErrorCode (), converter.GetLog () ) );
			}

			return filedata;
		}

		#endregion
	}
	/// <summary>
	/// Public surface for callers outside the assembly. Its static constructor calls
	/// AssemblyResolver.Init before any call reaches PDFTronHelperInternal, whose own static
	/// constructor then initializes PDFNet.
	/// </summary>
	public class PDFTronHelper {
		static PDFTronHelper ()
		{
			AssemblyResolver.Init ();
		}

		public static void ClosePDFDoc ( object pdfDocObject )
		{
			PDFTronHelperInternal.ClosePDFDoc ( pdfDocObject );
		}

		/// <summary>
		/// Returns null for a file that cannot be loaded; the caller disposes a non-null result
		/// through ClosePDFDoc.
		/// </summary>
		public static object CreatePDFDocObject ( string file )
		{
			return PDFTronHelperInternal.CreatePDFDocObject ( file );
		}

		public static bool InitSecurityHandler ( object pdfDocObject )
		{
			return PDFTronHelperInternal.InitSecurityHandler ( pdfDocObject );
		}

		public static bool InitStdSecurityHandler ( object pdfDocObject, string password )
		{
			return PDFTronHelperInternal.InitStdSecurityHandler ( pdfDocObject, password );
		}

		public static bool IsEncrypted ( object pdfDocObject )
		{
			return PDFTronHelperInternal.IsEncrypted ( pdfDocObject );
		}

		public static bool IsPDF_A ( string pdfFile, string password )
		{
			return PDFTronHelperInternal.IsPDF_A ( pdfFile, password );
		}

		public static bool IsPDF_A ( object pdfDocObject )
		{
			return PDFTronHelperInternal.IsPDF_A ( pdfDocObject );
		}
	}
}
