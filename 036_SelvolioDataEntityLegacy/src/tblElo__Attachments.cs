/*
 * Four non-nullable ints plus filename and contenttype strings; RecordID is an int here, as in the
 * other tblElo__ classes.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo__Attachments
    {
        public int docnodeid { get; set; }
        public int id { get; set; }
        public string filename { get; set; }
        public string contenttype { get; set; }
        public int RecordID { get; set; }
    }
}
