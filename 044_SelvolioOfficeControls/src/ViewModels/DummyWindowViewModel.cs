/*
 * Backs a minimal dialog that shows a bindable status text and ends either with a true result
 * (close) or a false result (cancel), ignoring a null window.
 */
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
    public class DummyWindowViewModel : ViewModelBase
    {
        private string statusText;

        public RelayCommand<Window> CloseWindowCommand { get; private set; }
        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        public string Statustext
        {
            get { return statusText; }
            set => SetProperty(ref statusText, value);
        }

        public DummyWindowViewModel()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        /// <summary>
        /// The true DialogResult becomes the return value of ShowDialog for the opener; setting it
        /// requires the window to have been opened with ShowDialog.
        /// </summary>
        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                window.DialogResult = true;
                window.Close();
            }
        }

        /// <summary>
        /// Mirror of CloseWindow, returning false to the caller of ShowDialog.
        /// </summary>
        private void CancelWindow(Window window)
        {
            if (window != null)
            {
                window.DialogResult = false;
                window.Close();
            }
        }
    }
}
