/*
 * Members a progress dialog binds to. They cover the visibility of its close, cancel and OK
 * buttons, the completion state and label texts. They also cover the progress bar's range, value,
 * text and looping behaviour, and the commands behind the buttons and window close.
 */
using System.Windows;
using System.Windows.Input;

using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Dialogs.Interfaces
{
    public interface IProgressDialogVm
    {
        Visibility HeaderButtonCloseVisibility { get; }
        Visibility ButtonCancelVisibility { get; }
        Visibility ButtonOkVisibility { get; }

        bool IsCompleted { get; }

        string LabelText { get; }
        string SubLabelText { get; }

        LoopMode ProgressBarLoopingMode { get; }
        int ProgressBarLoopingTime { get; }

        double ProgressBarMaxValue { get; }
        double ProgressBarMinValue { get; }

        string ProgressBarText { get; }
        double ProgressBarValue { get; }

        ICommand ButtonCancelClickCommand { get; }
        ICommand ButtonOkClickCommand { get; }
        ICommand CloseWindowCommand { get; }
    }
}
