/*
 * Extends IElement with a read-only Width given as a Length.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public interface IWidth : IElement
    {
        Length Width { get; }
    }
}
