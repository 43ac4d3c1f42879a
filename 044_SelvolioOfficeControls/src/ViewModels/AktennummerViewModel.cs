/*
 * View model for entering a file number. Aktennummer is a bindable string, and two commands close
 * the passed window with a result.
 */
using System.Windows;
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;

namespace Selvolio.Office.Controls.ViewModels
{
    public class AktennummerViewModel : ViewModelBase
    {
        public RelayCommand<Window> CloseWindowCommand { get; private set; }
        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        private string aktennummer;

        public AktennummerViewModel()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        public string Aktennummer
        {
            get => aktennummer;
            // Writes through SetProperty, the base class's setter helper.
            set => SetProperty(ref aktennummer, value, nameof(Aktennummer));
        }

        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                // True reports confirmation to the ShowDialog caller, while CancelWindow reports
                // false. A null window is ignored.
                window.DialogResult = true;
                window.Close();
            }
        }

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
