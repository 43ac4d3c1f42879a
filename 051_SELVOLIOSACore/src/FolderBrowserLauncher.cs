using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Zeigt einen FolderBrowserDialog vor dem angegebenen oder dem aktiven Fenster.
    /// </summary>
    public class FolderBrowserLauncher
    {
        public static DialogResult ShowFolderBrowser(FolderBrowserDialog dialog, IWin32Window owner)
        {
            if (owner == null) owner = Form.ActiveForm;
            return owner == null ? dialog.ShowDialog() : dialog.ShowDialog(owner);
        }
    }
}
