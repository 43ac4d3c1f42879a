/*
 * An image part that can be read as a System.Drawing.Image or as raw bytes, with desired and
 * minimal sizes, aspect-ratio locking and horizontal alignment.
 */
using Selvolio.Common.Document.Core;
using System.Drawing;

namespace Selvolio.Common.Document.Document
{
    public interface IImage : IDocumentPart
    {
        Image AsImage();

        Length2D DesiredSize { get; }

        Length2D MinimalSize { get; set; }

        bool ForceAspectRatio { get; set; }

        Alignment HorizontalAlignment { get; set; }

        byte[] AsRawData();
    }
}
