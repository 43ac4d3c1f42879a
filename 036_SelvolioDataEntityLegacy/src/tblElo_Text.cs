/*
 * Holds a decimal IDText, the same type as tblElo_TreeNodes.IDNodeText, plus Pool and Text
 * strings.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_Text
    {
        public decimal IDText { get; set; }
        public string Pool { get; set; }
        public string Text { get; set; }
    }
}
