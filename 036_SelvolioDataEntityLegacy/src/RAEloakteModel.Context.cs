/*
 * Database-first EF6 context for the archive database, exposing its tables as DbSet properties,
 * VERSION among them. The parameterless constructor uses the configured connection string named
 * RaEloakteContext. The string constructor takes a full EntityClient string such as
 * LibFactory.GetEloAkteConnectionString returns.
 */
namespace Selvolio.Data.Entity.Legacy
{
    using System.Data.Entity;
    using System.Data.Entity.Infrastructure;
    
    public class RaEloakteContext : DbContext
    {
        public RaEloakteContext()
            : base("name=RaEloakteContext")
        {
        }
    
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            // EF calls this only when it would build the model by Code First, which happens when
            // the connection string carries no model metadata. Throwing makes that case fail at
            // once instead of inferring a model from the classes.
            throw new UnintentionalCodeFirstException();
        }
    
        public virtual DbSet<tblElo__Attachments> tblElo__Attachments { get; set; }
        public virtual DbSet<tblElo__Knoten> tblElo__Knoten { get; set; }
        public virtual DbSet<tblElo__WebAccess> tblElo__WebAccess { get; set; }
        public virtual DbSet<tblElo__WebOffice> tblElo__WebOffice { get; set; }
        public virtual DbSet<tblElo__WebOfficeAkten> tblElo__WebOfficeAkten { get; set; }
        public virtual DbSet<tblElo_AktenArchiv> tblElo_AktenArchiv { get; set; }
        public virtual DbSet<tblElo_Betreff> tblElo_Betreff { get; set; }
        public virtual DbSet<tblElo_Verfuegt> tblElo_Verfuegt { get; set; }
        public virtual DbSet<tblElo_VT_Wort> tblElo_VT_Wort { get; set; }
        public virtual DbSet<tblElo_WebAkte> tblElo_WebAkte { get; set; }
        public virtual DbSet<tblElo_Knoten> tblElo_Knoten { get; set; }
        public virtual DbSet<tblElo_Text> tblElo_Text { get; set; }
        public virtual DbSet<tblElo_TreeNodes> tblElo_TreeNodes { get; set; }
        public virtual DbSet<tblElo_VT_IDX> tblElo_VT_IDX { get; set; }
        public virtual DbSet<tblElo_WebAccess> tblElo_WebAccess { get; set; }
        public virtual DbSet<tblElo_WebOffice> tblElo_WebOffice { get; set; }
        public virtual DbSet<VERSION> VERSION { get; set; }
        public RaEloakteContext(string connectionString) : base(connectionString)
        {
        }
    }
}
