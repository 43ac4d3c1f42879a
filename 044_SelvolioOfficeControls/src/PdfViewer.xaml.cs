/*
 * Displays a PDF in a window by pointing its embedded viewer control at a document and setting the
 * window title alongside.
 */
using Selvolio.Shared.View.Controls;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// Interaktionslogik für PdfViewer.xaml
    /// </summary>
    public partial class PdfViewer
    {
        public PdfViewer()
        {
            InitializeComponent();
        }


        public void OpenDocument(string pdfDocument, string pdfTitle)
        {
            RaPdfViewer.CurrentDocument = pdfDocument;
            Title = pdfTitle;
        }

    }
}
