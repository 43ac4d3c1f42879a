/*
 * A PrintPreviewControl with wheel scrolling, Ctrl+wheel zooming, page counting and drag-to-pan
 * with a short glide after release. It moves the view through reflection: it reads the base
 * class's non-public position field and calls its non-public SetPositionNoInvalidate method, both
 * looked up once in the constructor. The page count grows by one on each PrintPage event of the
 * assigned document and is written to Rows as well. Mouse down, move and up share the recorded
 * press point and scroll offset to turn a drag into position changes.
 */
using System;
using System.Drawing.Printing;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;
using System.Threading;

namespace galvolin.ui
{
    public class XPPrintPreviewControl : PrintPreviewControl
    {
        private System.Type _T;

        private FieldInfo _Position;

        private MethodInfo _SetPositionMethod;

        /// <summary>
        /// Pixel height of one text line, the unit for wheel scrolling.
        /// </summary>
        private float _LineHeight;

        /// <summary>
        /// Pages printed so far for the current document; reset when a document is assigned.
        /// </summary>
        private int _Pages;

        private Point _scroll_offset;

        private Point _mouse_down_point;

        private bool _mouse_down;

        /// <summary>
        /// Last two pointer positions during a drag; their difference at release gives the final
        /// movement step.
        /// </summary>
        private Point _last_point;

        private Point _old_last_point;

        public XPPrintPreviewControl() : base()
        {
            _T = typeof(PrintPreviewControl);
            _Position = _T.GetField("position", BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.ExactBinding);
            _SetPositionMethod = _T.GetMethod("SetPositionNoInvalidate", BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.ExactBinding);
            MouseWheel += PrintPreviewControl_MouseWheel;
            DoubleBuffered = true;

            // Measures a 12 pt Arial "A" on this control's Graphics to get a line height in
            // pixels.
            using (Graphics g = CreateGraphics())
            {
                using (Font f = new Font("Arial", 12, FontStyle.Regular, GraphicsUnit.Point))
                {
                    SizeF s = g.MeasureString("A", f);
                    _LineHeight = s.Height;
                }
            }
        }

