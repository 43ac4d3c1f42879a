/*
 * Internal list part that exposes its bullet settings through IBullet.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Document
{
    internal interface IEnumeration : IWriteableDocumentPart
    {
        IBullet Bullet { get; }
    }
}
