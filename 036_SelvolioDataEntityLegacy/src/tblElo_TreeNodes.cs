/*
 * IDParentNode is a string while IDNode is decimal, so matching them needs a conversion.
 */
namespace Selvolio.Data.Entity.Legacy
{
    public class tblElo_TreeNodes
    {
        public decimal IDNode { get; set; }
        public string IDParentNode { get; set; }
        public decimal IDNodeText { get; set; }
    }
}
