/*
 * Holds one SMS reminder with its own int Id. EventUid is nullable, so a row can exist with no
 * event, and SmsSendStatus and SmsSendError hold a send status and error text.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class SmsReminders
{
    public int Id { get; set; }
    public Nullable<System.Guid> EventUid { get; set; }
    public string Phone { get; set; }
    public System.DateTime OccurrenceDateTime { get; set; }
    public System.DateTime ReminderDateTime { get; set; }
    public Nullable<System.Guid> SmsPendingId { get; set; }
    public Nullable<int> SmsSendStatus { get; set; }
    public string SmsSendError { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual Events Events { get; set; }
}
