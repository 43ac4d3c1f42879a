/*
 * Converts between the library's Date fields and .NET DateTime. GetUtcDate copies DateTime fields
 * into a Date, and GetLocalDate turns a Date back into local time.
 */
using System;

namespace pdftron.PDF.Tools.Utilities
{
    public class Utils
    {
        public static DateTime GetLocalDate(Date utcDate)
        {
            DateTime utcDateTime;
            if (utcDate is null)
                return default(DateTime).ToLocalTime();
            utcDateTime = new DateTime(utcDate.year, utcDate.month, utcDate.day, utcDate.hour, utcDate.minute, utcDate.second, DateTimeKind.Utc);
            DateTime localLocalTime = utcDateTime.ToLocalTime();
            // The result is also shifted back by UT_hour hours. For example, 12:00 with UT_hour 2
            // on a UTC+1 machine gives 13:00, then 11:00.
            localLocalTime = localLocalTime.Subtract(new TimeSpan(0, utcDate.UT_hour, 0, 0));
            return localLocalTime;
        }

        /// <summary>
        /// Returns a Date which is equivalent to DateTime.UtcNow
        /// </summary>
        public static Date GetUtcDate()
        {
            var utcNow = DateTime.UtcNow;
            return GetUtcDate(utcNow);
        }

        /// <summary>
        /// Returns a Date which is equivalent to the given DateTime
        /// </summary>
        public static Date GetUtcDate(DateTime date)
        {
            // The Kind of the DateTime is not checked, so the fields are copied exactly as given.
            return new Date((short)date.Year, (byte)date.Month, (byte)date.Day, (byte)date.Hour,
                (byte)date.Minute, (byte)date.Second);
        }
    }
}
