/*
 * View model for choosing contact persons. It holds the contact collection and an addressee text.
 * When the view assigns the selected items, it turns them into a typed list, so that after the
 * dialog closes with a confirm or cancel result the caller can read SelectedAnsprechpartnerList.
 */
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using galvolin.stm;

namespace Selvolio.Office.Controls.ViewModels
{
    public class AnsprechpartnerViewModel : ViewModelBase
    {
        public RelayCommand<Window> CloseWindowCommand { get; private set; }
        public RelayCommand<Window> CancelWindowCommand { get; private set; }


        private colAnsprechpartner listAnsprechpartner;
        private IList<object> selectedItems;
        private string adressat;

        public AnsprechpartnerViewModel()
        {
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        public colAnsprechpartner ListAnsprechpartner
        {
            get => listAnsprechpartner;
            set => SetProperty(ref listAnsprechpartner, value, nameof(ListAnsprechpartner));
        }

        /// <summary>
        /// Filled only by the SelectedItems setter, and raises no change notification itself.
        /// </summary>
        public List<clsAnsprechpartner> SelectedAnsprechpartnerList { get; set; }

        public IList<object> SelectedItems
        {
            get => selectedItems;
            set
            {
                SetProperty(ref selectedItems, value, nameof(SelectedItems));
                // Copies the items into a new list at assignment time, so later changes to the
                // same IList are not reflected. Every item must be a clsAnsprechpartner for the
                // cast to succeed.
                SelectedAnsprechpartnerList = selectedItems.Cast<clsAnsprechpartner>().ToList();
            }
        }

        public string Adressat
        {
            get => adressat;
            set => SetProperty(ref adressat, value, nameof(Adressat));
        }

        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                // A null window is ignored. Otherwise the result is true here and false in
                // CancelWindow.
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
