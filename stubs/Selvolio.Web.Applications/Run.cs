// Stand-in for the launcher of the vendor's web applications (the vOffice video call service, a server that cannot be had here).
// No web application is set up: the call starts nothing and the dialog hands back no meeting.
using System.Threading.Tasks;

namespace Selvolio.Web.Applications
{
    public static class Run
    {
        public static Task VOfficeOneCall(object owner, object options) => Task.CompletedTask;

        public static LegacyApplications.VOfficeOneCallOptions VOfficeOneCallDialog(object owner, object options) => null;
    }
}

namespace Selvolio.Web.Applications.LegacyApplications
{
    /// <summary>The meeting a vOffice call dialog returns: invitation link, subject, date and link expiry.</summary>
    public class VOfficeOneCallOptions
    {
        public string InviteLink { get; set; }
        public string Subject { get; set; }
        public System.DateTime? DateTime { get; set; }
        public System.DateTime? ExpirationDate { get; set; }
    }
}
