/*
 * Holds one calendar's identifiers and round-trips them through a single string. ToString joins
 * the five fields with SEPARATOR in the order ID, name, user number, user GUID, RMO number. Parse
 * splits on that same character and reads the parts back in that order, so the two methods must
 * change together.
 */
using System;

namespace SELVOLIO.Central
{
    public class RMCalendarInfo
    {
        public const string SEPARATOR = "ɕ";

        public int CalendarID { get; set; } = default;

        public string Name { get; set; } = default;

        public int RMUserNumber { get; set; } = default;

        public string RMUserRMONumber { get; set; } = default;

        public Guid RMUserGuid { get; set; } = default;


        public RMCalendarInfo() { }

        public RMCalendarInfo(int calendarID, string name, int rmUserNumber, Guid rmUserGuid, string rmUserRMONumber)
        {
            CalendarID = calendarID;
            Name = name;
            RMUserNumber = rmUserNumber;
            RMUserGuid = rmUserGuid;
            RMUserRMONumber = rmUserRMONumber;
        }


        public static RMCalendarInfo Parse(string value)
        {
            RMCalendarInfo result = null;

            // Any part count other than five returns null, including extra parts caused by
            // SEPARATOR appearing inside a field value. A malformed GUID part makes new Guid
            // throw.
            string[] parts = value.Split(SEPARATOR.ToCharArray());

            if (parts.Length != 5)
                return result;

            result = new RMCalendarInfo(
                SA.Core.Util.ToInt(parts[0]),
                parts[1],
                SA.Core.Util.ToInt(parts[2]),
                new Guid(parts[3]),
                parts[4]);

            return result;
        }

        public override string ToString()
        {
            // For example, CalendarID 3, Name "Team" and user number 7 give
            // "3ɕTeamɕ7ɕ<guid>ɕ<rmo>". The GUID's default text form is one that new Guid accepts
            // again in Parse.
            string formatter = "{0}\0{1}\0{2}\0{3}\0{4}".Replace("\0", SEPARATOR);
            return string.Format(formatter, CalendarID, Name, RMUserNumber, RMUserGuid, RMUserRMONumber);
        }
    }
}
