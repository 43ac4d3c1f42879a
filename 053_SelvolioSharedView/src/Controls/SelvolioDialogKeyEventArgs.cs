/*
 * Carries a dialog key to event handlers, which may set Cancel; the key itself cannot change after
 * construction.
 */
using System;

namespace Selvolio.Shared.View.Controls
{
    public class SelvolioDialogKeyEventArgs : EventArgs
    {
        public bool Cancel { get; set; } = false;
        public RaWindowDialogKeys DialogKey { get; }

        public SelvolioDialogKeyEventArgs(RaWindowDialogKeys dialogKey, bool cancel = false)
        {
            Cancel = cancel;
            DialogKey = dialogKey;
        }
    }
}
