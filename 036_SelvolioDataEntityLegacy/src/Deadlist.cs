/*
 * Holds one flat entry with string ItemId and CalendarId and an ItemTime that cannot be null, with
 * no navigation properties.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class Deadlist
{
    public int Id { get; set; }
    public string ItemId { get; set; }
    public string CalendarId { get; set; }
    public string Name { get; set; }
    public System.DateTime ItemTime { get; set; }
    public int BenutzerNr { get; set; }
    public byte[] Zeitstempel { get; set; }
}
