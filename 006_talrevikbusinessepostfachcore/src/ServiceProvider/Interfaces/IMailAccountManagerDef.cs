/*
 * Defines the mail account manager's class ID, the XML tag names FilePath and Implementation, and
 * a plain settable record for one mail account.
 */
namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces {
  public class IMailAccountManagerDef {
    public const string ClassID = "MailAccountManager";
    public const string FilePathTag = "FilePath";
    public const string ImplTag = "Implementation";

    public class EMailAccountInfo {
      public bool Active { get; set; }
      public string Address { get; set; }
      public string Description { get; set; }
      public bool IsDefault { get; set; }
      public string Key { get; set; }
    }
  } // IMailAccountManagerDef
}
