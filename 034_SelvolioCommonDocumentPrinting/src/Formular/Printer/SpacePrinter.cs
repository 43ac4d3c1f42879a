/*
 * Printers for blank space in a form. A horizontal space needs its full size to fit and is placed
 * once. A vertical space may be dropped at the top of a page or shrunk to the room left at the
 * bottom.
 */
using System;
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    internal class HorizontalSpacePrinter : IFormularPartPrinter
    {
        private readonly HorizontalSpace _space;
        private bool _isDone;

        public HorizontalSpacePrinter(HorizontalSpace space)
        {
            _space = space ?? throw new ArgumentNullException(nameof(space));
        }

        public bool IsDone => _isDone;

        public bool CanProceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            // Both the width and height of the space must fit; the offered width plays no part in
            // measuring.
            return availableArea.CanInclude(RequiredSize(graphics, availableArea.Width));
        }

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (IsDone)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            if (!CanProceed(graphics, availableArea, isFirstElement))
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            _isDone = true;

            return new Rectangle(availableArea.TopLeft, _space.Size);
        }

        public Length2D RequiredSize(Graphics graphics, Length availableWidth)
        {
            return _space.Size;
        }
    }

    internal class VerticalSpacePrinter : IFormularPartPrinter
    {
        private readonly VerticalSpace _space;
        private bool _isDone;

        public VerticalSpacePrinter(VerticalSpace space)
        {
            _space = space ?? throw new ArgumentNullException(nameof(space));
        }

        public bool IsDone => _isDone;

        public bool CanProceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            // Proceeds when it is the first element and may be ignored at a page top, when it may
            // shrink, or when its full size fits, so a shrinkable space never holds back printing.
            return (isFirstElement && _space.IgnoreAtTopOfPage) || _space.CanShrinkAtBottomOfPage || availableArea.CanInclude(_space.Size);
        }

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (!CanProceed(graphics, availableArea, isFirstElement))
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            _isDone = true;
            // As the first element with the shrink flag set, it is marked done but occupies no
            // height.
            if (isFirstElement && _space.CanShrinkAtBottomOfPage)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            // Clamps to the remaining height, so a 10-unit space with 4 units left takes 4; the
            // returned rectangle has zero width.
            var height = Length.Min(availableArea.Height, _space.Height);

            return new Rectangle(availableArea.TopLeft, Length.Zero, height);
        }

        public Length2D RequiredSize(Graphics graphics, Length availableWidth)
        {
            return _space.Size;
        }
    }
}