        private void PrintPreviewControl_MouseWheel(object sender, MouseEventArgs e)
        {
            try
            {
                // Wheel input is ignored while no document is assigned, and any exception while
                // scrolling or zooming is swallowed.
                if (Document != null)
                {
                    int amount = getScrollAmount(e.Delta);
                    // Interpret pressing control as zoom.
                    if ((ModifierKeys & Keys.Control) != 0)
                    {
                        performSize(amount);
                    }
                    else
                    {
                        performScrollVertical(amount);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        public int PageCount
        {
            get { return _Pages; }
        }

        protected void resetCount()
        {
            _Pages = 0;
        }

        public new PrintDocument Document
        {
            get { return base.Document; }

            set
            {
                base.Document = value;
                // Each new document starts counting from zero, and its PrintPage events then build
                // the count.
                resetCount();
                if (base.Document != null)
                {
                    base.Document.PrintPage += Document_PrintPage;
                }
            }
        }

        private void Document_PrintPage(object sender, PrintPageEventArgs e)
        {
            _Pages++;
            // Rows follows the page count: after the third page the preview has three rows.
            Rows = _Pages;
        }

        private int getScrollAmount(int delta)
        {
            // Math.Abs(delta) / MouseWheelScrollDelta is integer division, so only whole notches
            // count. One notch of 120 with 3 scroll lines gives 3 × line height × Zoom pixels.
            float amount = Math.Abs(delta) / SystemInformation.MouseWheelScrollDelta;

            amount = amount * SystemInformation.MouseWheelScrollLines;

            amount = amount * _LineHeight;

            // Adjust for zoom factor
            amount = amount * (float)Zoom;

            // A positive delta (wheel up) scrolls up, so the sign is flipped.
            if (delta >= 0)
            {
                return -(int)amount;
            }
            else
            {
                return (int)amount;
            }
        }

        public void performScrollVertical(int amount)
        {

            // Reads the position, moves it by amount and reads it back to see whether the base
            // class accepted the move.
            Point _position = (Point)_Position.GetValue(this);

            _SetPositionMethod.Invoke(this, new object[] { new Point(_position.X, _position.Y + amount) });

            Point _position_after = (Point)_Position.GetValue(this);

            // An unchanged position means the view is already at an edge, so the start page
            // changes instead. It moves forward only while more pages exist and at most one row is
            // shown, and backward in every other case, with the position placed at the top or
            // bottom.
            if (_position_after.Y == _position.Y)
            {
                if (amount > 0)
                {
                    if (StartPage + 1 < _Pages && Rows <= 1)
                    {
                        StartPage += 1;
                        _SetPositionMethod.Invoke(this, new object[] { new Point(_position.X, 0) });
                    }
                }
                else
                {
                    StartPage -= 1;
                    _SetPositionMethod.Invoke(this, new object[] { new Point(_position.X, ClientSize.Height) });
                }
            }
        }

        public void performSize(int amount)
        {
            // Negative amounts (wheel up) zoom in and positive ones zoom out, in steps of 0.25.
            // The checks come before the step, so Zoom 4.9 becomes 5.15.
            if (amount < 0)
            {
                if (Zoom < 5)
                {
                    Zoom = Zoom + 0.25;
                }
            }
            else
            {
                if (Zoom > 0.25)
                {
                    Zoom = Zoom - 0.25;
                }
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            _mouse_down = true;
            _mouse_down_point = e.Location;
            // Scroll position at the press, so moves are applied relative to it.
            _scroll_offset = (Point)_Position.GetValue(this);
            _last_point = e.Location;
            _old_last_point = e.Location;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_mouse_down == true)
            {
                // The content follows the pointer. Pressing at y 100 with position y 200 and
                // moving to y 70 sets y to 100 - 70 + 200 = 230.
                int dx = _mouse_down_point.X - e.Location.X + _scroll_offset.X;
                int dy = _mouse_down_point.Y - e.Location.Y + _scroll_offset.Y;
                _SetPositionMethod.Invoke(this, new object[] { new Point(dx, dy) });
                _old_last_point = _last_point;
                _last_point = e.Location;
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (_mouse_down == true)
            {
                // Leaving the control ends the drag without the glide.
                _mouse_down = false;
            }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (_mouse_down == true)
            {
                _mouse_down = false;
                int dx = _mouse_down_point.X - e.Location.X + _scroll_offset.X;
                // If the pointer moved less than 2 pixels on both axes since the previous move,
                // the final position is set and no glide follows.
                if (Math.Abs(_old_last_point.X - e.Location.X) < 2)
                {
                    if (Math.Abs(_old_last_point.Y - e.Location.Y) < 2)
                    {
                        int dy = _mouse_down_point.Y - e.Location.Y + _scroll_offset.Y;
                        _SetPositionMethod.Invoke(this, new object[] { new Point(dx, dy) });
                        return;
                    }
                }
                // The glide runs only for a mainly vertical release. A mainly horizontal release
                // leaves the position from the last move.
                if (Math.Abs(_old_last_point.Y - e.Location.Y) > Math.Abs(_old_last_point.X - e.Location.X))
                {
                    int dy = _mouse_down_point.Y - e.Location.Y + _scroll_offset.Y;
                    if (e.Location.Y > _old_last_point.Y)
                    {
                        // The glide shrinks the last step by one pixel per pass. A 5-pixel
                        // downward step lowers dy by 5, 4, 3, 2, 1 and 0, with 10 ms pauses and
                        // message pumping so each position is painted. Passes that would leave dy
                        // negative are skipped.
                        for (int n = e.Location.Y - _old_last_point.Y; n >= 0; n += -1)
                        {
                            dy = dy - n;
                            if (dy >= 0)
                            {
                                Application.DoEvents();
                                _SetPositionMethod.Invoke(this, new object[] { new Point(dx, dy) });
                                Thread.Sleep(10);
                                Application.DoEvents();
                            }
                        }
                    }
                    else
                    {
                        // For an upward release n runs from the negative step up to 0, so dy grows
                        // by the same shrinking amounts.
                        for (int n = e.Location.Y - _old_last_point.Y; n <= 0; n += 1)
                        {
                            dy = dy - n;
                            if (dy >= 0)
                            {
                                Application.DoEvents();
                                _SetPositionMethod.Invoke(this, new object[] { new Point(dx, dy) });
                                Thread.Sleep(10);
                                Application.DoEvents();
                            }
                        }
                    }
                }
            }
        }
    }
}
