/*
 * Flag set of dialog key shortcuts. All works out to uint.MaxValue, so every bit is set.
 */
using System;

namespace Selvolio.Shared.View.Controls
{
    [Flags]
    public enum RaWindowDialogKeys : uint
    {
        None   = 0b0000,
        AltEnter = 0b0001,
        Escape = 0b0010,

        All = (uint.MaxValue & ~(AltEnter | Escape)) | AltEnter | Escape
    }
}
