using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Utilities;

namespace Selvolio.Common.Document.Document
{
    internal interface IEnumeration : IWriteableDocumentPart
    {
        IBullet Bullet { get; }
    }
}
