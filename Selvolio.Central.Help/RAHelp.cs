using System.Diagnostics;
using System.Windows.Forms;

namespace Selvolio.Central.Help
{
    public static class RAHelp
    {
        /// <summary>
        /// Opens the help file (or help URL) at the keyword; the calling program, window id and
        /// title go to the trace, so the caller of a help request can be told.
        /// </summary>
        public static void ShowHelp(string sender, string file, string windowId, string windowTitle, string keyword)
        {
            Trace.WriteLine($"RAHelp: {sender} {windowId} \"{windowTitle}\": {file} {keyword}");
            if (string.IsNullOrEmpty(keyword))
            {
                System.Windows.Forms.Help.ShowHelp(null, file);
            }
            else
            {
                System.Windows.Forms.Help.ShowHelp(null, file, HelpNavigator.KeywordIndex, keyword);
            }
        }

        /// <summary>Opens the help (file or URL) id for the parent window, at the keyword when one is given.</summary>
        public static void ShowHelp(Control parent, string id, string keyword)
        {
            Trace.WriteLine($"RAHelp: {parent?.Name} {id} {keyword}");
            if (string.IsNullOrEmpty(keyword))
            {
                System.Windows.Forms.Help.ShowHelp(parent, id);
            }
            else
            {
                System.Windows.Forms.Help.ShowHelp(parent, id, HelpNavigator.KeywordIndex, keyword);
            }
        }
    }
}
