/*
 * A MonthCalendar that marks holidays by painting over the finished calendar after each WM_PAINT.
 * Holiday dates are loaded per year from FeiertagLogic.GetHolidayDates. They are filtered to the
 * dates on display when the control is created and whenever the date changes. Painting turns each
 * visible holiday into a grid cell: the weekday of the first displayed date gives a cell offset,
 * and row positions are found once by hit-testing down the middle of the control. Each overlay is
 * drawn at once and again when a 200 ms one-shot timer fires, and any failure while drawing is
 * swallowed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace galvolin.ui
{
    public class XPMonthCalendar : MonthCalendar
    {
        #region private fields
        /// <summary>
        /// Year whose holidays are loaded; a different year triggers a reload.
        /// </summary>
        private int _year;
        /// <summary>
        /// Month treated as the current one when placing cells. It is set on each date change and
        /// otherwise derived from the display range during painting.
        /// </summary>
        private int _act_month;

        List<DateTime> _holidays = null;
        /// <summary>
        /// Holidays that fall inside the last display range; only these are drawn.
        /// </summary>
        private List<DateTime> _visibleHolidaysDates;
        #endregion

        public XPMonthCalendar()
        {
            this.Margin = new Padding(0);
           
            Application.EnableVisualStyles();
        }

        #region protected overrides and instance methods
        /// <summary>
        /// Horizontal middle of the control, taken once at creation; every hit test below uses this
        /// x.
        /// </summary>
        int w2;
        /// <summary>
        /// Cell index of the first displayed date, counted from the top-left of the grid.
        /// </summary>
        int offset;
        /// <summary>
        /// 1 when week numbers are shown, which adds a column at the left.
        /// </summary>
        int sw;
        SelectionRange calendarRange;
        int dayBoxWidth;
        int dayBoxHeight;
        /// <summary>
        /// Y of the top of the first week row and of the bottom of the last one. A value of 0 means
        /// the layout has not been measured yet.
        /// </summary>
        int firstWeekPosition;
        int lastWeekPosition;
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            w2 = Width / 2;
            // Loads the current year when the control is created, so the first paint has a list.
            init_holidays(DateTime.Today.Year);
        }

        protected override void OnDateChanged(DateRangeEventArgs drevent)
        {
            base.OnDateChanged(drevent);

            // The month of the new start date becomes the month used for placing cells.
            _act_month = drevent.Start.Month;
            init_holidays(drevent.Start.Year);
        }


        private void init_holidays(int year)
        {
            // Reloads from FeiertagLogic only when the year changes or no holidays are cached;
            // otherwise only the visible subset is rebuilt.
            if (_year != year || _holidays == null || _holidays.Count == 0)
            {
                _year = year;
                _holidays = FeiertagLogic.GetHolidayDates(_year);

                _visibleHolidaysDates = new List<DateTime>();
            }

            // GetDisplayRange(false) covers every date shown, including leading and trailing days
            // of neighbouring months.
            calendarRange = GetDisplayRange(false);
            if(_visibleHolidaysDates == null)
            {
                _visibleHolidaysDates = new List<DateTime>();
            }
            else
            {
                _visibleHolidaysDates.Clear();
            }

            foreach (DateTime item in _holidays)
            {
                if (item >= calendarRange.Start && item <= calendarRange.End)
                {
                    _visibleHolidaysDates.Add(item);
                }
            }

            // sw is refreshed only here, so a change to ShowWeekNumbers takes effect after the
            // next creation or date change.
            sw = ShowWeekNumbers ? 1 : 0;


        }

        protected override void WndProc(ref System.Windows.Forms.Message m)
        {
            // The calendar paints itself first, then the overlay is drawn on top.
            base.WndProc(ref m);

            // handle the WM_PAINT Message
            const Int32 WM_PAINT = 0xF;
            switch (m.Msg)
            {
                case WM_PAINT:
                    PaintHollidays();
                    m.Result = IntPtr.Zero;
                    break;
            }
        }

        /// <summary>
        /// Holiday list of the last loaded year; null until the control has been created.
        /// </summary>
        public List<DateTime> Holidays
        {
            get { return _holidays; }
        }

        private Timer paintTimer;
        protected void PaintHollidays()
        {
            // The direct call disables the timer and the lines below enable it again, so each
            // paint restarts the 200 ms wait before one more overlay pass.
            PaintTimer_Tick(this, EventArgs.Empty); // paint without waiting
            if (paintTimer == null)
            {
                paintTimer = new Timer { Interval = 200 };
                paintTimer.Tick += PaintTimer_Tick;
            }

            paintTimer.Enabled = true;
        }

        private void PaintTimer_Tick(object sender, EventArgs e)
        {
            // The tick disables its timer, so it fires once per arming.
            if (paintTimer != null)
            {
                paintTimer.Enabled = false;
            }

            // Any exception while drawing is swallowed, for example the null holiday list before
            // the control has been created.
            try
            {
                using (Graphics g = this.CreateGraphics())
                {
                    // Nothing is drawn when there are no holidays or when the probe point at x w2,
                    // y 35 lies on a date cell.
                    if (_holidays.Count > 0 && this.HitTest(w2, 35).HitArea != HitArea.Date)
                    {
                        offset = 0;



                        // The offset is computed only when MinDate lies after 1770; otherwise it
                        // stays 0.
                        if (MinDate.Year > 1770)
                        {
                            calendarRange = GetDisplayRange(false);
                            // If no date change has set the month yet, a display spanning at least
                            // two months within one year uses the month after the first. For
                            // example, 29 Jan to 10 Mar gives February; otherwise the first month
                            // is used.
                            if (_act_month == 0)
                            {
                                if (calendarRange.End.Year == calendarRange.Start.Year && calendarRange.End.Month - calendarRange.Start.Month >= 2)
                                {
                                    _act_month = calendarRange.Start.Month + 1;
                                }
                                else
                                {
                                    _act_month = calendarRange.Start.Month;
                                }
                            }
                            int d = 0;
                            // d is the weekday of the first displayed date with Monday as 0, its
                            // column in a Monday-first grid.
                            switch (calendarRange.Start.DayOfWeek)
                            {
                                case DayOfWeek.Monday:
                                    d = 0;
                                    break;
                                case DayOfWeek.Tuesday:
                                    d = 1;
                                    break;
                                case DayOfWeek.Wednesday:
                                    d = 2;
                                    break;
                                case DayOfWeek.Thursday:
                                    d = 3;
                                    break;
                                case DayOfWeek.Friday:
                                    d = 4;
                                    break;
                                case DayOfWeek.Saturday:
                                    d = 5;
                                    break;
                                case DayOfWeek.Sunday:
                                    d = 6;
                                    break;
                            }

                            if (calendarRange.Start.Month == _act_month)
                            {
                                // When the range starts inside the current month, whole weeks
                                // before its start day are counted: a start day of 15 adds (15 /
                                // 7) * 7 = 14 cells.
                                offset = (calendarRange.Start.Day / 7) * 7;

                                int wd = 0;
                                DateTime firstDayActMonth = new DateTime(calendarRange.Start.Year, calendarRange.Start.Month, 1);
                                switch (firstDayActMonth.DayOfWeek)
                                {
                                    case DayOfWeek.Monday:
                                        wd = 0;
                                        break;
                                    case DayOfWeek.Tuesday:
                                        wd = 1;
                                        break;
                                    case DayOfWeek.Wednesday:
                                        wd = 2;
                                        break;
                                    case DayOfWeek.Thursday:
                                        wd = 3;
                                        break;
                                    case DayOfWeek.Friday:
                                        wd = 4;
                                        break;
                                    case DayOfWeek.Saturday:
                                        wd = 5;
                                        break;
                                    case DayOfWeek.Sunday:
                                        wd = 6;
                                        break;
                                }

                                // One more row is added when the month's first day falls more than
                                // one column after the first displayed date, e.g. d 0 and wd 2.
                                if (wd > (d + 1))
                                {
                                    offset += 7;
                                }
                            }

                            // For a range that starts on a Wednesday in the previous month, only d
                            // is added, so offset becomes 2.
                            offset += d;
                        }


                        bool first_day_of_week = false;
                        // The layout is measured once; later paints reuse the stored positions and
                        // box sizes.
                        if (lastWeekPosition == 0)
                        {
                            lastWeekPosition = this.Height;
                            // Walks down the middle column. The first row after the weekday-name
                            // band marks the top of the first week, and the row just above the
                            // TodayLink area marks the bottom of the last week.
                            for (int i = 0; i < this.Height; i++)
                            {
                                HitArea ha = this.HitTest(w2, i).HitArea;

                                if (firstWeekPosition == 0)
                                {
                                    if (!first_day_of_week)
                                    {
                                        if (ha == HitArea.DayOfWeek)
                                            first_day_of_week = true;
                                    }
                                    else if (ha != HitArea.DayOfWeek)
                                        firstWeekPosition = i + 1; //1.Woche beginnt hier
                                }
                                // Bottom of the calendar
                                else if (ha == HitArea.TodayLink)
                                {
                                    lastWeekPosition = i - 1; // die letzte Woche im Monat ist hier zu Ende und die erste in der noch nicht sichtbaren Reihe beginnt
                                    break;
                                }

                            }


                            // lastWeekPosition starts as the control height, so this fallback
                            // applies only when that height is 0.
                            if (lastWeekPosition == 0)
                            {
                                lastWeekPosition = this.Height - 6;
                            }

                            // A width of 180 without week numbers gives 180 / 7 - 1 = 24 pixels
                            // per cell. A band from y 50 to 140 gives 90 / 6 + 1 = 16 pixels per
                            // row for six week rows.
                            dayBoxWidth = (this.Width / (sw + 7)) - 1;
                            dayBoxHeight = (int)((lastWeekPosition - firstWeekPosition) / 6f) + 1;

                        }

                        if (firstWeekPosition > 0 && lastWeekPosition > 0)
                        {
                            foreach (DateTime item in _visibleHolidaysDates)
                            {
                                if (item.Date >= calendarRange.Start && item.Date <= calendarRange.End)
                                {
                                    // With offset 2, a holiday 10 days after the range start is
                                    // cell 12: column 5 (plus one with week numbers) and row 1.
                                    int diffday = (item - calendarRange.Start).Days + offset;
                                    Rectangle wbox = new Rectangle((diffday % 7 + sw) * (dayBoxWidth) + 5,
                                        (int)(firstWeekPosition + (diffday / 7) * dayBoxHeight), dayBoxWidth, dayBoxHeight);

                                    // Holidays inside the current selection or under the mouse
                                    // pointer get the selected brush.
                                    if (item >= this.SelectionRange.Start && item <= this.SelectionRange.End ||
                                        wbox.Contains(PointToClient(MousePosition)))
                                        g.FillRectangle(UIGlobalVars.WarningBrushSelected, wbox);
                                    else
                                        g.FillRectangle(UIGlobalVars.WarningBrush, wbox);

                                    // The day number is drawn in red, right-aligned in the filled
                                    // box after moving the box 2 pixels to the left.
                                    wbox.Offset(-2, 0);
                                    TextRenderer.DrawText(g,
                                        item.Day.ToString(),
                                        Font, wbox, Color.Red, TextFormatFlags.Right | TextFormatFlags.VerticalCenter);

                                }
                            }
                        }
                    }
                }
            }
            catch
            {
            }
        }
        #endregion
    }
}
