/*
 * Signals that a requested paper size cannot be used, carrying it into the shared printing
 * exception type with a German message that names the requested width and height.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Printing.Exceptions
{
    public class InvalidPaperFormatException : PrintingException
    {
        public InvalidPaperFormatException(Length2D requestedFormat, Length2D actualFormat) : base(MessageFromFormats(requestedFormat, actualFormat))
        {
        }

        private static string MessageFromFormats(Length2D requestedFormat, Length2D actualFormat)
        {
            return $"Das gewünschte Papierformat ({requestedFormat.X} x {requestedFormat.Y}) wird nicht unterstützt.";
        }
    }
}
