using System.Windows.Forms;

namespace Selvolio.Central.Help
{
    /// <summary>
    /// The suite's help provider for WinForms windows (004's search results): the HelpNamespace is a help
    /// file or the online help address, shown for the controls whose ShowHelp is set.
    /// </summary>
    public class RAHelpProvider : HelpProvider
    {
    }
}
