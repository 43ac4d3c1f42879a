/*
 * Property bag of six non-nullable ints, each reading 0 until it is assigned.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_Knoten
    {
        public int AktenNr { get; set; }
        public int Jahrgang { get; set; }
        public int Webknoten { get; set; }
        public int AktenKnoten { get; set; }
        public int RaumID { get; set; }
        public int DokumentId { get; set; }
    }
}
