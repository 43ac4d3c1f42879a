/*
 * Common base exception for this printing library; the other exception types shown here derive
 * from it, so callers can catch one type.
 */
using System;

namespace Selvolio.Common.Document.Printing.Exceptions
{
    public class PrintingException : Exception
    {
        public PrintingException(string message) : base(message)
        {
        }

        public PrintingException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
