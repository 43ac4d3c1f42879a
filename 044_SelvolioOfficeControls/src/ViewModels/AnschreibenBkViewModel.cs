/*
 * View model for choosing a letterhead. It offers bindable title, file text, selected letterhead
 * and a dictionary of letterheads, plus commands that close the passed window with a true or false
 * DialogResult.
 */
using System.Collections.Generic;
using System.Windows;
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Office.Controls.ViewModels
{
    public class AnschreibenBkViewModel : ViewModelBase
    {
        public RelayCommand<Window> CloseWindowCommand { get; private set; }
        public RelayCommand<Window> CancelWindowCommand { get; private set; }
        /// <summary>
        /// Plain auto-property that does not go through SetProperty, unlike the others.
        /// </summary>
        public string HelpFilePath { get; set; }

        private string dialogTitle;
        private string akteAdresseName;
        private string briefkopf;
        /// <summary>
        /// Letterhead entries as string pairs, with Briefkopf holding the chosen entry as a string.
        /// </summary>
        private Dictionary<string, string> bkList;

        public AnschreibenBkViewModel()
        {
            InitCommands();
        }
        
        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }
        
        public string DialogTitle
        {
            get => dialogTitle;
            set => SetProperty(ref dialogTitle, value, nameof(DialogTitle));
        }

        public string AkteAdresseName
        {
            get => akteAdresseName;
            set => SetProperty(ref akteAdresseName, value, nameof(AkteAdresseName));
        }

        public string Briefkopf
        {
            get => briefkopf;
            set => SetProperty(ref briefkopf, value, nameof(Briefkopf));
        }

        public Dictionary<string, string> BkList
        {
            get => bkList;
            set => SetProperty(ref bkList, value, nameof(BkList));
        }

        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                // True tells the ShowDialog caller the choice was confirmed. CancelWindow sets
                // false, and both ignore a null window.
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
