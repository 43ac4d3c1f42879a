/*
 * Pairs a department code with an account description for display.
 */
namespace SELVOLIO.Central
{
    public class RMReferatShortInfo
    {
        public string Referat{ get; set; }
        public string AccountDescription{ get; set; }

        public RMReferatShortInfo()
            : this("", "")
        {
        }

        public RMReferatShortInfo(string referat, string accountDescription)
        {
            Referat = referat;
            AccountDescription = accountDescription;
        }

        public override string ToString()
        {
            // Joins with a space and trims, so an empty department gives just the description and
            // both empty give "".
            return string.Format("{0} {1}", Referat, AccountDescription).Trim();
        }
    }
}
