/*
 * Plain property bag for one row of thirty-two columns. Nr is the only value-type property that
 * cannot be null, so every other number or date may come back as null and needs a HasValue check
 * before use.
 */
using System;
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_AktenArchiv
    {
        public int Nr { get; set; }
        public Nullable<int> AktenNr { get; set; }
        /// <summary>
        /// Jahrgang is a nullable short here, while tblElo_Knoten and tblElo_WebAccess hold it as
        /// int.
        /// </summary>
        public Nullable<short> Jahrgang { get; set; }
        public string Empfaenger { get; set; }
        public string Bemerkung { get; set; }
        public string Sachbearb { get; set; }
        public string Diktat { get; set; }
        public string Dateiname { get; set; }
        public string OrgDatei { get; set; }
        public string Rubrik { get; set; }
        public string Schlagwort { get; set; }
        public string Pool { get; set; }
        public Nullable<short> Benutzer { get; set; }
        public Nullable<short> Quelle { get; set; }
        public Nullable<short> Status { get; set; }
        /// <summary>
        /// Same name and int type as tblElo_Betreff.BetreffNr, but nullable here.
        /// </summary>
        public Nullable<int> BetreffNr { get; set; }
        public Nullable<System.DateTime> Version { get; set; }
        public Nullable<System.DateTime> Geaendert { get; set; }
        public string DateiDruck { get; set; }
        public string NotizBenutzer { get; set; }
        public Nullable<short> BenPostfach { get; set; }
        public Nullable<int> ArchivID { get; set; }
        public Nullable<int> VerfuegID { get; set; }
        public string WDM_XML { get; set; }
        public Nullable<long> VText { get; set; }
        public Nullable<int> UAkte { get; set; }
        public Nullable<int> WebAkte { get; set; }
        public Nullable<System.DateTime> EinfDatum { get; set; }
        /// <summary>
        /// Decimal, the same type as IDNode in tblElo_TreeNodes.
        /// </summary>
        public Nullable<decimal> IDNode { get; set; }
        public Nullable<int> UrQuell { get; set; }
        public Nullable<int> DDNr { get; set; }
        public Nullable<int> ParentDoc { get; set; }
    }
}
