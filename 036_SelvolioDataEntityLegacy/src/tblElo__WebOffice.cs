/*
 * Property bag in which MandantAdr and UserId may be null, unlike in tblElo_WebOffice. Flags,
 * MailOptionText and MailOptionFoko are plain strings whose contents are not interpreted in this
 * class.
 */
using System;
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo__WebOffice
    {
        public Nullable<int> MandantAdr { get; set; }
        public string Login { get; set; }
        public Nullable<int> UserId { get; set; }
        public string Pool { get; set; }
        public string Name { get; set; }
        public string EMail { get; set; }
        public string Type { get; set; }
        public string Flags { get; set; }
        public string MailOptionText { get; set; }
        public string MailOptionFoko { get; set; }
        /// <summary>
        /// RecordID is the only property here that cannot be null; it reads 0 until it is assigned.
        /// </summary>
        public int RecordID { get; set; }
    }
}
