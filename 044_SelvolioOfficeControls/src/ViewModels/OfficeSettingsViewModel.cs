/*
 * Edits Office add-in settings. The constructor loads the mail-finding method, the parameter
 * strings and the global flag from OfficeSettings, and radio buttons and a checkbox update them
 * through commands. Accepting the window writes the values back, while cancelling writes nothing,
 * and F5 toggles a hidden-text section by resizing the window.
 */
using GalaSoft.MvvmLight.Command;
using Selvolio.Office.Controls.Classes;
using Selvolio.Shared.View.Controls;
using System;
using System.Linq;
using System.Windows;

namespace Selvolio.Office.Controls.ViewModels
{
    public class OfficeSettingsViewModel : ViewModelBase
    {
        /// <summary>
        /// These explicit values are stored as ints in the settings. The value 3 is not used, and a
        /// stored int without a matching member is still cast without error.
        /// </summary>
        public enum FindMailMethodType { USE_OWN_LIST = 0, OLD_WAY_TIMER = 1, USE_DOC_VARS = 2, USE_DOC_VARS_DISABLE_TNEF = 4 };

        public RelayCommand<Window> CloseWindowCommand { get; private set; }

        public RelayCommand<Window> CancelWindowCommand { get; private set; }

        public RelayCommand<RaRadioButton> CheckedCommand { get; private set; }

        public RelayCommand<RaCheckBox> CheckedChangedCommand { get; private set; }

        public RelayCommand<Window> F5KeyPressedCommand { get; private set; }

        private FindMailMethodType findMailMethod;
        public FindMailMethodType FindMailMethod
        {
            get { return findMailMethod; }
            set { SetProperty(ref findMailMethod, value, "FindMailMethod"); }
        }

	    private bool saveGlobal;
	    public bool SaveGlobal
	    {
		    get { return saveGlobal; }
			set { SetProperty(ref saveGlobal, value, "SaveGlobal"); }
	    }


		private bool quickSave;
        public bool QuickSave
        {
            get { return quickSave; }
            set { SetProperty(ref quickSave, value, "QuickSave"); }
        }

        private bool showHiddenText;
        public bool ShowHiddenText
        {
            get { return showHiddenText; }
            set { SetProperty(ref showHiddenText, value, "ShowHiddenText"); }
        }

        /// <summary>
        /// Holds a token string; QuickSave is read from whether "OS846" appears anywhere in it.
        /// </summary>
        private string parameter_283;
        public string Parameter_283
        {
            get { return parameter_283; }
            set { SetProperty(ref parameter_283, value, "Parameter_283"); }
        }

        /// <summary>
        /// A plain auto-property that does not go through SetProperty. It is read from the settings
        /// and written back unchanged unless something else sets it.
        /// </summary>
        public string Parameter_644 { get; set; }

        public OfficeSettingsViewModel()
        {
            InitCommands();
            ReadSettings();
        }

        private void InitCommands()
        {
            CloseWindowCommand = new RelayCommand<Window>(CloseWindow);
            CancelWindowCommand = new RelayCommand<Window>(CancelWindow);
            CheckedCommand = new RelayCommand<RaRadioButton>(Checked);
            CheckedChangedCommand = new RelayCommand<RaCheckBox>(CheckedChanged);
            F5KeyPressedCommand = new RelayCommand<Window>(F5KeyPressed);
        }

        private void ReadSettings()
        {
            var settings = new OfficeSettings();

            FindMailMethod = (FindMailMethodType)settings.FindMailMethod;
            Parameter_283 = settings.Parameter_283;
            Parameter_644 = settings.Parameter_644;
            // QuickSave is derived from the token only here; later checkbox changes edit
            // Parameter_283 directly.
            QuickSave = settings.Parameter_283.Contains("OS846");
            SaveGlobal = settings.IsFindMailMethodGlobal;
        }

        /// <summary>
        /// The method is written first, globally or locally depending on SaveGlobal. The parameter
        /// strings are assigned only afterwards and saved by a separate WriteParameter call on the
        /// same instance. A null window skips all saving.
        /// </summary>
        private void CloseWindow(Window window)
        {
            if (window != null)
            {
                var settings = new OfficeSettings();
                settings.FindMailMethod = (int)FindMailMethod;

				if (SaveGlobal)
				{
					settings.WriteGlobal();
				}
				else
				{
					settings.WriteLocal();
				}

                settings.Parameter_283 = Parameter_283;
                settings.Parameter_644 = Parameter_644;

                settings.WriteParameter();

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

        /// <summary>
        /// Maps radio names to methods: Opt1 to USE_DOC_VARS (2), Opt2 to USE_OWN_LIST (0), Opt3 to
        /// OLD_WAY_TIMER (1) and Opt4 to USE_DOC_VARS_DISABLE_TNEF (4). Any other name leaves the
        /// method unchanged.
        /// </summary>
        private void Checked(RaRadioButton rb)
        {
            switch (rb.Name)
            {
                case "Opt1":
                    FindMailMethod = FindMailMethodType.USE_DOC_VARS;
                    break;
                case "Opt2":
					FindMailMethod = FindMailMethodType.USE_OWN_LIST;
					break;
                case "Opt3":
					FindMailMethod = FindMailMethodType.OLD_WAY_TIMER;
					break;
                case "Opt4":
					FindMailMethod = FindMailMethodType.USE_DOC_VARS_DISABLE_TNEF;
					break;
            }
        }

        /// <summary>
        /// Checking appends "OS846" and unchecking removes every occurrence, so "AB" becomes
        /// "ABOS846" and then "AB" again. Other checkbox names are ignored.
        /// </summary>
        private void CheckedChanged(RaCheckBox cb)
        {
            switch (cb.Name)
            {
                case "cbQuickSave":
                    if (cb.IsChecked.Value)
                    {
                        Parameter_283 = Parameter_283 + "OS846";
                    }
                    else
                    {
                        Parameter_283 = Parameter_283.Replace("OS846", "");
                    }
                    break;
            }
        }

        /// <summary>
        /// Each press flips ShowHiddenText and keeps the height in step. Showing raises a height
        /// below 575 to 575, hiding shrinks a height of 575 or more to 475, and any other height
        /// stays as it is.
        /// </summary>
        private void F5KeyPressed(Window window)
        {
            ShowHiddenText = !showHiddenText;

            if (ShowHiddenText && window.Height < 575)
            {
                window.Height = 575;
            }
            else if (!ShowHiddenText && window.Height >= 575)
            {
                window.Height = 475;
            }
        }
    }
}
