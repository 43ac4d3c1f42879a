/*
 * Links a WortID to a DokumentID, both nullable longs, and carries a byte-array Zeitstempel.
 */
using System;
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_VT_IDX
    {
        public Nullable<long> WortID { get; set; }
        public Nullable<long> DokumentID { get; set; }
        public byte[] Zeitstempel { get; set; }
    }
}
