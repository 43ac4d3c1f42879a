/*
 * Holds one calendar row and four child collections whose rows carry the same int CalendarId. The
 * constructor fills each collection with an empty HashSet, so code can add children to a new
 * instance without a null check.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;
using System.Collections.Generic;

public class Calendars
{
    public Calendars()
    {
        this.Attendees = new HashSet<Attendees>();
        this.Events = new HashSet<Events>();
        this.RecurrenceRules = new HashSet<RecurrenceRules>();
        this.Reminders = new HashSet<Reminders>();
    }

    public int CalendarId { get; set; }
    public Nullable<System.Guid> Uid { get; set; }
    public string CalendarName { get; set; }
    public Nullable<int> UserId { get; set; }
    public byte CalendarType { get; set; }
    public string Owner { get; set; }
    public byte[] EncryptionKey { get; set; }
    public Nullable<System.Guid> RaUserGuid { get; set; }
    /// <summary>
    /// Deleted is a nullable bool, so readers must treat null separately from false.
    /// </summary>
    public Nullable<bool> Deleted { get; set; }
    public byte[] Zeitstempel { get; set; }

    public virtual ICollection<Attendees> Attendees { get; set; }
    public virtual ICollection<Events> Events { get; set; }
    public virtual ICollection<RecurrenceRules> RecurrenceRules { get; set; }
    public virtual ICollection<Reminders> Reminders { get; set; }
}
