/*
 * Holds one job that joins a local and a remote calendar, each given by a provider id, a URL and a
 * name. The constructor creates empty JobSchedule and WorkplaceJobs sets, while the single
 * OutlookJobDetails reference stays null until it is assigned.
 */
namespace Selvolio.Data.Entity.Legacy;

using System;
using System.Collections.Generic;

public class Jobs
{
    public Jobs()
    {
        this.JobSchedule = new HashSet<JobSchedule>();
        this.WorkplaceJobs = new HashSet<WorkplaceJobs>();
    }

    public int JobKey { get; set; }
    public string LocalCalendarProviderId { get; set; }
    public string LocalCalendarUrl { get; set; }
    public string LocalCalendarName { get; set; }
    public string RemoteCalendarProviderId { get; set; }
    public string RemoteCalendarUrl { get; set; }
    public string RemoteCalendarName { get; set; }
    public string Channel { get; set; }
    /// <summary>
    /// LastSyncDate is nullable, so readers must handle a job with no date set.
    /// </summary>
    public Nullable<System.DateTime> LastSyncDate { get; set; }
    public string Options { get; set; }
    public byte[] Zeitstempel { get; set; }
    
    public virtual OutlookJobDetails OutlookJobDetails { get; set; }
    public virtual ICollection<JobSchedule> JobSchedule { get; set; }
    public virtual ICollection<WorkplaceJobs> WorkplaceJobs { get; set; }
}
