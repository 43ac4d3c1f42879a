/*
 * Draws one visual child in an adorner layer above an owner element and moves it only through a
 * render transform. The constructor picks the child, which is either a brush-painted copy of an
 * element or the element itself. Each offset setter stores its value and asks the layer to
 * refresh, which calls GetDesiredTransform again and appends the translation. Measure and arrange
 * always give the child its own desired size at the origin.
 */
using System.Windows;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Shapes;

namespace Selvolio.RaComfoBox.View.XamDataGridExtension
{
    /// <summary>
    /// Shows a see-through copy of the dragged row over the drag scope; the editor window moves
    /// it with the pointer through LeftOffset/TopOffset.
    /// </summary>
    public class DragAdorner : Adorner
    {
        private readonly UIElement _child;
        private double _leftOffset;
        private double _topOffset;

        public DragAdorner(UIElement owner, UIElement adornElement, bool useVisualBrush, double opacity)
            : base(owner)
        {
            // The VisualBrush keeps mirroring the element as it repaints. The rectangle takes the
            // element's current RenderSize, which is zero by zero before the element's first
            // layout.
            if (useVisualBrush)
            {
                var size = adornElement.RenderSize;
                _child = new Rectangle
                {
                    Width = size.Width,
                    Height = size.Height,
                    Fill = new VisualBrush(adornElement),
                    Opacity = opacity,
                    IsHitTestVisible = false
                };
            }
            else
            {
                _child = adornElement;
            }
            // Not hit-testable, so the copy under the pointer does not catch the drag and drop
            // events meant for the elements below it.
            IsHitTestVisible = false;
            AddVisualChild(_child);
        }

        public double LeftOffset
        {
            get { return _leftOffset; }
            set { _leftOffset = value; UpdatePosition(); }
        }

        public double TopOffset
        {
            get { return _topOffset; }
            set { _topOffset = value; UpdatePosition(); }
        }

        private void UpdatePosition()
        {
            // Parent is an AdornerLayer only after the adorner has been added to one; until then
            // the stored offset applies whenever the layer next asks for the transform.
            var layer = Parent as AdornerLayer;
            if (layer != null)
                layer.Update(AdornedElement);
        }

        protected override int VisualChildrenCount
        {
            get { return 1; }
        }

        protected override Visual GetVisualChild(int index)
        {
            return _child;
        }

        protected override Size MeasureOverride(Size constraint)
        {
            _child.Measure(constraint);
            return _child.DesiredSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            _child.Arrange(new Rect(_child.DesiredSize));
            return finalSize;
        }

        public override GeneralTransform GetDesiredTransform(GeneralTransform transform)
        {
            var result = new GeneralTransformGroup();
            result.Children.Add(base.GetDesiredTransform(transform));
            // With offsets 30 and 12, the child is drawn 30 units right and 12 units down from
            // where the layer's own transform would place it.
            result.Children.Add(new TranslateTransform(_leftOffset, _topOffset));
            return result;
        }
    }
}
