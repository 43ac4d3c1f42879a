/*
 * Toolbar overflow panel that stacks its children in a single column, each as wide as the panel.
 */
using System;
using System.Windows;
using System.Windows.Controls.Primitives;

namespace Selvolio.Shared.View.ControlsInternal
{
    public class ToolBarOverflowStackpanel : ToolBarOverflowPanel
    {
        protected override Size MeasureOverride(Size constraint)
        {
            // The base call measures the children so their DesiredSize is current, but its result
            // is discarded. The panel instead reports the widest child and the summed heights, so
            // 40x20 and 60x30 give 60x50.
            base.MeasureOverride(constraint);
            
            var dst = new Size();
            for (var i = 0; i < Children.Count; i++)
            {
                UIElement child = Children[i];
                dst.Width = Math.Max(dst.Width, child.DesiredSize.Width);
                dst.Height += child.DesiredSize.Height;
            }
            return dst;
        }

        protected override Size ArrangeOverride(Size arrangeBounds)
        {
            double arrangedHeight = 0;
            for (var i = 0; i < Children.Count; i++)
            {
                UIElement child = Children[i];
                // Each child gets the full arranged width and its own desired height, placed
                // directly below the previous child.
                child.Arrange(new Rect(0, arrangedHeight, arrangeBounds.Width, child.DesiredSize.Height));
                arrangedHeight += child.DesiredSize.Height;
            }
            return arrangeBounds;
        }
    }
}
