/*
 * Property bag whose int properties all read 0 until assigned, except UAkte, which is nullable.
 * Type, Childs, Header and IsNew are plain strings, so whatever their contents encode is not
 * parsed or checked in this class.
 */
using System;
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo__Knoten
    {
        public int AktenNr { get; set; }
        public int Jahrgang { get; set; }
        public int NodeID { get; set; }
        public int RoomID { get; set; }
        public int RootNodeID { get; set; }
        public string Type { get; set; }
        public string Childs { get; set; }
        public string Header { get; set; }
        public string IsNew { get; set; }
        public int DokumentID { get; set; }
        public int RecordID { get; set; }
        public Nullable<int> UAkte { get; set; }
    }
}
