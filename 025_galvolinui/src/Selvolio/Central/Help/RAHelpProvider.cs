using System.Windows.Forms;

namespace Selvolio.Central.Help
{
	/// <summary>
	/// Help of the suite's dialogs: F1 opens the topic of the control in the suite's help file
	/// (HelpNamespace).
	/// </summary>
	public class RAHelpProvider : HelpProvider
	{
	}
}
