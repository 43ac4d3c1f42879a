/*
 * Stacks its children on top of each other. Each child is given the panel's full size and is
 * offset by its Canvas.Left and Canvas.Top values, so changing an offset slides one view over
 * another.
 */
using System.Windows;
using System.Windows.Controls;

namespace Selvolio.Shared.View.Controls
{
    internal class AnimationViewPanel : Panel
    {
        protected override Size MeasureOverride(Size availableSize)
        {
            Size newAvailableSize = new Size();

            foreach (UIElement child in InternalChildren)
            {
                if (child != null)
                {
                    child.Measure(availableSize);
                    // Each pass overwrites the size, so the panel takes the desired size of the
                    // last non-null child; with no children the result is 0 by 0.
                    newAvailableSize.Height = child.DesiredSize.Height;
                    newAvailableSize.Width = child.DesiredSize.Width;

                }
            }
            if (!double.IsPositiveInfinity(newAvailableSize.Width))
            {
                return newAvailableSize;
            }

            // An infinite width falls back to a fixed size of 250 by 250.
            return new Size(250, 250);
        }
        protected override Size ArrangeOverride(Size finalSize)
        {
            foreach (UIElement child in this.InternalChildren)
            {
                double topDoublValue = Canvas.GetTop(child);
                double leftDoubleValue = Canvas.GetLeft(child);
                // Unset attached values read as NaN and are treated as 0.
                leftDoubleValue = double.IsNaN(leftDoubleValue) ? 0 : leftDoubleValue;
                topDoublValue = double.IsNaN(topDoublValue) ? 0 : topDoublValue;
                child.Arrange(new Rect(leftDoubleValue, topDoublValue,
                    finalSize.Width, finalSize.Height));
            }

            return finalSize;
        }
    }
}
