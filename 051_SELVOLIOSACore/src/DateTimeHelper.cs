/*
 * Static date utilities on DateTime and the current culture: interval differences, week bounds and
 * numbers, range tests, parsing with fallbacks and year conversions. IsSameWeek and IsDateLastWeek
 * build on GetFirstDateOfWeek and GetLastDateOfWeek. DateDiff truncates TimeSpan totals to whole
 * units through Fix. Results depend on the thread culture and, for AdjustUTC and IsDateLastWeek,
 * on the local clock.
 */
using System;
using Microsoft.VisualBasic;

namespace SELVOLIO.SA.Core
{
    public class DateTimeHelper {

        /// <summary>
        /// Year and Month count calendar boundaries and ignore day and time, so 31 Dec 2020 to 1
        /// Jan 2021 gives 1 of each. The other intervals count whole elapsed units, so 36 hours
        /// gives 1 day. Any interval not listed falls through to seconds.
        /// </summary>
        public static long DateDiff(DateInterval interval, DateTime date1, DateTime date2) {
            TimeSpan span = date2 - date1;
            switch (interval) {
                case DateInterval.Year:
                    return date2.Year - date1.Year;

                case DateInterval.Month:
                    return ((date2.Month - date1.Month) + (12 * (date2.Year - date1.Year)));

                // Whole weeks: 20 days gives 20/7 = 2.
                case DateInterval.Weekday:
                    return (Fix(span.TotalDays) / 7L);

                case DateInterval.Day:
                    return Fix(span.TotalDays);

                case DateInterval.Hour:
                    return Fix(span.TotalHours);

                case DateInterval.Minute:
                    return Fix(span.TotalMinutes);
            }
            return Fix(span.TotalSeconds);
        }

        /// <summary>
        /// Steps back at most six days to the culture's first weekday and returns that day at
        /// midnight.
        /// </summary>
        public static DateTime GetFirstDateOfWeek(DateTime date) {
            while (date.DayOfWeek != System.Globalization.DateTimeFormatInfo.CurrentInfo.FirstDayOfWeek) {
                date = date.AddDays(-1D);
            }
            return date.Date;
        }

        public static DateTime GetLastDateOfWeek(DateTime date) {
            DateTime time = GetFirstDateOfWeek(date).Date;
            // The result is midnight of the last day, so IsSameWeek compares .Date to include
            // later times on that day.
            return time.AddDays(6D);
        }

        public static int GetWeekOfYear(DateTime date) {
            return System.Globalization.CultureInfo.CurrentCulture.Calendar.GetWeekOfYear(date, System.Globalization.DateTimeFormatInfo.CurrentInfo.CalendarWeekRule, System.Globalization.DateTimeFormatInfo.CurrentInfo.FirstDayOfWeek);
        }

        public static string GetWeekDayName(DateTime date) {
            return System.Globalization.DateTimeFormatInfo.CurrentInfo.GetDayName(date.DayOfWeek);
        }

        public static bool IsDate(object date) {
            bool flag = false;
            DateTime minValue = DateTime.MinValue;
            try {
                flag = (date != null) && DateTime.TryParse(date.ToString(), out minValue);
            } catch {
                flag = false;
            }
            return flag;
        }

        public static bool IsDateInRange(DateTime date, DateTime rangeStartDate, DateTime rangeEndDate) {
            try {
                return ((date >= rangeStartDate) && (date <= rangeEndDate));
            } catch {
                return false;
            }
        }

        /// <summary>
        /// Overlap test with inclusive ends: 1-10 Mar against 5-20 Mar is true because the end
        /// falls inside the range.
        /// </summary>
        public static bool IsDateInRange(DateTime startDate, DateTime endDate, DateTime rangeStartDate, DateTime rangeEndDate) {
            try {
                return (((startDate >= rangeStartDate) && (startDate <= rangeEndDate)) || (((endDate >= rangeStartDate) && (endDate <= rangeEndDate)) || (startDate <= rangeStartDate && endDate >= rangeEndDate)));

            } catch {
                return false;
            }
        }

        public static bool IsDateLastWeek(DateTime date) {
            DateTime time = date;
            // Equivalent to asking whether date lies in the week that contained today minus seven
            // days.
            return IsSameWeek(time, DateTime.Now.Date.AddDays(-7D));
        }

        public static bool IsLeapYear(int year) {
            return (((year % 4) == 0) && ((year % 100) != 0)) || ((year % 400) == 0);
        }

        public static bool IsSameMonth(DateTime date1, DateTime date2) {
            return ((date1.Year == date2.Year) ? (date1.Month == date2.Month) : false);
        }

        public static bool IsSameSecond(DateTime date1, DateTime date2) {
            // This is a tolerance, not truncation: 10:00:00.9 and 10:00:01.8 match even though
            // their whole seconds differ.
            return (Math.Abs((date1 - date2).TotalSeconds) <= 1.0);
        }

        public static bool IsSameWeek(DateTime date1, DateTime date2) {
            DateTime firstDateOfWeek = GetFirstDateOfWeek(date1);
            DateTime lastDateOfWeek = GetLastDateOfWeek(date1);
            return ((date2.Date >= firstDateOfWeek.Date) && (date2.Date <= lastDateOfWeek.Date));
        }

        public static DateTime MaxDate(DateTime date1, DateTime date2) {
            // Tick comparison ignores DateTimeKind, and a tie returns date1, as in MinDate.
            return ((date1.Ticks >= date2.Ticks) ? date1 : date2);
        }

        public static DateTime MinDate(DateTime date1, DateTime date2) {
            return ((date1.Ticks <= date2.Ticks) ? date1 : date2);
        }

        public static DateTime ToDateTime(string value, DateTime defaultValue) {
            DateTime time = defaultValue;
            if (string.IsNullOrEmpty(value))
                return time;
            // On failure TryParse leaves time at DateTime.MinValue, so the fallback has to come
            // from defaultValue.
            return DateTime.TryParse(value, out time) ? time : defaultValue;
        }

        public static string YearToTwoDigitYear(int year) {
            string str = "00";
            // Years above 99 go through the yy pattern, so 2024 gives 24; smaller ones are
            // zero-padded, so 5 gives 05.
            if (year > 99) {
                str = new DateTime(year, 1,1).ToString("yy");
            } else {
                str = string.Format("{0:D2}", year);
            }
            return str;
        }

        public static int YearToFourDigitYear(int year) {
            // A two-digit 24 becomes 2024 under the default Gregorian two-digit window;
            // three-digit years come back unchanged.
            if (year.ToString().Length < 4) {
                System.Globalization.Calendar gregorianCalendar = new System.Globalization.GregorianCalendar();
                year = gregorianCalendar.ToFourDigitYear(year);
            }
            return year;
        }


        public static DateTime AdjustUTC(DateTime utcDate) {
            DateTime now = DateTime.Now;
            // Uses the offset in effect now rather than at utcDate, and the result keeps utcDate's
            // Kind.
            TimeSpan span = (TimeSpan)(now - now.ToUniversalTime());
            return (DateTime)(utcDate + span);
        }

        private static long Fix(double number) {
            // Truncates toward zero: 2.7 gives 2 and -2.7 gives -2.
            return ((number >= 0.0) ? ((long)Math.Floor(number)) : ((long)Math.Ceiling(number)));
        }
    }
}
