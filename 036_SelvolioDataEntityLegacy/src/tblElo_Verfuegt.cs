/*
 * Property bag with a required int NR and the strings DATEINAME and TEXT. Art, Erstellt,
 * DokumentID and vonBenutzer are nullable, so each can be null.
 */
using System;
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_Verfuegt
    {
        public int NR { get; set; }
        public Nullable<short> Art { get; set; }
        public string DATEINAME { get; set; }
        public string TEXT { get; set; }
        public Nullable<System.DateTime> Erstellt { get; set; }
        public Nullable<int> DokumentID { get; set; }
        public Nullable<int> vonBenutzer { get; set; }
    }
}
