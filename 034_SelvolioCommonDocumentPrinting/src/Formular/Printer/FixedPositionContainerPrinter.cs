/*
 * Prints child elements at fixed offsets inside a padded container, either all in one call or not
 * at all. The factory supplies one printer per content element. Proceed first checks that the
 * whole measured size fits, then prints each child at its location relative to the padded area. It
 * then marks the container done and draws an optional border around the union of the children's
 * rectangles plus padding.
 */
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using Selvolio.Common.Document.Formular.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    class FixedPositionContainerPrinter : IFormularPartPrinter
    {
        private readonly IFormularPrintHelper _printHelper;
        private readonly FixedPositionContainer _fixedPositionContainer;
        private readonly Dictionary<ContainerElement, IFormularPartPrinter> _childMap;
        private bool _isDone = false;
        public FixedPositionContainerPrinter(FixedPositionContainer fixedPositionContainer,
            PrinterFactory printerFactory, IFormularPrintHelper printHelper)
        {
            if (printerFactory == null)
            {
                throw new ArgumentNullException(nameof(printerFactory));
            }
            _fixedPositionContainer = fixedPositionContainer ?? throw new ArgumentNullException(nameof(fixedPositionContainer));
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
            _childMap = _fixedPositionContainer.Content
                .ToDictionary(c => c, c => printerFactory.GetElementPrinter(c.Element));

        }

        public bool IsDone => _isDone;

        public Rectangle Proceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            // The container is never split: if its full required size does not fit, nothing is
            // printed.
            if (_isDone || !CanProceed(graphics, availableArea, false))
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            var availableContentArea = availableArea.RemoveMargins(_fixedPositionContainer.Padding);
            var childrenRectangles = new List<Rectangle>();
            foreach (var kvp in _childMap)
            {
                // Each child's area starts at its Location offset from the padded area's top-left,
                // and every child is told it is not first.
                childrenRectangles.Add(
                    //here we don't need to pay attention
                    kvp.Value.Proceed(graphics, availableContentArea.GetChangedTop(kvp.Key.Location.Y).GetChangedLeft(kvp.Key.Location.X), false));
            }
            _isDone = true;

            // With no children, the used area shrinks to the padding around an empty point at the
            // content's top-left.
            var usedAreaRectangle =
                (childrenRectangles.GetOuterRectangle() ?? Rectangle.Empty(availableContentArea.TopLeft))
                .AddMargin(_fixedPositionContainer.Padding);

            if (_fixedPositionContainer.HasBorder())
            {
                _printHelper.DrawRectangle(graphics, usedAreaRectangle,
                _fixedPositionContainer.Border.Thickness,
                _fixedPositionContainer.Border.Color.Value);
            }



            return usedAreaRectangle;
        }

        public Length2D RequiredSize(System.Drawing.Graphics graphics, Length availableWidth)
        {
            var internalWidth = availableWidth - _fixedPositionContainer.Padding.Horizontal;
            // Each child is measured with the width left after its X offset, and its location is
            // added, giving the far corner it reaches. The largest corner in each direction, plus
            // padding, is the container size.
            var sizeList = _childMap.Select(kvp => kvp.Key.Location + kvp.Value.RequiredSize(graphics, internalWidth - kvp.Key.Location.X))
                .ToArray();
            Length requiredWidth = sizeList.Max(r => r.X);
            Length requiredHeight = sizeList.Max(r => r.Y);
            return new Length2D(requiredWidth + _fixedPositionContainer.Padding.Horizontal, requiredHeight + _fixedPositionContainer.Padding.Vertical);
        }

        public bool CanProceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            // Fits only when the full size, measured at the offered width, lies inside the area.
            return availableArea.CanInclude(RequiredSize(graphics, availableArea.Width));
        }
    }
}
