/*
 * Database-first EF6 context for the calendar database, listing its tables as DbSet properties,
 * including Workplaces, WorkplaceJobs and XDataSyncJobs. Use the parameterless constructor with a
 * configured RaKalenderContext connection string, or pass the EntityClient string from
 * LibFactory.GetKalenderConnectionString.
 */
namespace Selvolio.Data.Entity.Legacy
{
    using System.Data.Entity;
    using System.Data.Entity.Infrastructure;
    
    public class RaKalenderContext : DbContext
    {
        public RaKalenderContext()
            : base("name=RaKalenderContext")
        {

        }

        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // As in RaEloakteContext, reaching Code First model building throws
            // UnintentionalCodeFirstException. A plain SQL connection string given to the string
            // constructor therefore fails rather than producing an inferred model.
            throw new UnintentionalCodeFirstException();
        }
    
        public virtual DbSet<Calendars> Calendars { get; set; }
        public virtual DbSet<ChangeItems> ChangeItems { get; set; }
        public virtual DbSet<Deadlist> Deadlist { get; set; }
        public virtual DbSet<Events> Events { get; set; }
        public virtual DbSet<Jobs> Jobs { get; set; }
        public virtual DbSet<JobSchedule> JobSchedule { get; set; }
        public virtual DbSet<OutlookJobDetails> OutlookJobDetails { get; set; }
        public virtual DbSet<SmsReminders> SmsReminders { get; set; }
        public virtual DbSet<WorkplaceJobs> WorkplaceJobs { get; set; }
        public virtual DbSet<Workplaces> Workplaces { get; set; }
        public virtual DbSet<XDataSyncJobs> XDataSyncJobs { get; set; }
        public virtual DbSet<Attendees> Attendees { get; set; }
        public virtual DbSet<EventSyncLog> EventSyncLog { get; set; }
        public virtual DbSet<RecurrenceRules> RecurrenceRules { get; set; }
        public virtual DbSet<Reminders> Reminders { get; set; }
        public virtual DbSet<SchemaVersion> SchemaVersion { get; set; }
        public RaKalenderContext(string connectionString) : base( connectionString )
        {
        }
    }
}
