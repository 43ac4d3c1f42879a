/*
 * Text element that the factory builds without width or height limits.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class AutoSizeLabel : TextElement
    {
    }
}
