/*
 * Formats values as byte sizes through Util.FormatBytes when a placeholder's format begins with
 * BYTE, e.g. string.Format(new ByteFormat(), "{0:BYTE}", 2048). Any other format goes to the
 * argument's own formatting.
 */
using System;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Looks for powers of 1024 (1K, 1M etc.)
    /// Example, will format 10241024 bytes as 10M
    /// </summary>
    public class ByteFormat : IFormatProvider, ICustomFormatter
    {
        /// <summary>
        /// Returning itself only for ICustomFormatter is what makes string.Format send each
        /// placeholder to Format below.
        /// </summary>
        public object GetFormat(Type service)
        { 
            if (service == typeof(ICustomFormatter))
            {
                return this;
            }
            else
            {
                return null;
            }
        }
                
        public string Format(string format, object argument, IFormatProvider provider)
        {
            if (format == null) return string.Format("{0}", argument);
            if (format.StartsWith("BYTE") == false)
            {
                if (argument is IFormattable)
                {
                    return ((IFormattable)argument).ToString(format, provider);
                }
                else if (argument != null)
                {
                    return argument.ToString();
                }
            }
            long dummy = 0;
            // This is reached for BYTE formats, and also for a null argument with any other
            // non-null format. Text that does not parse as a long, such as "1.5", yields "-0".
            return (argument != null && long.TryParse(argument.ToString(), out dummy)) ? FormatBytes(dummy): "-0";
        }

        private string FormatBytes(long bytes)
        {
            return Util.FormatBytes(bytes);
        }
    }
}
