/*
 * Holds one log row tied to an event and a calendar by non-nullable Guids. SyncJobKey is a
 * nullable int, the same type as Jobs.JobKey, with no navigation property.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class EventSyncLog
{
    public System.Guid EventUid { get; set; }
    public System.Guid CalendarUid { get; set; }
    public string CalendarProviderId { get; set; }
    public string RemoteCalendarName { get; set; }
    public System.DateTime DateCreated { get; set; }
    public Nullable<int> SyncJobKey { get; set; }
    public string Comment { get; set; }
    public byte ChangeType { get; set; }
    public byte[] Zeitstempel { get; set; }
    public int EventSyncLogId { get; set; }
}
