/*
 * Builds SQL Server connection strings from the settings in RARuntime.Instance.RAPlatz.
 * GetSqlConnectionString assembles the raw SqlClient string, and the selvolio helpers choose the
 * database name through GetDataBaseName. GetConnectionString re-parses the raw string and wraps it
 * in an EntityClient string naming one model's .csdl, .ssdl and .msl resources. Settings are read
 * again on every call, so a change to RAPlatz shows up in the next string built.
 */
using galvolin.common.ramain;
using System;
using System.Data.Entity.Core.EntityClient;
using System.Data.Entity.Core.Objects;
using System.Data.SqlClient;
using System.Text;

namespace Selvolio.Data.Entity.Legacy
{
    public class LibFactory
    {
        private const String ProviderName = "System.Data.SqlClient";
        private const String DataBaseName = "selvolio";

        // Model names
        private const string SelvoLioModel = "SelvoLio";
        /// <summary>
        /// Each model name must match the base name of embedded .csdl, .ssdl and .msl resources,
        /// because GetConnectionString builds the metadata paths from it.
        /// </summary>
        private const string EAkteModel = "EAkteModel";
        private const string RaKalenderModel = "RaKalenderModel";

        /// <summary>
        /// Selvolio 디비에 연결하기 위한 스트링을 생성헤준다.
        /// </summary>
        /// <returns></returns>
        public static String GetSelvolioConnectionString(String pool = null, Boolean enablingMars = false)
        {
            // Pool null means derive the database name from the pool path, empty means the plain
            // "selvolio" database, and any other value gives "selvolio_" followed by the pool.
            var dbNmae = GetDataBaseName(pool);
            return GetConnectionString(SelvoLioModel, dbNmae, enablingMars);
        }
        /// <summary>
        /// Returns the plain SqlClient string without EF metadata. With isDbAdmin true under SQL
        /// Server authentication, it uses sSQL_sa_Name and sSQL_sa_PWD instead of the normal user.
        /// </summary>
        public static String GetSelvolioSqlConnectionString(String pool = null
                                                            , Boolean isDbAdmin = false
                                                            , Boolean enablingMars = false)
        {
            var dbNmae = GetDataBaseName(pool);
            return GetSqlConnectionString(dbNmae, enablingMars, isDbAdmin).ToString();
        }

        public static String GetConnectionString(String model
                                                , String dbName
                                                , Boolean enablingMars = false)
        {
            var builder = GetConnectionStringBuilder(dbName, enablingMars);

            var cb = new EntityConnectionStringBuilder
            {
                Provider = ProviderName
                , ProviderConnectionString = builder.ConnectionString
                , Metadata = string.Format("res://*/{0}.csdl|res://*/{0}.ssdl|res://*/{0}.msl", model)
            };

            return cb.ToString();
        }

        /// <summary>
        /// The archive and calendar databases have fixed names and are not pool-dependent, unlike
        /// selvolio.
        /// </summary>
        public static String GetEloAkteConnectionString()
        {
            return GetConnectionString(EAkteModel, "raEloAkte");
        }
        public static String GetKalenderConnectionString()
        {
            return GetConnectionString(RaKalenderModel, "raKalender");
        }

        private static SqlConnectionStringBuilder GetConnectionStringBuilder(String dbName, Boolean enablingMars)
        {
            // The SqlConnectionStringBuilder constructor throws ArgumentException if the assembled
            // text is not a valid connection string.
            return new SqlConnectionStringBuilder(
                GetSqlConnectionString(dbName, enablingMars).ToString());
        }

        private static StringBuilder GetSqlConnectionString(String dbName
            , Boolean enablingMars
            , Boolean isDbAdmin = false)
        {
            var __runtime = RARuntime.Instance;

            var serverName = __runtime.RAPlatz.sSQLServerName;
            // With server SRV and instance INST, the data source becomes SRV\INST. A null or empty
            // instance name leaves only the server name.
            if (!String.IsNullOrEmpty(__runtime.RAPlatz.sSQLInstanceName))
            {
                serverName += String.Format(@"\{0}", __runtime.RAPlatz.sSQLInstanceName);
            }

            var conn = new StringBuilder();
            conn.Append("Persist Security Info=False;");

            // Windows mode adds integrated security and no user, and SQL Server mode adds user and
            // password. Any other mode value adds neither.
            if (__runtime.RAPlatz.SQLAuthentifizierungsMode == galvolin.common.contracts.RASQLAuthentifizierung.Windows)
                conn.Append("Integrated Security=SSPI;");
            else if (__runtime.RAPlatz.SQLAuthentifizierungsMode == galvolin.common.contracts.RASQLAuthentifizierung.SQLServer)
            {
                String userID = isDbAdmin? __runtime.RAPlatz.sSQL_sa_Name : __runtime.RAPlatz.sSQLServerBenutzer;
                String password = isDbAdmin? __runtime.RAPlatz.sSQL_sa_PWD :__runtime.RAPlatz.sSQLServerPWD;
                // EscapeValue doubles inner single quotes before the value is wrapped in quotes,
                // so a password ab'c is written as 'ab''c'.
                conn.Append("User ID='" + EscapeValue(userID) + "';Password='" + EscapeValue(password) + "';");
            }

            conn.AppendFormat("Initial Catalog='{0}';Data Source='{1}';", dbName, serverName);
            conn.AppendFormat("MultipleActiveResultSets={0}", (enablingMars ? "True" : "False"));
            return conn;
        }

        private static String EscapeValue(String value)
        {
            // Null passes through, and string concatenation above then writes it as an empty
            // quoted value.
            return value == null ? null : value.Replace("'", "''");
        }

        internal static String GetDataBaseName()
        {
            var runtime = RARuntime.Instance;
            String dbName = DataBaseName;
            // When pool path and data path are equal, ignoring case, the default "selvolio"
            // database is used. Otherwise the stripped pool path is appended, for example
            // "selvolio_" followed by that name.
            if (!String.Equals(runtime.RAPlatz.sPoolPath, runtime.RAPlatz.sDatPath, StringComparison.CurrentCultureIgnoreCase))
            {
                dbName = DataBaseName + "_" + runtime.RAStripPath(runtime.RAPlatz.sPoolPath);
            }

            return dbName;
        }
        internal static String GetDataBaseName(String pool)
        {
            var runtime = RARuntime.Instance;
            String dbName = DataBaseName;

            if (pool != null)
            {
                if (!String.IsNullOrEmpty(pool))
                {
                    dbName = DataBaseName + "_" + pool;
                }
            }
            else
            {
                // Same pool-path test as the parameterless GetDataBaseName, so both give the same
                // name when pool is null.
                if (!String.Equals(runtime.RAPlatz.sPoolPath, runtime.RAPlatz.sDatPath, StringComparison.CurrentCultureIgnoreCase))
                {
                    dbName = DataBaseName + "_" + runtime.RAStripPath(runtime.RAPlatz.sPoolPath);
                }
            }

            return dbName;
        }
    }
}
