/*
 * Holds one attendee entry as plain settable properties, tied to its event by the EventUid plus
 * CalendarId pair; the Calendars and Events references stay null until something assigns them.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class Attendees
{
    public System.Guid EventUid { get; set; }
    public int CalendarId { get; set; }
    public string AttendeeId { get; set; }
    public string CommonName { get; set; }
    public Nullable<byte> Role { get; set; }
    public Nullable<byte> Status { get; set; }
    public Nullable<byte> CUType { get; set; }
    public Nullable<int> Adressnummer { get; set; }
    public byte[] Zeitstempel { get; set; }
    public int AttendeeRowId { get; set; }
    
    public virtual Calendars Calendars { get; set; }
    public virtual Events Events { get; set; }
}
