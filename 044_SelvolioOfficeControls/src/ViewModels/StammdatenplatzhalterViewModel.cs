/*
 * Builds the list of master-data placeholders shown in a modal dialog when the view model is
 * constructed. It walks every list of a clsTBSStammdaten instance, turns each named entry into a
 * Platzhalter tagged with a group name derived from the list index, and exposes the result as
 * PlatzhalterListe. The two commands close the window with DialogResult true or false.
 */
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using System.Collections.Generic;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
    public class StammdatenplatzhalterViewModel : ViewModelBase
    {
        /// <summary>
        /// Relaycommand zum Schließen / Speichern des Fensters
        /// </summary>
        public RelayCommand<Window> CloseWindowCommand { get; private set; }

        /// <summary>
        /// Relaycommand zum Schließen / Speichern des Fensters
        /// </summary>
        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        private List<Platzhalter> platzhalterListe;
        /// <summary>
        /// Liste der Stammdatenplatzhalter
        /// </summary>
        public List<Platzhalter> PlatzhalterListe
        {
            get { return platzhalterListe; }
            set { SetProperty(ref platzhalterListe, value, "PlatzhalterListe"); }
        }

        public StammdatenplatzhalterViewModel()
        {
            InitCommands();
            InitStammdaten();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        private void InitStammdaten()
        {
            // Writing the field instead of the property raises no change notification, which is
            // enough while the constructor runs before any binding exists.
            platzhalterListe = new List<Platzhalter>();
            galvolin.tvp.Textbausteine.clsTBSStammdaten stamm = new galvolin.tvp.Textbausteine.clsTBSStammdaten(false);
            // The list index i is also the key for Platzhalter.GetGroupName, so every entry of
            // list i lands in the same group.
            for (int i = 0; i < stamm.TBSListCount; i++)
            {
                foreach (galvolin.tvp.Textbausteine.clsTBS tbs in stamm.get_TBSListe(i))
                {
                    // Entries without a name are skipped; for TBSName "A" and TBSBezeichnung "B"
                    // the passed name is "A", a tab, then "B".
                    if (!string.IsNullOrEmpty(tbs.TBSName))
                    {
                        // Übergabewert: Name des Stammdatenplatzhalters, TAB als Separator, Bezeichnung des Stammdatenplatzhalters
                        string name = string.Format("{0}{1}{2}", tbs.TBSName, '\t', tbs.TBSBezeichnung);
                        platzhalterListe.Add(new Platzhalter(name, Platzhalter.GetGroupName(i)));
                    }
                }
            }
        }

        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                // Zurück an das ViewModel Persönliches
                window.DialogResult = true;
                window.Close();
            }
        }

        private void CancelWindow(Window window)
        {
            // Zurück an das ViewModel Persönliches
            if (window != null)
            {
                window.DialogResult = false;
                window.Close();
            }
        }
    }
}
