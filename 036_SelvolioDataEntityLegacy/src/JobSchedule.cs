/*
 * Pairs one job and one workplace by JobKey and WorkplaceId, adding a ScheduledTime and an int
 * Interval.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;

public class JobSchedule
{
    public int JobKey { get; set; }
    public int WorkplaceId { get; set; }
    public System.DateTime ScheduledTime { get; set; }
    public int Interval { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual Jobs Jobs { get; set; }
    public virtual Workplaces Workplaces { get; set; }
}
