/*
 * Holds the same first three ints as tblElo_WebAccess, plus UserID, RoomID, RootNodeID and
 * RecordID, but has no Zeitstempel. UAkte is the only property here that can be null.
 */
using System;
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo__WebAccess
    {
        public int Aktennummer { get; set; }
        public int Jahrgang { get; set; }
        public int Adresse { get; set; }
        public int UserID { get; set; }
        public int RoomID { get; set; }
        public int RootNodeID { get; set; }
        public int RecordID { get; set; }
        public Nullable<int> UAkte { get; set; }
    }
}
