/*
 * Describes one POP3 account by name, key and address, with a settable Assigned flag.
 */
namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    public interface IEPFAppPop3Account
    {
        string AccountName { get; }
        string AccountKey { get; }
        string MailAddress { get; }

        bool Assigned { get; set; }

        string ToString ();
    }
}
