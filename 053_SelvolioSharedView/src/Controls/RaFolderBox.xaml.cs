/*
 * Offers a templated control that holds a folder path chosen through the Windows Forms folder
 * browser. OnApplyTemplate hooks the search button part, whose click opens the dialog preset with
 * ShowNewFolderButton, InitialDirectory and Description. OK writes the selected path into Value,
 * and cancel leaves it unchanged. Unlike the file boxes, Value has no change callback, preview or
 * change event, so consumers observe it only through the property or bindings.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Input;
using Microsoft.Win32;

namespace Selvolio.Shared.View.Controls
{
     [TemplatePart(Name = PartTextBoxValue, Type = typeof(RaFolderBox))]
     [TemplatePart(Name = PartSearchButton, Type = typeof(RaFolderBox))]
    public class RaFolderBox : System.Windows.Controls.UserControl
    {
        private const string PartTextBoxValue = "PART_TextBoxValue";
        private const string PartSearchButton = "PART_SearchButton";

        private RaButton _searchButton;

        public static readonly DependencyProperty SearchCommandProperty = DependencyProperty.Register(
            nameof(SearchCommand), typeof(ICommand), typeof(RaFolderBox), new PropertyMetadata(null));

        public static readonly DependencyProperty ShowNewFolderButtonProperty = DependencyProperty.Register(
            nameof(ShowNewFolderButton), typeof(bool), typeof(RaFolderBox), new PropertyMetadata(true));

        public static readonly DependencyProperty InitialDirectoryProperty = DependencyProperty.Register(
            nameof(InitialDirectory), typeof(string), typeof(RaFolderBox), new PropertyMetadata(string.Empty));

        public static readonly DependencyProperty DescriptionProperty = DependencyProperty.Register(
            nameof(Description), typeof(string), typeof(RaFolderBox), new PropertyMetadata(string.Empty));

        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            nameof(Value), typeof(string), typeof(RaFolderBox), new PropertyMetadata(string.Empty));

        static RaFolderBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaFolderBox),
                new FrameworkPropertyMetadata(typeof(RaFolderBox)));
        }


        public ICommand SearchCommand
        {
            get { return (ICommand)GetValue(SearchCommandProperty); }
            set { SetValue(SearchCommandProperty, value); }
        }


        public bool ShowNewFolderButton
        {
            get { return (bool)GetValue(ShowNewFolderButtonProperty); }
            set { SetValue(ShowNewFolderButtonProperty, value); }
        }

        public string InitialDirectory
        {
            get { return (string)GetValue(InitialDirectoryProperty); }
            set { SetValue(InitialDirectoryProperty, value); }
        }

        public string Description
        {
            get { return (string)GetValue(DescriptionProperty); }
            set { SetValue(DescriptionProperty, value); }
        }

        public string Value
        {
            get { return (string)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _searchButton = GetTemplateChild(PartSearchButton) as RaButton;

            if (_searchButton != null)
            {
                // Attached on every template application; the dialog reads the properties at click
                // time, so changes made after loading still apply.
                _searchButton.Click += (o, e) => OpenFolderDialog();
            }
        }

        private void OpenFolderDialog()
        {
            using (var openFileDialog = new FolderBrowserDialog())
            {
                openFileDialog.ShowNewFolderButton = ShowNewFolderButton;
                // The whole InitialDirectory string is used as the starting folder, with no
                // semicolon splitting as in the edit file box.
                openFileDialog.SelectedPath = InitialDirectory;
                openFileDialog.Description = Description;

                if (openFileDialog.ShowDialog() == DialogResult.OK)
                {
                    Value = openFileDialog.SelectedPath;
                }
            }
            
        }
    }
}
