/*
 * Flexible-height text element with no members of its own.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class Label : FlexibleHeightTextElemet
    {
    }
}
