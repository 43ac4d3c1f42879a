/*
 * Holds an int NR with Benutzername, Kennwort and Einwahl strings, each of which may be null.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_WebAkte
    {
        public int NR { get; set; }
        public string Benutzername { get; set; }
        public string Kennwort { get; set; }
        public string Einwahl { get; set; }
    }
}
