using System.Collections.Generic;

namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// A dialog to edit the entries of a mask.
    /// </summary>
    public interface IEditMaskDialog
    {
        /// <summary>
        /// Nullable, in the manner of WPF dialogs, where null means closed without an explicit
        /// result.
        /// </summary>
        bool? ShowDialog();

        IEnumerable<DynamicMaskEntry> GetEntries();

        IEditMaskDialogMeta GetDialogMeta();
    }
}
