// Stand-in for the video consultation service's client (VOffice): the service and its sign-in can't be had here, so no
// waiting room is ever opened and the dialog gives no invitation.
namespace Selvolio.Online.VOffice.Interface.Data
{
    /// <summary>How the one-call dialog is shown.</summary>
    public enum VOfficeOneCallWindowMode
    {
        Modal,
        NonModal
    }

    /// <summary>The invitation to a waiting room: its text and link.</summary>
    public class WaitingRoomInvitation
    {
        public string InviteText { get; set; }
        public string InviteLink { get; set; }
    }
}

namespace Selvolio.Web.Applications
{
    using Selvolio.Online.VOffice.Interface.Data;

    public static class Run
    {
        /// <summary>Opens the dialog that sets up a video call for the case and party; null when no room was set up.</summary>
        public static WaitingRoomInvitation VOfficeOneCallSelvolioDialog(string beteiligter, string aktennummer, VOfficeOneCallWindowMode mode)
        {
            return null;
        }
    }
}
