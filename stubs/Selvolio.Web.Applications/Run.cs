// Stand-in for the launcher of the vendor's web applications (the vOffice video call service, a server that cannot be had here).
// No web application is set up: the call starts nothing and the dialog hands back no meeting.
using System.Threading.Tasks;

namespace Selvolio.Web.Applications
{
    public static class Run
    {
        public static Task VOfficeOneCall(object owner, object options) => Task.CompletedTask;

        public static LegacyApplications.VOfficeOneCallOptions VOfficeOneCallDialog(object owner, object options) => null;

        /// <summary>The dialog that sets up a video call for the case and party; no meeting service here, so no invitation.</summary>
        public static Selvolio.Online.VOffice.Interface.Data.WaitingRoomInvitation VOfficeOneCallSelvolioDialog(string beteiligter, string aktennummer, Selvolio.Online.VOffice.Interface.Data.VOfficeOneCallWindowMode mode) => null;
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

namespace Selvolio.Online.VOffice.Interface.Data
{
    /// <summary>How the one-call dialog is shown.</summary>
    public enum VOfficeOneCallWindowMode { Modal, NonModal }

    /// <summary>The invitation to a waiting room: its text and link.</summary>
    public class WaitingRoomInvitation
    {
        public string InviteText { get; set; }
        public string InviteLink { get; set; }
    }
}
