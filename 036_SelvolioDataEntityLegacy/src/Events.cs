/*
 * Holds one event row, tied to its calendar by CalendarId and to child attendees, SMS reminders,
 * recurrence rules and reminders through collections. The constructor creates each collection as
 * an empty HashSet, so a new Events can take children at once. Attendees, SmsReminders,
 * RecurrenceRules and Reminders do not override Equals, so a set drops a second add of the same
 * instance but keeps two distinct instances with equal values. Each bool property here is
 * nullable, so null is a third state next to true and false.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;
using System.Collections.Generic;

public class Events
{
    public Events()
    {
        this.Attendees = new HashSet<Attendees>();
        this.SmsReminders = new HashSet<SmsReminders>();
        this.RecurrenceRules = new HashSet<RecurrenceRules>();
        this.Reminders = new HashSet<Reminders>();
    }

    public System.Guid EventUid { get; set; }
    public int CalendarId { get; set; }
    public string ICalUid { get; set; }
    /// <summary>
    /// StartDateTime is required while EndDateTime may be null, and nothing here checks that the
    /// end comes after the start.
    /// </summary>
    public System.DateTime StartDateTime { get; set; }
    public Nullable<System.DateTime> EndDateTime { get; set; }
    public string Aktennummer { get; set; }
    public string Aktenkurzbezeichnung { get; set; }
    public string PoolName { get; set; }
    public string Subject { get; set; }
    public string Summary { get; set; }
    public string Location { get; set; }
    public Nullable<bool> IsAlldayEvent { get; set; }
    public Nullable<int> Revision { get; set; }
    public Nullable<bool> IsGerichtstermin { get; set; }
    public string GerichtName { get; set; }
    public string Gerichtsaktenzeichen { get; set; }
    public Nullable<bool> IsPresenceRequired { get; set; }
    public string Room { get; set; }
    public Nullable<System.DateTime> OriginalStartDateTime { get; set; }
    public byte Status { get; set; }
    public Nullable<byte> BusyStatus { get; set; }
    public Nullable<System.Guid> RecurrenceRootUid { get; set; }
    public string Categories { get; set; }
    public string Notes { get; set; }
    public Nullable<System.DateTime> CreatedDateTime { get; set; }
    public string CreatedBy { get; set; }
    public Nullable<System.DateTime> ChangedDateTime { get; set; }
    public string ChangedBy { get; set; }
    public Nullable<bool> IsDeleted { get; set; }
    public string MoveParams { get; set; }
    public string Options { get; set; }
    public byte[] Zeitstempel { get; set; }

    public virtual Calendars Calendars { get; set; }
    public virtual ICollection<Attendees> Attendees { get; set; }
    public virtual ICollection<SmsReminders> SmsReminders { get; set; }
    public virtual ICollection<RecurrenceRules> RecurrenceRules { get; set; }
    public virtual ICollection<Reminders> Reminders { get; set; }
}
