/*
 * Three required ints, each 0 until assigned, plus a byte-array Zeitstempel that stays null until
 * assigned.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_WebAccess
    {
        public int Aktennummer { get; set; }
        public int Jahrgang { get; set; }
        public int Adresse { get; set; }
        public byte[] Zeitstempel { get; set; }
    }
}
