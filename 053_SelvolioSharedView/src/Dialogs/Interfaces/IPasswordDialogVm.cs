/*
 * Members a password dialog binds to: its label, the entered password, the masking character, and
 * the OK and cancel commands.
 */
using System;
using System.Windows.Input;

namespace Selvolio.Shared.View.Dialogs.Interfaces
{
    public interface IPasswordDialogVm
    {
        object LabelContent { get; }

        [Obsolete("Please use LabelContent instead.")]
        string LabelText { get; }

        string Password { get; }
        char PasswordChar { get; }

        ICommand CancelClickCommand { get; }
        ICommand OkClickCommand { get; }
    }
}
