// Stand-in for the Outlook add-in's side of the bridge (Outlook is a host that can't run here): the server keeps the
// responses the dialogs hand it, in the order they came, instead of sending them to the add-in.
using System.Collections.Generic;

namespace Selvolio.Office.Outlook
{
    /// <summary>What a response asks the Outlook add-in to do.</summary>
    public enum ResponseType
    {
        None,
        GetNewMailItem,
        AddAttachments,
        SettingsChanged,
        REFRESH,
        OpenVOffice,
        ASA,
        ASA6SelectFirstContact
    }

    /// <summary>An answer of a dialog to the Outlook add-in.</summary>
    public class Response
    {
        public ResponseType Type { get; set; }
        /// <summary>Window handle of the Outlook window the request came from.</summary>
        public int Handle { get; set; }
        public string Data { get; set; }
        public string Aktennummer { get; set; }
        public string To { get; set; }
        public string Cc { get; set; }
        public string Bcc { get; set; }
        public string Subject { get; set; }
        public string Salutation { get; set; }
        public string FileName { get; set; }
    }

    /// <summary>The connection to the Outlook add-in.</summary>
    public class OutlookServer
    {
        public List<Response> SentResponses { get; } = new List<Response>();

        public void SendResponse(Response response)
        {
            SentResponses.Add(response);
        }
    }

    public static class OutlookFunctions
    {
        /// <summary>Errors of the Outlook dialogs are logged when set.</summary>
        public static bool TraceMe { get; set; }
    }
}
