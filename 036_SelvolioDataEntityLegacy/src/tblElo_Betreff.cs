/*
 * Property bag pairing an int BetreffNr with three strings, any of which may be null.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_Betreff
    {
        public int BetreffNr { get; set; }
        public string Betreffzeile1 { get; set; }
        public string Betreffzeile2 { get; set; }
        public string Betreffzeile3 { get; set; }
    }
}
