/*
 * Reports a failure to create a PDF as a printing exception, keeping the target file path
 * privately and optionally wrapping the underlying cause.
 */
using System;

namespace Selvolio.Common.Document.Printing.Exceptions
{
    public class PdfCreateException : PrintingException
    {
        private string PdfFile { get; }

        public PdfCreateException(string pdfFile, string message) : base(message)
        {
            PdfFile = pdfFile;
        }

        public PdfCreateException(string pdfFile, string message, Exception innerException) : base(message, innerException)
        {
            PdfFile = pdfFile;
        }
    }
}
