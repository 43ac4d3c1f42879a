/*
 * Holds one repeat rule for an event, keyed like Attendees by EventUid plus CalendarId. Frequency,
 * Count and Interval are nullable ints, and each By field is a raw string that nothing here parses
 * or checks.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class RecurrenceRules
{
    public System.Guid EventUid { get; set; }
    public int CalendarId { get; set; }
    public Nullable<int> Frequency { get; set; }
    public Nullable<System.DateTime> EndDate { get; set; }
    public Nullable<int> Count { get; set; }
    public Nullable<int> Interval { get; set; }
    public string ByDay { get; set; }
    public string ByWeekNo { get; set; }
    public string ByMonthDay { get; set; }
    public string ByMonth { get; set; }
    public string ByYearDay { get; set; }
    public string BySetPos { get; set; }
    public byte[] Zeitstempel { get; set; }
    public int RecurrenceRuleId { get; set; }
    
    public virtual Calendars Calendars { get; set; }
    public virtual Events Events { get; set; }
}
