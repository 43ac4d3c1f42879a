using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
    /// <summary>
    /// Edits the mail-client settings; values are read once on construction and written back only
    /// when the dialog is confirmed, so cancelling discards every change.
    /// </summary>
    public class OutlookSettingsViewModel : ViewModelBase
    {
        /// <summary>
        /// Relaycommand zum Schließen / Speichern des Fensters
        /// </summary>
        public RelayCommand<Window> CloseWindowCommand { get; private set; }

        /// <summary>
        /// Relaycommand zum Schließen / Speichern des Fensters
        /// </summary>
        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        #region properties
        /// <summary>
        /// Stopmodus
        /// </summary>
        public bool UseStopMode { get; set; }

        /// <summary>
        /// Star-Logik
        /// </summary>
        public bool UseStarLogic { get; set; }

        /// <summary>
        /// Aktenzeichen mit Schrägstrich, aber ohne Prefix einfügen
        /// </summary>
        public bool CaseFileNumberWithSlashOnly { get; set; }
        /// <summary>
        /// Anrede verwenden wenn kein „Sehr geehrter Herr…“
        /// </summary>
        public bool UseSalutation { get; set; }

        /// <summary>
        /// RTF-Speicherung ausgewählt
        /// </summary>
        public bool FileTypeRTF { get; set; }
        /// <summary>
        /// DOC-Speicherung ausgewählt
        /// </summary>
        public bool FileTypeDOC { get; set; }

        /// <summary>
        /// DOCX-Speicherung ausgewählt
        /// </summary>
        public bool FileTypeDOCX { get; set; }

        /// <summary>
        /// Einfügen Text ohne Schriftart und Absatzformat ausgewählt
        /// </summary>
        public bool TextInsertModeWithout { get; set; }

        /// <summary>
        /// Einfügen Text mit Schriftart und Absatzformat ausgewählt
        /// </summary>
        public bool TextInsertModeBoth { get; set; }

        /// <summary>
        /// Einfügen Text nur Absatzformat ausgewählt
        /// </summary>
        public bool TextInsertModeFormatOnly { get; set; }

        /// <summary>
        /// Maps letterhead templates; only the values are used, in enumeration order, and
        /// LetterIndex refers to that order.
        /// </summary>
        private Dictionary<string, string> _bkList;
        /// <summary>
        /// Liste der Briefkopfvorlagen
        /// </summary>
        public Dictionary<string, string> BkList
        {
            get { return _bkList; }
            set { _bkList = value; }
        }

        /// <summary>
        /// Position of the chosen letterhead within BkList.Values; -1 when the stored letterhead is
        /// not among the values.
        /// </summary>
        private int _letterIndex;
        /// <summary>
        /// Index der Briefkopfvorlagen im Dictionary
        /// </summary>
        public int LetterIndex
        {
            get { return _letterIndex; }
            set { _letterIndex = value; }
        }
        #endregion


        public OutlookSettingsViewModel()
        {
            InitCommands();
            ReadSettings();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
        }

        /// <summary>
        /// Each save format and each insert mode gets its own flag, so exactly one flag per group
        /// is true when the stored value matches one of the three enum members.
        /// </summary>
        private void ReadSettings()
        {
            OutlookSettings settings = new OutlookSettings();
            UseStopMode = settings.UseStopMode;
            UseStarLogic = settings.UseStarLogic;
            FileTypeRTF = (settings.SaveFileType == OutlookSettings.FileType.RTF);
            FileTypeDOC = (settings.SaveFileType == OutlookSettings.FileType.DOC);
            FileTypeDOCX = (settings.SaveFileType == OutlookSettings.FileType.DOCX);
            TextInsertModeFormatOnly = (settings.TextInsertMode == OutlookSettings.TextInsertType.FormatOnly);
            TextInsertModeBoth = (settings.TextInsertMode == OutlookSettings.TextInsertType.FontAndFormat);
            TextInsertModeWithout = (settings.TextInsertMode == OutlookSettings.TextInsertType.WithoutFontAndFormat);
            CaseFileNumberWithSlashOnly = settings.CaseFileNumberWithSlashOnly;
            UseSalutation = settings.UseSalutation;

            BkList = settings.BkList;
            // An empty or null list leaves LetterIndex at 0; the stored letterhead is upper-cased
            // before the lookup, so values must be stored upper-case to be found.
            if (BkList != null && BkList.Count() > 0)
                LetterIndex = BkList.Values.ToList().IndexOf(settings.LetterHead.ToString().ToUpper());
        }

        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                // Settings speichern
                OutlookSettings settings = new OutlookSettings();
                settings.UseStopMode = UseStopMode;
                settings.UseStarLogic = UseStarLogic;
                settings.CaseFileNumberWithSlashOnly = CaseFileNumberWithSlashOnly;
                settings.UseSalutation = UseSalutation;
                // The flags are checked in order RTF, DOC, so DOCX is the fallback when neither is
                // set, including when all three are false.
                settings.SaveFileType = FileTypeRTF ? OutlookSettings.FileType.RTF : ((FileTypeDOC) ? OutlookSettings.FileType.DOC : OutlookSettings.FileType.DOCX);
                // FormatOnly wins over FontAndFormat; WithoutFontAndFormat is the fallback when
                // neither flag is set.
                settings.TextInsertMode = TextInsertModeFormatOnly ? OutlookSettings.TextInsertType.FormatOnly : ((TextInsertModeBoth) ? OutlookSettings.TextInsertType.FontAndFormat : OutlookSettings.TextInsertType.WithoutFontAndFormat);
                // Needs a non-empty BkList and a LetterIndex within its range, otherwise the list
                // access throws before Write runs and the dialog stays open.
                settings.LetterHead = BkList.Values.ToList()[LetterIndex].ToString().ToUpper();
                settings.Write();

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
