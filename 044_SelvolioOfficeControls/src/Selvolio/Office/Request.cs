using Selvolio.Office.Word.Common;

namespace Selvolio.Office
{
    /// <summary>
    /// A request of the word-processor or Outlook add-in to the office dialogs: the window it comes from, the dialog
    /// it asks for, and that dialog's data.
    /// </summary>
    public class Request
    {
        /// <summary>Window handle of the add-in's window, the owner of the dialog.</summary>
        public int Handle { get; set; }
        public DialogName DialogName { get; set; }
        /// <summary>The text block the dialog is for (a letter starting with "*A" asks for a case number only).</summary>
        public string Textbaustein { get; set; }
        /// <summary>The letterhead chosen so far.</summary>
        public string Briefkopf { get; set; }
        /// <summary>Further data of the request (e.g. "case;party" for a video call).</summary>
        public object Data { get; set; }
    }
}
