/*
 * Read-only font description for a printer: face name, size, style, foreground colour, and
 * underline and strikeout line styles.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Printing
{
    internal interface IFontInfo
    {
        String FontName { get; }
        Single FontSize { get; }
        FontStyle FontStyle { get; }
        Color Foreground { get; }
        LineStyle UnderlineStyle { get; }
        LineStyle StrikeoutStyle { get; }
    }
}
