/*
 * Draws grid lines over a WPF Grid's row and column boundaries and around its outer edge. Once
 * attached, the behavior waits for the Grid's Loaded event and then adds a private
 * GridLinesDrawing element as a child with the lowest z-index. That element finds the behavior
 * through Interaction.GetBehaviors on its parent, builds a frozen Pen from the brush and
 * thickness, and redraws whenever the Grid's size changes. Brush and thickness changes go through
 * the _gridLinesDrawing field to rebuild the pen and force a redraw, and detaching removes the
 * element again.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Interactivity;

namespace Selvolio.Shared.View.Behaviors
{
    public class GridLinesBehavior : Behavior<Grid>
    {
        /// <summary>
        /// Read in OnRender; when false the drawing element renders nothing. Defaults to true.
        /// </summary>
        public static readonly DependencyProperty ShowGridLinesProperty =
            DependencyProperty.Register(
                "ShowGridLines",
                typeof(bool),
                typeof(GridLinesBehavior),
                new PropertyMetadata(true)
            );

        public bool ShowGridLines
        {
            get { return (bool)GetValue(ShowGridLinesProperty); }
            set { SetValue(ShowGridLinesProperty, value); }
        }

        /// <summary>
        /// Defaults to Black. Each change rebuilds the pen and invalidates the drawing element, but
        /// only once that element exists after Loaded.
        /// </summary>
        public static readonly DependencyProperty GridLineBrushProperty =
            DependencyProperty.Register(
                "GridLineBrush",
                typeof(Brush),
                typeof(GridLinesBehavior),
                new PropertyMetadata(Brushes.Black, GridLineBrush_PropertyChanged)
            );

        public Brush GridLineBrush
        {
            get { return (Brush)GetValue(GridLineBrushProperty); }
            set { SetValue(GridLineBrushProperty, value); }
        }

        private static void GridLineBrush_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as GridLinesBehavior)?._gridLinesDrawing?.RefreshPen();
            (d as GridLinesBehavior)?._gridLinesDrawing?.InvalidateVisual();
        }

        /// <summary>
        /// Pen thickness, default 1.0. It also sets the half-thickness shift used when lines are
        /// snapped to pixels.
        /// </summary>
        public static readonly DependencyProperty GridLineThicknessProperty =
            DependencyProperty.Register(
                "GridLineThickness",
                typeof (double),
                typeof (GridLinesBehavior),
                new PropertyMetadata(1.0,GridLineThickness_PropertyChanged)
            );

        public double GridLineThickness
        {
            get { return (double)GetValue(GridLineThicknessProperty); }
            set { SetValue(GridLineThicknessProperty, value); }
        }

        /// <summary>
        /// Lives inside the Grid as one of its children, so its parent is both the Grid whose rows
        /// and columns it measures and the source of the behavior it reads its settings from.
        /// </summary>
        private class GridLinesDrawing : UIElement
        {
            private GridLinesBehavior _gridLinesBehavior;
            private Pen _linePen;
            
            public GridLinesDrawing()
            {
            }

            /// <summary>
            /// Frozen so the pen is immutable and can be reused across renders. Requires
            /// _gridLinesBehavior, which is set when the element gets a visual parent.
            /// </summary>
            public void RefreshPen()
            {
                _linePen = new Pen(_gridLinesBehavior.GridLineBrush, _gridLinesBehavior.GridLineThickness);
                _linePen.Freeze();
            }

            /// <summary>
            /// Runs on both add and remove. It first unsubscribes from the previous behavior's Grid
            /// and drops the pen. Then, if there is a new parent, it takes the first
            /// GridLinesBehavior among that parent's behaviors, subscribes to its Grid's
            /// SizeChanged and builds a fresh pen.
            /// </summary>
            protected override void OnVisualParentChanged(DependencyObject oldParent)
            {
                if (_gridLinesBehavior != null)
                {
                    _gridLinesBehavior.AssociatedObject.SizeChanged -= parentGrid_SizeChanged;
                    _linePen = null;
                }

                if (VisualParent != null)
                {
                    var behaviors = Interaction.GetBehaviors(VisualParent);
                    _gridLinesBehavior = (behaviors?.FirstOrDefault(b => b is GridLinesBehavior)) as GridLinesBehavior;
                    _gridLinesBehavior.AssociatedObject.SizeChanged += parentGrid_SizeChanged;
                    RefreshPen();
                }

                base.OnVisualParentChanged(oldParent);
            }

            /// <summary>
            /// Row and column offsets move when the Grid resizes, so the lines must be redrawn.
            /// </summary>
            private void parentGrid_SizeChanged(object sender, SizeChangedEventArgs e)
            {
                InvalidateVisual();
            }

            protected override void OnRender(DrawingContext drawingContext)
            {
                base.OnRender(drawingContext);

                if (_gridLinesBehavior == null || !_gridLinesBehavior.ShowGridLines)
                    return;

                var grid = VisualParent as Grid;
                if (grid == null)
                    return;

                // RowDefinition.Offset is the top of each row, so each row adds a horizontal line
                // at its start. The first row's offset of 0 repeats the top border.
                foreach (var rowDef in grid.RowDefinitions)
                {
                    DrawSnappedLinesBetweenPoints(drawingContext, _linePen,
                        new Point(0, rowDef.Offset),
                        new Point(grid.ActualWidth, rowDef.Offset));
                }

                // Same for columns: each column adds a vertical line at its left edge.
                foreach (var rowDef in grid.ColumnDefinitions)
                {
                    DrawSnappedLinesBetweenPoints(drawingContext, _linePen,
                        new Point(rowDef.Offset, 0),
                        new Point(rowDef.Offset, grid.ActualHeight));
                }

                // The outer border is drawn as four start/end pairs. The loops above only cover
                // leading edges, so without this the bottom and right edges would be missing.
                DrawSnappedLinesBetweenPoints(drawingContext, _linePen,
                    new Point(0, 0), new Point(grid.ActualWidth, 0), //oberer waagerechter
                    new Point(0, 0), new Point(0, grid.ActualHeight), //linker senkrechter
                    new Point(0, grid.ActualHeight), new Point(grid.ActualWidth, grid.ActualHeight), //unterer waagerechter
                    new Point(grid.ActualWidth, 0), new Point(grid.ActualWidth, grid.ActualHeight)  //rechter senkrechter
                );
            }

            /// <summary>
            /// Points are consumed in pairs, one line per pair. A trailing unpaired point still
            /// adds guidelines but draws nothing.
            /// </summary>
            private void DrawSnappedLinesBetweenPoints(DrawingContext dc, Pen pen, params Point[] points)
            {
                // Guidelines at every point's X and Y make WPF snap the strokes to device pixels,
                // so thin lines don't blur across two pixels.
                var guidlines = new GuidelineSet();
                foreach (var point in points)
                {
                    guidlines.GuidelinesX.Add(point.X);
                    guidlines.GuidelinesY.Add(point.Y);
                }

                // Shifting by half the thickness places the stroke beside the offset instead of
                // straddling it. With thickness 1, a row offset of 20 becomes 20.5, so the stroke
                // fills 20 to 21.
                var half = pen.Thickness / 2;
                points = points.Select(p => new Point(p.X + half, p.Y + half)).ToArray();

                dc.PushGuidelineSet(guidlines);
                for (var i = 0; i < points.Length - 1; i += 2)
                {
                    dc.DrawLine(pen, points[i], points[i + 1]);
                }
                dc.Pop();
            }
        }

        /// <summary>
        /// Null until the Grid's first Loaded. The property-changed callbacks do nothing while it
        /// is null.
        /// </summary>
        private GridLinesDrawing _gridLinesDrawing;

        private static void GridLineThickness_PropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as GridLinesBehavior)?._gridLinesDrawing?.RefreshPen();
            (d as GridLinesBehavior)?._gridLinesDrawing?.InvalidateVisual();
        }

        /// <summary>
        /// Adding the drawing is deferred to Loaded. The handler stays subscribed, so later Loaded
        /// events run it again, but its null check adds the element only once.
        /// </summary>
        protected override void OnAttached()
        {
            AssociatedObject.Loaded += AssociatedObject_Loaded;

            base.OnAttached();
        }

        protected override void OnDetaching()
        {
            AssociatedObject.Loaded -= AssociatedObject_Loaded;

            if(_gridLinesDrawing != null)
                RemoveGridLinesDrawing(_gridLinesDrawing);

            base.OnDetaching();
        }

        private void AssociatedObject_Loaded(object sender, RoutedEventArgs e)
        {
            if (_gridLinesDrawing == null)
                _gridLinesDrawing = AddGridLinesDrawing();
        }

        private GridLinesDrawing AddGridLinesDrawing()
        {
            var result = new GridLinesDrawing();
            // int.MinValue keeps the lines behind every child with a higher ZIndex, which means
            // any child not also set to int.MinValue.
            Panel.SetZIndex(result, int.MinValue);
            AssociatedObject.Children.Add(result);
            return result;
        }

        private void RemoveGridLinesDrawing(GridLinesDrawing gridLinesDrawing)
        {
            // Removing the child triggers OnVisualParentChanged with no parent, which unsubscribes
            // from SizeChanged and clears the pen.
            AssociatedObject.Children.Remove(gridLinesDrawing);
        }
    }
}
