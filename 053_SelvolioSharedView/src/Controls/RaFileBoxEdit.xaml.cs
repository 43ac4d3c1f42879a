/*
 * Extends the file box pattern with an edit button that opens the selected document in an external
 * program. As in the plain file box, the search button opens an open or save dialog, and
 * OnValueChanged derives PreviewValue; here it also sets EditIsEnabled. With ShowPath false, both
 * the dialogs and the preview drop the directory and extension, so Value then holds a bare name.
 * InitialDirectory may list several folders separated by semicolons: the dialogs start in the
 * first one, and the edit action searches all of them for a matching .rtf file. The edit action
 * starts an editor found in the runtime's exe path, or, when that file is missing, goes through
 * the executable located by GetPathExeRa.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Selvolio.Shared.View.Controls
{
    [TemplatePart(Name = PartTextBoxValue, Type = typeof(RaFileBoxEdit))]
    [TemplatePart(Name = PartSearchButton, Type = typeof(RaFileBoxEdit))]
    [TemplatePart(Name = PartEditButton, Type = typeof(RaFileBoxEdit))]
    public class RaFileBoxEdit : UserControl
    {
        private const string PartTextBoxValue = "PART_TextBoxValue";
        private const string PartSearchButton = "PART_SearchButton";
        private const string PartEditButton = "PART_EditButton";

        private RaButton _searchButton;
        /// <summary>
        /// The template's edit button, used only for its Click, which runs
        /// OpenStandardtextProgramm.
        /// </summary>
        private RaButton _editButton;

        public static readonly DependencyProperty SearchCommandProperty = DependencyProperty.Register(
            nameof(SearchCommand), typeof(ICommand), typeof(RaFileBoxEdit), new PropertyMetadata(null));

        public static readonly DependencyProperty EditCommandProperty = DependencyProperty.Register(
            nameof(EditCommand), typeof(ICommand), typeof(RaFileBoxEdit), new PropertyMetadata(null));

        public static readonly DependencyProperty InitialDirectoryProperty = DependencyProperty.Register(
            nameof(InitialDirectory), typeof(string), typeof(RaFileBoxEdit), new PropertyMetadata(string.Empty));

        public static readonly DependencyProperty ShowPathProperty = DependencyProperty.Register(
            nameof(ShowPath), typeof(bool), typeof(RaFileBoxEdit), new PropertyMetadata(true));

        public static readonly DependencyProperty ShowIsReadOnlyProperty = DependencyProperty.Register(
            nameof(IsReadOnly), typeof(bool), typeof(RaFileBoxEdit), new PropertyMetadata(true));

        public static readonly DependencyProperty ShowSaveDialogProperty = DependencyProperty.Register(
            "ShowSaveDialog", typeof(bool), typeof(RaFileBoxEdit), new PropertyMetadata(false));

        public static readonly DependencyProperty PreviewValueProperty = DependencyProperty.Register(
            nameof(PreviewValue), typeof(string), typeof(RaFileBoxEdit), new PropertyMetadata(string.Empty));

        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
            nameof(Title), typeof(string), typeof(RaFileBoxEdit), new PropertyMetadata(string.Empty));

        /// <summary>
        /// Passed unchanged as the first part of the argument string given to the external editor,
        /// before the asterisk.
        /// </summary>
        public static readonly DependencyProperty MaskeProperty = DependencyProperty.Register(
            nameof(Maske), typeof(string), typeof(RaFileBoxEdit), new PropertyMetadata(string.Empty));

        public static readonly DependencyProperty FilterProperty = DependencyProperty.Register(
            nameof(Filter), typeof(string), typeof(RaFileBoxEdit), new PropertyMetadata("Alle|*.*"));

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            nameof(Value), typeof(string), typeof(RaFileBoxEdit),
            new PropertyMetadata(string.Empty, OnValueChanged));

        /// <summary>
        /// Set by OnValueChanged to false for an empty Value and true otherwise; no code in this
        /// class reads it, and the edit click handler does not check it.
        /// </summary>
        public static readonly DependencyProperty EditIsEnabledProperty = DependencyProperty.Register(
            nameof(EditIsEnabled), typeof(bool), typeof(RaFileBoxEdit), new PropertyMetadata(false));

        static RaFileBoxEdit()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaFileBoxEdit),
                new FrameworkPropertyMetadata(typeof(RaFileBoxEdit)));
        }

        public ICommand SearchCommand
        {
            get { return (ICommand)GetValue(SearchCommandProperty); }
            set { SetValue(SearchCommandProperty, value); }
        }

        public ICommand EditCommand
        {
            get { return (ICommand)GetValue(EditCommandProperty); }
            set { SetValue(EditCommandProperty, value); }
        }

        public string InitialDirectory
        {
            get { return (string)GetValue(InitialDirectoryProperty); }
            set { SetValue(InitialDirectoryProperty, value); }
        }

        public bool ShowPath
        {
            get { return (bool)GetValue(ShowPathProperty); }
            set { SetValue(ShowPathProperty, value); }
        }

        public bool IsReadOnly
        {
            get { return (bool)GetValue(ShowIsReadOnlyProperty); }
            set { SetValue(ShowIsReadOnlyProperty, value); }
        }


        public bool SaveDialog
        {
            get { return (bool)GetValue(ShowSaveDialogProperty); }
            set { SetValue(ShowSaveDialogProperty, value); }
        }

        public string PreviewValue
        {
            get { return (string)GetValue(PreviewValueProperty); }
            set { SetValue(PreviewValueProperty, value); }
        }

        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }

        public string Maske
        {
            get { return (string)GetValue(MaskeProperty); }
            set { SetValue(MaskeProperty, value); }
        }

        public string Filter
        {
            get { return (string)GetValue(FilterProperty); }
            set { SetValue(FilterProperty, value); }
        }

        public string Value
        {
            get { return (string)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public bool EditIsEnabled
        {
            get { return (bool)GetValue(EditIsEnabledProperty); }
            set { SetValue(EditIsEnabledProperty, value); }
        }
        public event EventHandler ValueChanged;

        /// <summary>
        /// Uses the same three cases as the plain file box, but the short form also drops the
        /// extension: C:\Daten\brief.rtf previews as brief, and a bare name such as brief stays
        /// brief. EditIsEnabled follows whether Value is non-empty. Exceptions, including those
        /// from ValueChanged handlers, are caught and dropped.
        /// </summary>
        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            try
            {
                // 1. Prüfe ob das Object richtig ist
                if (d is RaFileBoxEdit raFileBox)
                {
                    if (string.IsNullOrEmpty(raFileBox.Value))
                    {
                        raFileBox.PreviewValue = string.Empty;
                        raFileBox.EditIsEnabled = false;
                    }
                    else if (raFileBox.ShowPath)
                    {
                        raFileBox.PreviewValue = raFileBox.Value;
                        raFileBox.EditIsEnabled = true;
                    }
                    else
                    {
                        raFileBox.PreviewValue = System.IO.Path.GetFileNameWithoutExtension(raFileBox.Value);
                        raFileBox.EditIsEnabled = true;
                    }

                    raFileBox.ValueChanged?.Invoke(d, EventArgs.Empty);
                }
            }
            catch (Exception)
            {

            }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _searchButton = GetTemplateChild(PartSearchButton) as RaButton;

            if (_searchButton != null)
            {
                _searchButton.Click += (o, e) =>
                {
                    if (SaveDialog)
                    {
                        SaveFileDialog();
                    }
                    else
                    {
                        OpenFileDialog();
                    }
                };
            }

            // The edit button is looked up independently of the search button, so a template may
            // supply either part alone.
            _editButton = GetTemplateChild(PartEditButton) as RaButton;

            if (_editButton != null)
            {
                _editButton.Click += (o, e) =>
                {
                    OpenStandardtextProgramm();
                };
            }
        }

        private void OpenFileDialog()
        {
            using (var openFileDialog = new System.Windows.Forms.OpenFileDialog())
            {
                openFileDialog.Filter = Filter;
                // Splitting on semicolons picks the first folder, so C:\A;D:\B starts the dialog
                // in C:\A. An empty InitialDirectory yields a single empty entry, which gives the
                // dialog an empty start folder.
                openFileDialog.InitialDirectory = InitialDirectory.Split(';').FirstOrDefault();
                openFileDialog.Title = Title;
                openFileDialog.Multiselect = false;

                if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // With ShowPath false, only the name without extension is kept. The directory
                    // is lost, so OpenStandardtextProgramm later has to find the file again
                    // through InitialDirectory.
                    if (ShowPath)
                    {
                        Value = openFileDialog.FileName;

                    }
                    else
                    {
                        Value = System.IO.Path.GetFileNameWithoutExtension(openFileDialog.FileName);
                    }
                }
            }
        }

        private void SaveFileDialog()
        {
            using (var saveFileDialog = new System.Windows.Forms.SaveFileDialog())
            {
                saveFileDialog.Filter = Filter;
                saveFileDialog.InitialDirectory = InitialDirectory.Split(';').FirstOrDefault();
                saveFileDialog.Title = Title;

                if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    if (ShowPath)
                    {
                        Value = saveFileDialog.FileName;

                    }
                    else
                    {
                        Value = System.IO.Path.GetFileNameWithoutExtension(saveFileDialog.FileName);
                    }
                }
            }
        }

        /// <summary>
        /// Ensures there is a Value first. If it is empty, the open dialog is shown, even when
        /// SaveDialog is true. If the user cancels, Value stays empty and the method returns
        /// without starting anything.
        /// </summary>
        private void OpenStandardtextProgramm()
        {
            if (string.IsNullOrEmpty(Value))
            {
                OpenFileDialog();
            }

            if (string.IsNullOrEmpty(Value))
            {
                return;
            }

            // The editor executable is looked for in the folder given by
            // RARuntime.Instance.RAPlatz.sExePath, and Path.Combine inserts a separator if needed.
            string editor = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sExePath,
                "32sttext.exe");
            string fileName = Value;
            // Checks each semicolon-separated folder in order for Value plus .rtf, and the first
            // hit wins. With Value brief and InitialDirectory C:\A;D:\B, if only D:\B\brief.rtf
            // exists, fileName becomes that path. If none match, fileName stays Value as it is,
            // which is a full path when ShowPath is true.
            foreach (var path in this.InitialDirectory.Split(';'))
            {
                if (File.Exists(path + "\\" + Value + ".rtf"))
                {
                    fileName = path + "\\" + Value + ".rtf";
                    break;
                }
            }

            var param = Maske;
            // When the editor file exists, it is started directly with Maske, an asterisk, the
            // file name and a fixed trailing field. Otherwise the same command is handed through a
            // /XShellEx= argument to the executable from GetPathExeRa, with the trailing field
            // quoted.
            if (File.Exists(editor))
            {
                System.Diagnostics.Process.Start(editor, param + "*" + fileName + "        00000000");
            }
            else
            {
                System.Diagnostics.Process.Start(GetPathExeRa(true),
                    "/XShellEx=" + editor + " " + param + "*" + fileName + "\"        00000000\"");
            }
        }

        /// <summary>
        /// Builds the path of rmx.32ra.exe from the user registry entry Exera in section Global,
        /// read through RAclsRegistry. The value passes through RAAddBackSlash, is cut to its first
        /// three characters (so it needs at least three) and gets ra\ appended; a value starting
        /// with E:\ thus gives E:\ra\Winexe\rmx.32ra.exe. If get_RAFileExist returns 0 for that
        /// path, the path is rebuilt from the local install drive, adding ra\ only when the
        /// lower-cased path does not already contain \ra\. An empty registry value returns an empty
        /// string, and with32RaExe false returns only the ra folder.
        /// </summary>
        private string GetPathExeRa(bool with32RaExe)
        {
            var raExePath = string.Empty;
            var exeRaPath = string.Empty;
            var platzRegistry = new galvolin.common.ramain.RAclsRegistry();
            platzRegistry.QueryUserInformationString("Global", "Exera", ref exeRaPath);
            if (!string.IsNullOrEmpty(exeRaPath))
            {
                raExePath = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(exeRaPath);
                raExePath = raExePath.Substring(0, 3) + "ra\\";

                if (with32RaExe)
                {
                    raExePath += @"Winexe\rmx.32ra.exe";
                    if (galvolin.common.ramain.RARuntime.Instance.get_RAFileExist(raExePath) == 0)
                    {
                        raExePath = galvolin.common.ramain.RARuntime.Instance
                            .RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sLocalInstallDrive);
                        if (!raExePath.ToLower().Contains(@"\ra\"))
                        {
                            raExePath += "ra\\";
                        }

                        raExePath += @"Winexe\rmx.32ra.exe";
                    }
                }
            }

            return raExePath;
        }
    }
}
