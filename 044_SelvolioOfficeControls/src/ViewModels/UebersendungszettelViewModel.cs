using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using System.Collections.Generic;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
	/// <summary>
	/// Repräsentiert das ViewModel für das Übersendungsschreiben.
	/// </summary>
	public class UebersendungszettelViewModel : ViewModelBase
	{
		#region Commands
		/// <summary>
		/// Befehl zum Schließen des Fensters.
		/// </summary>
		public RelayCommand<Window> CloseWindowCommand { get; private set; }

        /// <summary>
        /// Befehl zum Abbrechen des Fensters.
        /// </summary>
        public RelayCommand<Window> CancelWindowCommand { get; private set; }
		#endregion

		#region Properties
		private string akteAdresseName;
		/// <summary>
		/// Name der Akteadresse.
		/// </summary>
		public string AkteAdresseName
		{
			get { return akteAdresseName; }
			// SetProperty raises PropertyChanged only when the new value differs, so assigning the
			// same name again does not notify the view.
			set { SetProperty(ref akteAdresseName, value); }
		}

		private string briefkopf;
		/// <summary>
		/// Der ausgewählte Briefkopf.
		/// </summary>
		public string Briefkopf
		{
			get { return briefkopf; }
			set { SetProperty(ref briefkopf, value); }
		}
		/// <summary>
		/// Keyed list of letterheads that is replaced as a whole. Adding entries to the existing
		/// dictionary raises no notification, because only the setter notifies.
		/// </summary>
		private Dictionary<string, string> bkList;
		/// <summary>
		/// Liste der Briefköpfe.
		/// </summary>
		public Dictionary<string, string> BkList
		{
			get { return bkList; }
			set { SetProperty(ref bkList, value); }
		}

		/// <summary>
		/// The flag only stores the user's choice, and whoever reads the dialog result must apply
		/// it.
		/// </summary>
		private bool removeDDNumber;
		/// <summary>
		/// Gibt an, ob die Dokumentdesignerzeichen entfernt werden sollen.
		/// </summary>
		public bool RemoveDDNumber
		{
			get { return removeDDNumber; }
			set { SetProperty(ref removeDDNumber, value); }
		}

		private string selectedGfValue;
		/// <summary>
		/// Der ausgewählte Gegenstandswert.
		/// </summary>
		public string SelectedGfValue
		{
			get { return selectedGfValue; }
			set { SetProperty(ref selectedGfValue, value); }
		}
		#endregion Properties

		#region Constructor
		/// <summary>
		/// Konstruktor für die Klasse UebersendungszettelViewModel.
		/// Initialisiert die Befehle.
		/// </summary>
		public UebersendungszettelViewModel()
		{
			InitCommands();
		}
		#endregion Constructor


		#region Commands
		/// <summary>
		/// Initialisiert die Befehle.
		/// </summary>
		private void InitCommands()
		{
			// Both commands take the window as their parameter, so the view must bind
			// CommandParameter to its own window or the handlers do nothing.
			CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
		}

		/// <summary>
		/// Schließt das Fenster.
		/// </summary>
		/// <param name="window">Das zu schließende Fenster.</param>
		private void CloseWindow(Window window)
		{
			if (window != null)
			{
                // Setting DialogResult before Close lets ShowDialog return true. DialogResult can
                // only be set on a window opened with ShowDialog.
                window.DialogResult = true;
                window.Close();
			}
		}
        private void CancelWindow(Window window)
        {
            if (window != null)
            {
                // A result of false lets the caller tell cancel apart from confirm. With a null
                // window nothing happens.
                window.DialogResult = false;
                window.Close();
            }
        }
        #endregion Commands
    }
}
