/*
 * Pairs a long WortID, matching tblElo_VT_IDX.WortID, with its Wort string.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_VT_Wort
    {
        public long WortID { get; set; }
        public string Wort { get; set; }
    }
}
