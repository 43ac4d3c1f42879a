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
    }
}
