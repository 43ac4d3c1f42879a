/*
 * View model for loading a print file. It exposes bindable values for whether to insert into the
 * document, the print file number and the file name, and two commands that close the passed window
 * with a true (confirm) or false (cancel) DialogResult. After the dialog returns, the caller reads
 * the values.
 */
using System.Windows;
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;

namespace Selvolio.Office.Controls.ViewModels
{
    public class DruckdateiLadenViewModel : ViewModelBase
    {
        public RelayCommand<Window> CloseWindowCommand { get; private set; }
        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        private bool insertInDocument;
        private string druckdateiNummer;
        private string dateiname;

        public DruckdateiLadenViewModel()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        public bool InsertInDocument
        {
            get => insertInDocument;
            // Each setter goes through SetProperty, the base class's helper.
            set => SetProperty(ref insertInDocument, value, nameof(InsertInDocument));
        }

        public string DruckdateiNummer
        {
            get => druckdateiNummer;
            set => SetProperty(ref druckdateiNummer, value, nameof(DruckdateiNummer));
        }

        public string Dateiname
        {
            get => dateiname;
            set => SetProperty(ref dateiname, value, nameof(Dateiname));
        }

        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                // A null window is ignored; otherwise the window closes with true here and with
                // false in CancelWindow.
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
