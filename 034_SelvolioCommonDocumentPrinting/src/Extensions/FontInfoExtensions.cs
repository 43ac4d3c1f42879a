/*
 * Translates the library's own font style flags into a System.Drawing font style, carrying over
 * only Bold and Italic.
 */
using Selvolio.Common.Document.Printing.Core;
using FontStyle = System.Drawing.FontStyle;
using CoreFontStyle = Selvolio.Common.Document.Core.FontStyle;

namespace Selvolio.Common.Document.Printing.Extensions
{
    internal static class FontInfoExtensions
    {
        /// <summary>
        /// Starts from Regular and ORs in each matching flag, so Bold plus Italic gives Bold |
        /// Italic; any other flags are dropped.
        /// </summary>
        private static FontStyle GetBasicStyle(this IFontInfo fontInfo)
        {
            var style = FontStyle.Regular;

            if (fontInfo.FontStyle.HasFlag(CoreFontStyle.Bold))
            {
                style |= FontStyle.Bold;
            }

            if (fontInfo.FontStyle.HasFlag(CoreFontStyle.Italic))
            {
                style |= FontStyle.Italic;
            }

            return style;
        }
    }
}
