/*
 * Holds one reminder for an event with both a nullable AbsoluteDate and a nullable long Offset.
 * The type itself neither requires one of them nor forbids setting both.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class Reminders
{
    public System.Guid EventUid { get; set; }
    public int CalendarId { get; set; }
    public Nullable<System.DateTime> AbsoluteDate { get; set; }
    public Nullable<long> Offset { get; set; }
    public byte Related { get; set; }
    public Nullable<byte> Action { get; set; }
    public byte[] Zeitstempel { get; set; }
    public int ReminderId { get; set; }
    
    public virtual Calendars Calendars { get; set; }
    public virtual Events Events { get; set; }
}
