/*
 * Provides a templated WPF control that shows a file path and lets the user pick it through a
 * Windows Forms open or save dialog. OnApplyTemplate wires the template's search button part. Its
 * click opens one of the two dialogs depending on SaveDialog, and an OK result writes the chosen
 * full path into Value. Every change to Value, whether from the dialog, a binding or code, runs
 * OnValueChanged, which derives PreviewValue from Value and ShowPath and then raises ValueChanged.
 * Filter, InitialDirectory and Title are copied into a new dialog on each click, so changes to
 * them take effect on the next click.
 */
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Selvolio.Shared.View.Controls
{
    [TemplatePart(Name = PartTextBoxValue, Type = typeof(RaFileBox))]
    [TemplatePart(Name = PartSearchButton, Type = typeof(RaFileBox))]
    public class RaFileBox : UserControl
    {
        private const string PartTextBoxValue = "PART_TextBoxValue";
        private const string PartSearchButton = "PART_SearchButton";

        /// <summary>
        /// Stored from the last template application and used only for its Click. It stays null
        /// when the template has no search button part, and then the control offers no way to open
        /// a dialog.
        /// </summary>
        private RaButton _searchButton;

        public static readonly DependencyProperty SearchCommandProperty = DependencyProperty.Register(
            nameof(SearchCommand), typeof(ICommand), typeof(RaFileBox), new PropertyMetadata(null));

        public static readonly DependencyProperty InitialDirectoryProperty = DependencyProperty.Register(
            nameof(InitialDirectory), typeof(string), typeof(RaFileBox), new PropertyMetadata(string.Empty));

        public static readonly DependencyProperty ShowPathProperty = DependencyProperty.Register(
            nameof(ShowPath), typeof(bool), typeof(RaFileBox), new PropertyMetadata(true));

        public static readonly DependencyProperty ShowIsReadOnlyProperty = DependencyProperty.Register(
            nameof(IsReadOnly), typeof(bool), typeof(RaFileBox), new PropertyMetadata(true));

        /// <summary>
        /// Backs the SaveDialog wrapper; when true, the search button opens a save dialog instead
        /// of an open dialog.
        /// </summary>
        public static readonly DependencyProperty ShowSaveDialogProperty = DependencyProperty.Register(
            "ShowSaveDialog", typeof(bool), typeof(RaFileBox), new PropertyMetadata(false));

        /// <summary>
        /// Derived from Value by OnValueChanged, so anything set here directly is overwritten on
        /// the next Value change.
        /// </summary>
        public static readonly DependencyProperty PreviewValueProperty = DependencyProperty.Register(
            nameof(PreviewValue), typeof(string), typeof(RaFileBox), new PropertyMetadata(string.Empty));

        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
            nameof(Title), typeof(string), typeof(RaFileBox), new PropertyMetadata(string.Empty));

        /// <summary>
        /// Uses Windows Forms filter syntax, with display text and pattern separated by a pipe; the
        /// default offers one entry matching every file.
        /// </summary>
        public static readonly DependencyProperty FilterProperty = DependencyProperty.Register(
            nameof(Filter), typeof(string), typeof(RaFileBox), new PropertyMetadata("Alle|*.*"));

        /// <summary>
        /// Registering OnValueChanged here makes the preview update for values set by binding as
        /// well as by the dialogs.
        /// </summary>
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            nameof(Value), typeof(string), typeof(RaFileBox),
            new PropertyMetadata(string.Empty, OnValueChanged));

        static RaFileBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaFileBox), new FrameworkPropertyMetadata(typeof(RaFileBox)));
        }

        public ICommand SearchCommand
        {
            get { return (ICommand)GetValue(SearchCommandProperty); }
            set { SetValue(SearchCommandProperty, value); }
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
        /// <summary>
        /// Raised after PreviewValue has been updated, with the control as sender and empty
        /// arguments; it is not raised if an exception occurs before it.
        /// </summary>
        public event EventHandler ValueChanged;

        /// <summary>
        /// Picks the preview from three cases. A null or empty Value gives an empty preview,
        /// ShowPath true shows Value unchanged, and otherwise only the part after the last
        /// directory separator is shown, so C:\Daten\brief.rtf becomes brief.rtf. Any exception
        /// raised here, including one from a ValueChanged handler, is caught and dropped, while the
        /// new Value itself stays set.
        /// </summary>
        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            try
            {
                // 1. Prüfe ob das Object richtig ist
                if (d is RaFileBox raFileBox)
                {
                    if (string.IsNullOrEmpty(raFileBox.Value))
                    {
                        raFileBox.PreviewValue = string.Empty;
                    }
                    else if (raFileBox.ShowPath)
                    {
                        raFileBox.PreviewValue = raFileBox.Value;
                    }
                    else
                    {
                        raFileBox.PreviewValue = System.IO.Path.GetFileName(raFileBox.Value);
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
                // The lambda reads SaveDialog at click time, so toggling the property after the
                // template has loaded still switches the dialog type.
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
        }

        /// <summary>
        /// Allows a single file only. On cancel Value is left unchanged, and on OK the full path is
        /// stored regardless of ShowPath, which affects only the preview.
        /// </summary>
        private void OpenFileDialog()
        {
            using (var openFileDialog = new System.Windows.Forms.OpenFileDialog())
            {
                openFileDialog.Filter = Filter;
                openFileDialog.InitialDirectory = InitialDirectory;
                openFileDialog.Title = Title;
                openFileDialog.Multiselect = false;

                if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    Value = openFileDialog.FileName;
                }
            }
        }

        /// <summary>
        /// Follows the same flow as OpenFileDialog. The chosen path is neither checked nor created
        /// here.
        /// </summary>
        private void SaveFileDialog()
        {
            using (var saveFileDialog = new System.Windows.Forms.SaveFileDialog())
            {
                saveFileDialog.Filter = Filter;
                saveFileDialog.InitialDirectory = InitialDirectory;
                saveFileDialog.Title = Title;

                if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    Value = saveFileDialog.FileName;
                }
            }
        }
    }
}
