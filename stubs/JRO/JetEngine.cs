// Stand-in for JRO.JetEngine (Windows COM; the Jet engine is not to be had here).
// CompactDatabase writes the destination database as a copy of the source: the data stays the
// same, only the space Jet would free is not freed.
using System;
using System.Data.Common;
using System.IO;
using System.Runtime.InteropServices;

namespace JRO
{
    [ProgId("JRO.JetEngine")]
    public class JetEngine
    {
        public void CompactDatabase(string sourceConnection, string destConnection)
        {
            var source = DataSource(sourceConnection);
            var dest = DataSource(destConnection);
            if (!File.Exists(source)) throw new FileNotFoundException("Die Datenbank wurde nicht gefunden.", source);
            if (File.Exists(dest)) throw new IOException("Die Zieldatenbank existiert bereits: " + dest);
            File.Copy(source, dest);
        }

        private static string DataSource(string connection)
        {
            var builder = new DbConnectionStringBuilder { ConnectionString = connection };
            return builder.TryGetValue("Data Source", out var value) ? Convert.ToString(value) : connection;
        }
    }
}
