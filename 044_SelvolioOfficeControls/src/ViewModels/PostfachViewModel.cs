/*
 * Holds an address for a modal dialog that offers a choice between the street address and the
 * post-office box. Setting Adresse derives the two display strings Anschrift and Postfach, and the
 * user's choice lands in UsePostfach. The close and cancel commands just set DialogResult and
 * close the window, so the opener reads the properties after ShowDialog returns.
 */
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using galvolin.stm;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
    public class PostfachViewModel : ViewModelBase
    {
        /// <summary>
        /// Relaycommand zum Schließen / Speichern des Fensters
        /// </summary>
        public RelayCommand<Window> CloseWindowCommand { get; private set; }

        /// <summary>
        /// Relaycommand zum Schließen / Speichern des Fensters
        /// </summary>
        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        private Adresse adresse;
        /// <summary>
        /// Adresse
        /// </summary>
        public Adresse Adresse
        {
            get { return adresse; }
            set
            {
                // The field is assigned first, so the derived strings below read the new address;
                // a null value cannot be handled, since the next line dereferences it.
                SetProperty(ref adresse, value, "Adresse");
                // Adressdaten einzeln verfügbar machen
                Anschrift = adresse.Stra + ", " + adresse.Ort;
                // With Postfach_Nr N, Postfach_PLZ P and Postfach_Ort O this yields "Postfach N, P
                // O"; going through the setters notifies bindings of both strings.
                Postfach = "Postfach " + adresse.Postfach_Nr + ", " + adresse.Postfach_PLZ + " " + adresse.Postfach_Ort;
            }
        }

        private string postfach;
        /// <summary>
        ///  Postfach
        /// </summary>
        public string Postfach
        {
            get { return postfach; }
            set { SetProperty(ref postfach, value, "Postfach"); }
        }

        private string anschrift;
        /// <summary>
        /// Anschrift
        /// </summary>
        public string Anschrift
        {
            get { return anschrift; }
            set { SetProperty(ref anschrift, value, "Anschrift"); }
        }

        private bool usePostfach;
        /// <summary>
        /// Postfach verwenden
        /// </summary>
        public bool UsePostfach
        {
            get { return usePostfach; }
            set { SetProperty(ref usePostfach, value, "UsePostfach"); }
        }

        public PostfachViewModel()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        private void CloseWindow(Window window)
        {
            // Setting DialogResult requires a window opened with ShowDialog and already closes it;
            // a null parameter does nothing.
            if (window != null)
            {
                // Zurück an das ViewModel EmfpängerVersand
                window.DialogResult = true;
                window.Close();
            }
        }

        private void CancelWindow(Window window)
        {
            // Zurück an das ViewModel EmfpängerVersand
            if (window != null)
            {
                window.DialogResult = false;
                window.Close();
            }
        }
    }
}
