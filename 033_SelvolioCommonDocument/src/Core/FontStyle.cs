/*
 * Combinable font flags. Regular is zero, so it means no flag is set.
 */
using System;

namespace Selvolio.Common.Document.Core
{
    [Flags()]
    public enum FontStyle
    {
        Regular   = (1 << 0) * 0,
        Bold      = 1 << 0,
        Italic = 1 << 1,
        Underline = 1 << 2,
        Strikeout = 1 << 3
    }
}
