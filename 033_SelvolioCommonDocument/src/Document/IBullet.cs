/*
 * Internal bullet settings: the style, a function from int to bullet text, and vertical alignment.
 */
using Selvolio.Common.Document.Core;
using System;

namespace Selvolio.Common.Document.Document
{
    internal interface IBullet : IWriteableDocumentPart
    {
        BulletStyle BulletStyle { get; set; }

        Func<int, string> CustomBullet { get; set; }

        Alignment VerticalAlignment { get; set; }
    }
}
