/*
 * Public static entry points for HTML-to-PDF conversion and for encryption and PDF/A checks on
 * files. Each one forwards unchanged to PDFTronHelperInternal, and the static constructor calls
 * AssemblyResolver.Init before the first forwarded call.
 */
using Selvolio.Common.AssemblyResolveHelper;

namespace SELVOLIO.SA.Central.Data.PDF {
	public class PDFHelper {
		static PDFHelper ()
		{
			AssemblyResolver.Init ();
		}

		public static byte [] HtmlFileToPDFBytes ( string htmlFile )
		{
			return PDFTronHelperInternal.HtmlFileToPDFBytes ( htmlFile );
		}

		public static bool HtmlFileToPDFFile ( string htmlFile, string outputFile )
		{
			return PDFTronHelperInternal.HtmlFileToPDFFile ( htmlFile, outputFile );
		}

		public static bool HtmlTextToPDFFile ( string htmlText, string outputFile )
		{
			return PDFTronHelperInternal.HtmlTextToPDFFile ( htmlText, outputFile );
		}

		public static bool IsEncrypted ( string pdfFile )
		{
			return PDFTronHelperInternal.IsEncrypted ( pdfFile );
		}

		/// <summary>
		/// A false result can mean either that no PDF/A level is declared or that the file could
		/// not be read.
		/// </summary>
		public static bool IsPDF_A ( string pdfFile, string password )
		{
			return PDFTronHelperInternal.IsPDF_A ( pdfFile, password );
		}
	}
}
