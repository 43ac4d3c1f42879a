/*
 * Like tblElo__WebOffice, but MandantAdr and UserId cannot be null here, and it adds RaumId and a
 * byte-array Zeitstempel.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_WebOffice
    {
        public int MandantAdr { get; set; }
        public string Login { get; set; }
        public int UserId { get; set; }
        public int RaumId { get; set; }
        public string Pool { get; set; }
        public byte[] Zeitstempel { get; set; }
    }
}
