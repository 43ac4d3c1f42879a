/*
 * Sizes and draws a single image part. Each size is built from the part's desired and minimal
 * sizes, limited by the space available, and then passed through ActualSize. When the aspect ratio
 * is forced, ActualSize shrinks the proposed box to the image's physical width-to-height ratio.
 * Initialize records the available size and reports whether the minimal size fits in it.
 * GetTotalSize derives the drawn size from that recorded size. Proceed aligns the size
 * horizontally in the area, draws the background and then the image inside the padding, and stays
 * done until Reset.
 */
using System;
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation;

internal class ImagePrinter : IDocumentPartPrinter
{
    public ImagePrinter(PrintState printState, IImage image)
    {
        _printState = printState ?? throw new ArgumentNullException("printState");
        _image = image ?? throw new ArgumentNullException("image");
        // The raw image is obtained once here and belongs to this printer; Dispose releases it.
        _rawImage = _image.AsImage();
    }

    private readonly PrintState _printState;

    private readonly IImage _image;

    private readonly Image _rawImage;

    private bool _printed;

    public IDocumentPart DocumentPart => _image;

    public float FontSizeCorrection { get; private set; }

    public Length2D InitializationSize { get; private set; }

    public bool IsDone => _printed;

    public void Dispose()
    {
        _rawImage.Dispose();
    }

    public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        if (availableWidth < -Length.Nano)
        {
            throw new ArgumentException("availableWidth");
        }
        // The desired width is capped at the width left after padding and kept with the desired
        // height. After aspect correction it is compared with the minimal size, so the result
        // never drops below the minimum width.
        Length2D length2D = ActualSize(new Length2D(Length.Min(_image.DesiredSize.X, availableWidth - ((IDocumentPart)_image).Padding.Horizontal), _image.DesiredSize.Y));
        Length2D length2D2 = ActualSize(_image.MinimalSize);
        return Length.Max(length2D.X, length2D2.X) + _image.Padding.Horizontal;
    }

    public Length GetMinimalWidth(Graphics graphics)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        return ActualSize(_image.MinimalSize).X + _image.Padding.Horizontal;
    }

    public Length2D GetTotalSize(Graphics graphics)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        // Each axis is clamped between the minimal size and the desired size, within the
        // initialized size minus padding. The minimum wins a conflict. Example: initialized width
        // 200, padding 20, desired 300, minimal 50 gives max(min(180, 300), 50) = 180.
        Length2D length2D = new Length2D(Length.Max(Length.Min(InitializationSize.X - _image.Padding.Horizontal, _image.DesiredSize.X), _image.MinimalSize.X), Length.Max(Length.Min(InitializationSize.Y - _image.Padding.Vertical, _image.DesiredSize.Y), _image.MinimalSize.Y));
        return ActualSize(length2D) + _image.Padding.Size;
    }

    public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
    {
        if (maximalAvailableSize.X < Length.Zero || maximalAvailableSize.Y < Length.Zero)
        {
            throw new ArgumentException("maximalAvailableSize");
        }
        InitializationSize = maximalAvailableSize;
        FontSizeCorrection = fontSizeCorrection;
        Length2D length2D = ActualSize(maximalAvailableSize - _image.Padding.Size);
        // Both axes must reach the minimal size, allowing Length.Nano of rounding.
        if (length2D.X + Length.Nano >= _image.MinimalSize.X)
        {
            return length2D.Y + Length.Nano >= _image.MinimalSize.Y;
        }
        return false;
    }

    public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        if (availableArea is null)
        {
            throw new ArgumentNullException("availableArea");
        }
        if (InitializationSize == Length2D.Zero)
        {
            throw new InvalidOperationException("Not initialized");
        }
        Length2D totalSize = GetTotalSize(graphics);
        // The total size is placed according to the image's horizontal alignment, and the aligned
        // rectangle is what Proceed returns as used.
        Rectangle alignedArea = availableArea.GetAlignedArea(totalSize, _printState.AsHorizontalAlignment(_image.HorizontalAlignment));
        _printState.Printer.DrawBackground(graphics, _image.Background.ActualValue, alignedArea);
        Rectangle rectangle = alignedArea.RemoveMargins(_image.Padding);
        _printState.Printer.DrawImage(graphics, _rawImage, rectangle);
        _printed = true;
        return alignedArea;
    }

    public void Reset()
    {
        _printed = false;
    }

    private Length2D ActualSize(Length2D proposedSize)
    {
        Length2D result;
        if (_image.ForceAspectRatio)
        {
            // A zero side would make the ratio undefined, so the size collapses to zero.
            if (proposedSize.X == Length.Zero || proposedSize.Y == Length.Zero)
            {
                result = Length2D.Zero;
            }
            else
            {
                // If the box is wider than the image, the height is kept and the width is scaled;
                // otherwise the width is kept. Example: a 4:3 image in 200x100 (ratio 2 > 1.33)
                // becomes 133.3x100, and in 100x200 (ratio 0.5) becomes 100x75.
                decimal num = proposedSize.X / proposedSize.Y;
                SizeF physicalDimension = _rawImage.PhysicalDimension;
                decimal num2 = (decimal)(physicalDimension.Width / physicalDimension.Height);
                result = ((!(num > num2)) ? new Length2D(proposedSize.X, proposedSize.X / num2) : new Length2D(proposedSize.Y * num2, proposedSize.Y));
            }
        }
        else
        {
            result = proposedSize;
        }
        return result;
    }
}
