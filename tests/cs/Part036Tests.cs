/*
 * Checks the Entity Framework connection strings and models that LibFactory builds from a runtime
 * whose registry points at a temporary copy of start/data/ra. The static constructor writes the
 * registry values and reads the workstation settings before any test; it leaves those values set.
 * Tests that change modVariablen fields restore them in finally blocks, because other tests read
 * the same global state. No SQL Server is reachable, so tests inspect generated strings and SQL
 * text, or expect opening the connection to fail.
 */
using System;
using System.Data.Entity;
using System.Data.Entity.Core;
using System.Data.Entity.Core.EntityClient;
using System.Data.Entity.Infrastructure;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using galvolin.common.contracts;
using galvolin.common.ramain;
using Selvolio.Data.Entity.Legacy;
using Xunit;

namespace Tests.Cs
{
    public class Part036Tests
    {
        static Part036Tests()
        {
            // The suite set up as the start does it: the workstation's registry values point at a
            // copy of start/data/ra, then the runtime reads its settings (sql.ini: Servername=localhost).
            var source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data", "ra");
            // A GUID-named folder gives each run its own copy.
            var ra = Path.Combine(Path.GetTempPath(), "part036-" + Guid.NewGuid().ToString("N"));
            foreach (var f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                // The source prefix and one separator are cut off, keeping each file's relative
                // path below the copy.
                var dest = Path.Combine(ra, f.Substring(source.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(dest));
                File.Copy(f, dest);
            }
            var reg = new RAclsRegistry();
            // Each value is written under every spelling of its key.
            foreach (var name in new[] { "DatPath", "NetRAPath", "Datpath" }) reg.WriteUserInformationString("Global", name, Path.Combine(ra, "dat"));
            foreach (var name in new[] { "ExePath", "ExeRA", "Exera" }) reg.WriteUserInformationString("Global", name, Path.Combine(ra, "exe"));
            foreach (var name in new[] { "BenutzerNummer", "Benutzernummer" }) reg.WriteUserInformationString("Global", name, "1");
            RARuntime.Instance.RARefresh();
            Assert.True(RARuntime.Instance.RAReadPlatz_Benutzerini(), RARuntime.Instance.RAErrorString);
        }

        /// <summary>
        /// Pulls the inner SqlClient string out of an EF entity connection string, so
        /// SqlConnectionStringBuilder can parse it.
        /// </summary>
        private static string Provider(string entityString) => new EntityConnectionStringBuilder(entityString).ProviderConnectionString;

        [Fact]
        public void ConnectionStrings_NameModelDatabaseAndServer()
        {
            // The pool "x" becomes the catalog suffix: "selvolio_x". With true as the second
            // argument, MultipleActiveResultSets is on.
            var cb = new EntityConnectionStringBuilder(LibFactory.GetSelvolioConnectionString("x", true));
            Assert.Equal("System.Data.SqlClient", cb.Provider);
            Assert.Equal("res://*/SelvoLio.csdl|res://*/SelvoLio.ssdl|res://*/SelvoLio.msl", cb.Metadata);
            var sql = new SqlConnectionStringBuilder(cb.ProviderConnectionString);
            Assert.Equal("selvolio_x", sql.InitialCatalog);
            Assert.Equal(RARuntime.Instance.RAPlatz.sSQLServerName, sql.DataSource);
            Assert.True(sql.MultipleActiveResultSets);
            // The EloAkte and Kalender strings use their own models and fixed catalogs,
            // independent of the pool.
            Assert.Contains("res://*/EAkteModel.msl", LibFactory.GetEloAkteConnectionString());
            Assert.Equal("raEloAkte", new SqlConnectionStringBuilder(Provider(LibFactory.GetEloAkteConnectionString())).InitialCatalog);
            Assert.Contains("res://*/RaKalenderModel.ssdl", LibFactory.GetKalenderConnectionString());
            Assert.Equal("raKalender", new SqlConnectionStringBuilder(Provider(LibFactory.GetKalenderConnectionString())).InitialCatalog);
        }

        [Fact]
        public void DatabaseName_FollowsPoolArgumentOrPoolPath()
        {
            // An empty pool argument gives the plain catalog name.
            Assert.Contains("Initial Catalog='selvolio';", LibFactory.GetSelvolioSqlConnectionString(""));
            // null: the pool path decides; equal to the data path (as in start/data) gives "selvolio".
            Assert.Contains("Initial Catalog='selvolio';", LibFactory.GetSelvolioSqlConnectionString(null));
            // The global pool path is saved and restored in finally, since later tests rely on it.
            var old = modVariablen.mvarsPoolPath;
            try
            {
                // The last path segment becomes the suffix: \\srv\ra\pool2 -> selvolio_pool2.
                modVariablen.mvarsPoolPath = @"\\srv\ra\pool2";
                Assert.Contains("Initial Catalog='selvolio_pool2';", LibFactory.GetSelvolioSqlConnectionString(null));
                // The parameterless overload follows the same pool path.
                Assert.Equal("selvolio_pool2", new SqlConnectionStringBuilder(Provider(LibFactory.GetSelvolioConnectionString())).InitialCatalog);
            }
            finally { modVariablen.mvarsPoolPath = old; }
        }

        [Fact]
        public void SqlLogin_QuotesDoubledAdminAndWindowsModes()
        {
            var oldMode = modVariablen.mvarlSQLAuthentifizierung;
            var oldUser = modVariablen.mvarsSQLServerBenutzer;
            try
            {
                modVariablen.mvarlSQLAuthentifizierung = (int)RASQLAuthentifizierung.SQLServer;
                // Inside the single-quoted value the apostrophe is doubled ('O''Brien'), and the
                // parser turns it back into O'Brien.
                modVariablen.mvarsSQLServerBenutzer = "O'Brien";
                var user = LibFactory.GetSelvolioSqlConnectionString("");
                Assert.Contains("User ID='O''Brien';", user);
                Assert.Equal("O'Brien", new SqlConnectionStringBuilder(user).UserID);
                // Without the second argument MARS is False, and it is the last segment, with no
                // trailing semicolon.
                Assert.Equal("MultipleActiveResultSets=False", user.Split(';').Last());
                // The third argument switches to the sa name and password from the workstation
                // settings.
                var admin = new SqlConnectionStringBuilder(LibFactory.GetSelvolioSqlConnectionString("", true, true));
                Assert.Equal(RARuntime.Instance.RAPlatz.sSQL_sa_Name, admin.UserID);
                Assert.Equal(RARuntime.Instance.RAPlatz.sSQL_sa_PWD, admin.Password);
                Assert.True(admin.MultipleActiveResultSets);

                modVariablen.mvarlSQLAuthentifizierung = (int)RASQLAuthentifizierung.Windows;
                var windows = LibFactory.GetSelvolioSqlConnectionString("", true);
                // In Windows mode the string uses SSPI and carries no user ID.
                Assert.Contains("Integrated Security=SSPI;", windows);
                Assert.DoesNotContain("User ID", windows);
            }
            finally
            {
                modVariablen.mvarlSQLAuthentifizierung = oldMode;
                modVariablen.mvarsSQLServerBenutzer = oldUser;
            }
        }

        [Fact]
        public void Query_LoadsTheModelAndStopsAtTheServer()
        {
            // No SQL Server runs here: the model loads, the query is built and opening the
            // connection to the configured server fails.
            using (var context = new SelvoLioContext(LibFactory.GetSelvolioConnectionString("")))
            {
                // EF wraps the failed connection in an EntityException whose inner exception is
                // the SqlException.
                var ex = Assert.Throws<EntityException>(() => context.tblAkten.Count());
                Assert.IsAssignableFrom<SqlException>(ex.InnerException);
            }
        }

        [Fact]
        public void Models_MapEverySetAndTheirRelations()
        {
            using (var selvolio = new SelvoLioContext(LibFactory.GetSelvolioConnectionString("")))
            using (var eakte = new RaEloakteContext(LibFactory.GetEloAkteConnectionString()))
            using (var kalender = new RaKalenderContext(LibFactory.GetKalenderConnectionString()))
            {
                // ToString on a query returns its generated SQL without executing it, so the
                // mappings can be checked without a server.
                Assert.Contains("FROM [dbo].[tblAkten]", selvolio.tblAkten.ToString());
                Assert.Contains("FROM [dbo].[tblElo__Knoten]", eakte.tblElo__Knoten.Where(k => k.UAkte == null).ToString());
                // The Include chain follows navigation properties, so their tables appear in the
                // same SQL statement.
                var sql = selvolio.ZvBuchungen.Include(b => b.ZvZinsdetails).Include(b => b.ZvForderungskonten.ZvFokoStammdaten).ToString();
                Assert.Contains("[dbo].[ZvZinsdetails]", sql);
                Assert.Contains("[dbo].[ZvFokoStammdaten]", sql);
                Assert.Contains("[dbo].[Events]", kalender.Calendars.SelectMany(c => c.Events).ToString());
                Assert.Contains("[dbo].[OutlookJobDetails]", kalender.Jobs.Include(j => j.OutlookJobDetails).ToString());
            }
        }

        [Fact]
        public void Contexts_RefuseConfigNamesAndCodeFirst()
        {
            // No config file names the contexts, and a plain SqlClient string makes EF build a
            // model from the classes, which OnModelCreating refuses.
            using (var context = new RaKalenderContext())
                Assert.Throws<InvalidOperationException>(() => context.Calendars.Count());
            using (var context = new RaEloakteContext(LibFactory.GetSelvolioSqlConnectionString("")))
                Assert.Throws<UnintentionalCodeFirstException>(() => context.VERSION.Count());
        }
    }
}
