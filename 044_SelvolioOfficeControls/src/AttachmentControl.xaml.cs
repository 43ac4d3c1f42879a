using System.Windows.Controls;

namespace Selvolio.Office.Controls
{
    /// <summary>
    /// The attachment list that AttachmentDialog shows; it binds to the dialog's EVersandViewModel.
    /// </summary>
    public partial class AttachmentControl : UserControl
    {
        /// <summary>Set when the print dialog opens the list: the print options and the copies column are shown.</summary>
        public bool IsCalledByPrintDialog { get; set; }

        public AttachmentControl()
        {
            InitializeComponent();
        }
    }
}
