/*
 * Records one change entry as flat data. CalendarId and Aktennummer are strings here, and no
 * navigation property links the entry to a calendar or an event.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class ChangeItems
{
    public int ChangeId { get; set; }
    public string Summary { get; set; }
    public byte ChangeType { get; set; }
    public string CreatedBy { get; set; }
    public Nullable<System.DateTime> CreatedDateTime { get; set; }
    public string Computer { get; set; }
    public string Comment { get; set; }
    public string CalendarId { get; set; }
    public string ItemData { get; set; }
    public string Aktennummer { get; set; }
    public byte[] Zeitstempel { get; set; }
}
