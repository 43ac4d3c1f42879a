/*
 * Backs a dialog for saving a print file. It holds the file (Akte), document fields, chosen file
 * format, an index and a string-to-string list of print files, and flags for saving to the E-Akte,
 * e-Versand and Rotzettel. The view binds to these through commands created once in the
 * constructor. Toggle commands flip the flags. The close and cancel commands end the dialog with a
 * true or false result, which whoever opened it reads before using the collected state.
 */
using GalaSoft.MvvmLight.Command;
using galvolin.bu.dms.Data;
using galvolin.stm;
using galvolin.win.ap.txt;
using Selvolio.Office.Controls.Classes;
using Selvolio.Office.Controls.Views.Flyouts;
using Selvolio.Office.Ole;
using Selvolio.Shared.View.Controls;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
    public class DruckdateiSpeichernViewModel : ViewModelBase
    {
        private clsAkte akte;
        private bool saveToEAkte;
        private bool saveDD;

        private FileFormat selectedFileFormat;

        private int selectedDDIndex;

        /// <summary>
        /// Backing field of DruckdateiList; nothing in this class fills it, so it stays null until
        /// a caller assigns the property.
        /// </summary>
        public Dictionary<string, string> druckdateiList;
        private bool eVersandSelected;
        private bool rotzettelSelected;

        public RelayCommand<Window> CloseWindowCommand { get; private set; }
        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        public RelayCommand<RaButtonFooter> SClipCommand { get; private set; }
        public RelayCommand<RaButtonFooter> EVersandCommand { get; private set; }
        public RelayCommand<RaButtonFooter> RotzettelCommand { get; private set; }

        public RelayCommand<object> VerfuegungCommand { get; private set; }
        public RelayCommand<object> NotizCommand { get; private set; }
        public RelayCommand<object> WiedervorlageCommand { get; private set; }

        public RelayCommand<RaCheckBox> SpeicheroptionenCommand { get; private set; }

        public clsAkte Akte
        {
            get { return akte; }
            set => SetProperty(ref akte, value);
        }

        /// <summary>
        /// Starts as an empty instance, so it is non-null unless a caller explicitly sets it to
        /// null.
        /// </summary>
        public DMSDocumentFields DocumentFields { get; set; } = new DMSDocumentFields();

        public bool SaveToEAkte
        {
            get { return saveToEAkte; }
            set => SetProperty(ref saveToEAkte, value);
        }
        public bool SaveDD
        {
            get { return saveDD; }
            set => SetProperty(ref saveDD, value);
        }

        public FileFormat SelectedFileFormat
        {
            get { return selectedFileFormat; }
            set => SetProperty(ref selectedFileFormat, value);
        }

        public int SelectedDDIndex
        {
            get { return selectedDDIndex; }
            set => SetProperty(ref selectedDDIndex, value);
        }

        public Dictionary<string, string> DruckdateiList
        {
            get { return druckdateiList; }
            set => SetProperty(ref druckdateiList, value);
        }

        public bool EVersandSelected
        {
            get { return eVersandSelected; }
            set => SetProperty(ref eVersandSelected, value);
        }

        public bool RotzettelSelected
        {
            get { return rotzettelSelected; }
            set => SetProperty(ref rotzettelSelected, value);
        }

        /// <summary>
        /// Evaluated on every read rather than cached, so it follows the current runtime setting;
        /// true only when the string returned for 249 contains an upper-case "I", since Contains is
        /// case-sensitive.
        /// </summary>
        public bool IsUsingTextMode
        {
            get => galvolin.common.ramain.RARuntime.Instance.get_RADat(249).Contains("I");
        }

        public DruckdateiSpeichernViewModel()
        {
            // Commands must exist before the view binds to them, and their private setters mean
            // they are never replaced afterwards.
            InitCommands();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);

            EVersandCommand = new RelayCommand<RaButtonFooter>(EVersand);
            RotzettelCommand = new RelayCommand<RaButtonFooter>(Rotzettel);
            SClipCommand = new RelayCommand<RaButtonFooter>(SClip);

            VerfuegungCommand = new RelayCommand<object>(Verfuegung);
            NotizCommand = new RelayCommand<object>(Notiz);
            WiedervorlageCommand = new RelayCommand<object>(Wiedervorlage);

            SpeicheroptionenCommand = new RelayCommand<RaCheckBox>(Speicheroptionen);
        }

        /// <summary>
        /// DialogResult may only be set on a window opened with ShowDialog; the true value becomes
        /// ShowDialog's return, telling the opener to apply the chosen options. A null argument
        /// does nothing.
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
        /// Same as CloseWindow but returns false to ShowDialog, so the opener can discard the
        /// options; a null argument is ignored.
        /// </summary>
        private void CancelWindow(Window window)
        {
            if (window != null)
            {
                window.DialogResult = false;
                window.Close();
            }
        }

        /// <summary>
        /// Dispatches on the sending control's Name: only "CheckBox_SaveToEAkte" toggles a flag,
        /// and any other name falls through unchanged. Example: SaveToEAkte false becomes true on
        /// the first click and false again on the second.
        /// </summary>
        private void Speicheroptionen(RaCheckBox control)
        {
            switch (control.Name)
            {
                case "CheckBox_SaveToEAkte":
                    SaveToEAkte = !saveToEAkte;
                    break;
            }
        }

        private void Verfuegung(object control)
        {
            MessageBox.Show("Verfügung - kommt noch");
        }

        private void Notiz(object control)
        {
            MessageBox.Show("Notiz  - kommt noch");
        }

        private void Wiedervorlage(object control)
        {
            MessageBox.Show("Wiedervorlage  - kommt noch");
        }

        /// <summary>
        /// Flips EVersandSelected on each click; the button argument is not read, so the selection
        /// state lives only in this view model.
        /// </summary>
        private void EVersand(RaButtonFooter footerButton)
        {
            EVersandSelected = !eVersandSelected;
        }

        /// <summary>
        /// Same toggle pattern as EVersand, for RotzettelSelected.
        /// </summary>
        private void Rotzettel(RaButtonFooter footerButton)
        {
            RotzettelSelected = !rotzettelSelected;
        }

        private void SClip(RaButtonFooter footerButton)
        {
            MessageBox.Show("SClip  - kommt noch");
        }
    }
}
