/*
 * Entity Framework 6 context that exposes the legacy tables as DbSet properties for querying and
 * saving. Either constructor hands its string to DbContext, which resolves the connection; the
 * model is not built by Code First convention, because OnModelCreating refuses to run. Callers
 * create a context, query or change entities through the DbSets, and call SaveChanges on the same
 * instance, since change tracking lives in that instance.
 */
using System.Data.Entity;
using System.Data.Entity.Infrastructure;

namespace Selvolio.Data.Entity.Legacy
{
    public class SelvoLioContext : DbContext
    {
        /// <summary>
        /// The "name=" prefix makes Entity Framework look the string up only among configured
        /// connection strings; if no entry called SelvoLioContext exists, construction fails
        /// instead of falling back to a convention-created database.
        /// </summary>
        public SelvoLioContext()
            : base("name=SelvoLioContext")
        {
        }

        /// <summary>
        /// Entity Framework calls this only when it has to build the model from code; the exception
        /// stops that, so a connection must carry its own model metadata, for example an entity
        /// connection string pointing at an EDMX model.
        /// </summary>
        protected override void OnModelCreating(DbModelBuilder modelBuilder)
        {
            throw new UnintentionalCodeFirstException();
        }

        /// <summary>
        /// Each property is virtual with a public setter, so DbContext fills it when the context is
        /// constructed and a test double can override it.
        /// </summary>
        public virtual DbSet<tblAdressen> tblAdressen { get; set; }
        public virtual DbSet<tblAdressenAnsprechpartner> tblAdressenAnsprechpartner { get; set; }
        public virtual DbSet<tblAdressenBankverbindungen> tblAdressenBankverbindungen { get; set; }
        public virtual DbSet<tblAdressenHistorie> tblAdressenHistorie { get; set; }
        public virtual DbSet<tblAdressenVersionsgeschichte> tblAdressenVersionsgeschichte { get; set; }
        public virtual DbSet<tblAdressenVertreter> tblAdressenVertreter { get; set; }
        public virtual DbSet<tblAkten> tblAkten { get; set; }
        public virtual DbSet<tblAktenAufgaben> tblAktenAufgaben { get; set; }
        public virtual DbSet<tblAktenBeteiligte> tblAktenBeteiligte { get; set; }
        public virtual DbSet<tblAktenHistorie> tblAktenHistorie { get; set; }
        public virtual DbSet<tblAktenLaufendeNummern> tblAktenLaufendeNummern { get; set; }
        public virtual DbSet<tblAktenSachbearbeiter> tblAktenSachbearbeiter { get; set; }
        public virtual DbSet<tblAktenStundensaetze> tblAktenStundensaetze { get; set; }
        public virtual DbSet<tblAktenWiedervorlagen> tblAktenWiedervorlagen { get; set; }
        public virtual DbSet<tblFibuSozienAnteile> tblFibuSozienAnteile { get; set; }
        public virtual DbSet<tblKosten> tblKosten { get; set; }
        public virtual DbSet<tblAktenSchilder> tblAktenSchilder { get; set; }
        public virtual DbSet<tblFibuUnterakte> tblFibuUnterakte { get; set; }
        public virtual DbSet<tblKostenDetails> tblKostenDetails { get; set; }
        public virtual DbSet<VERSION> VERSION { get; set; }
        public virtual DbSet<ZvBuchungen> ZvBuchungen { get; set; }
        public virtual DbSet<ZvFokoBeteiligte> ZvFokoBeteiligte { get; set; }
        public virtual DbSet<ZvFokoStammdaten> ZvFokoStammdaten { get; set; }
        public virtual DbSet<ZvForderungskonten> ZvForderungskonten { get; set; }
        public virtual DbSet<ZvGebuehrendetails> ZvGebuehrendetails { get; set; }
        public virtual DbSet<ZvHfAbtretungsdetails> ZvHfAbtretungsdetails { get; set; }
        public virtual DbSet<ZvHfDetails> ZvHfDetails { get; set; }
        public virtual DbSet<ZvHfMietdetails> ZvHfMietdetails { get; set; }
        public virtual DbSet<ZvHfVerbraucherkreditdetails> ZvHfVerbraucherkreditdetails { get; set; }
        public virtual DbSet<ZvHfVertragsdetails> ZvHfVertragsdetails { get; set; }
        public virtual DbSet<ZvHfZyklusdetails> ZvHfZyklusdetails { get; set; }
        public virtual DbSet<ZvPkaBeteiligte> ZvPkaBeteiligte { get; set; }
        public virtual DbSet<ZvSalden> ZvSalden { get; set; }
        public virtual DbSet<ZvSaldenbeteiligte> ZvSaldenbeteiligte { get; set; }
        public virtual DbSet<ZvZahlungsdetails> ZvZahlungsdetails { get; set; }
        public virtual DbSet<ZvZinsdetails> ZvZinsdetails { get; set; }
        /// <summary>
        /// The argument may be a full connection string or a "name=" entry; because OnModelCreating
        /// throws, it must still supply model metadata.
        /// </summary>
        public SelvoLioContext(string connectionString) : base(connectionString)
        {
        }
    }
}
