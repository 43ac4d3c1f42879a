/*
 * Property bag in which every value property except RecordID is nullable, so each number and flag
 * may come back as null.
 */
using System;
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo__WebOfficeAkten
    {
        public Nullable<int> Nr { get; set; }
        public Nullable<int> Jahr { get; set; }
        public Nullable<int> RaumID { get; set; }
        public Nullable<int> NodeID { get; set; }
        public string Pool { get; set; }
        public string Name { get; set; }
        /// <summary>
        /// A nullable bool has three states: true, false and null, where null means no value was
        /// stored, so test it with == true or GetValueOrDefault.
        /// </summary>
        public Nullable<bool> Enabled { get; set; }
        public string Type { get; set; }
        public string Header { get; set; }
        /// <summary>
        /// RecordID is the only non-nullable property here; it reads 0 until assigned.
        /// </summary>
        public int RecordID { get; set; }
        public Nullable<int> UAkte { get; set; }
    }
}
